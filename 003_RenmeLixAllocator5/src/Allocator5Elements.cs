/*
 * Builds the names of the attributes, indicators, categories and reports that the allocator adds,
 * from fixed prefixes plus land-use short codes, cycle numbers and the allocation layer name. Most
 * methods read Allocator5Settings (Cycles, IncludedLandUses, LandUseShortCodes,
 * AllocatorAssignsLUs, AssignVirtualParcels, IncrementGrowth) and return either a list or a
 * dictionary of names. GetAllocatorAttributeNames merges the dictionary builders' values and the
 * fixed names into one list of the attributes a run puts on the allocation layer. Names tied to a
 * layer use at most its first 25 characters.
 */
using System.Collections.Generic;
using RenmeLix.Analysis;

namespace RenmeLix.Allocator5
{
    /// <summary>
    /// Constants
    /// </summary>
    public class Allocator5Elements
    {
        #region Restricted names

        /// <summary>
        /// Also the stem for per-land-use totals: with short code R,
        /// GetAllocatedGrowthByLUAttributes yields "AlctdGrowth_Total_R".
        /// </summary>
        internal const string AllocatedGrowthAttribute = "AlctdGrowth_Total";
        /// <summary>
        /// Followed by a cycle number and, for virtual parcels, a land-use code, as in
        /// "AlctdGrowth_2" or "AlctdGrowth_2_R".
        /// </summary>
        internal const string AllocatedGrowthPrefix_Attribute = "AlctdGrowth_"; 
        internal const string AllocatedGrowth_Previous = "AlctdGrowth_Previous"; 
        internal const string AssignedLandUse = "Assigned_Land_Use"; 
        internal const string RemainingCapacity = "Remaining_Capacity"; 
        /// <summary>
        /// The indicator prefixes contain spaces and are joined to the abbreviated layer name,
        /// unlike the underscore-only attribute names above.
        /// </summary>
        internal const string AllocatedGrowthPrefix_Indicator = "Total Amount Allocated_"; 
        internal const string RemainingCapacity_Indicator = "Remaining Capacity_"; 
        internal const string RandomnessPrefix = "Allocation Randomness - ";
        internal const string CategoryNamePrefix = "Allocator 5_";
        internal const string ReportNamePrefix = "Allocator 5 "; 
        internal const string RollbackTableName = "Allocator5Rollback";
 
        #endregion

        /// <summary>
        /// Only attributes have reserved names; any other component type gets an empty list. Only
        /// the four fixed names are listed, not the per-cycle or per-land-use ones.
        /// </summary>
        public static List<string> GetReservedNames(ecv_ComponentType componentType)
        {
            List<string> names = new List<string>();

            if (componentType == ecv_ComponentType.Attribute)
            {
                names.Add(AllocatedGrowthAttribute);
                names.Add(AllocatedGrowth_Previous);
                names.Add(AssignedLandUse);
                names.Add(RemainingCapacity);
            }

            return names;
        }

        /// <summary>
        /// Example: Cycles 2, no virtual parcels, AllocatorAssignsLUs and IncrementGrowth on, codes
        /// R and C gives AlctdGrowth_1, AlctdGrowth_2, Assigned_Land_Use, Remaining_Capacity_R,
        /// Remaining_Capacity_C, AlctdGrowth_Previous, AlctdGrowth_Total.
        /// </summary>
        public static List<string> GetAllocatorAttributeNames(Allocator5Settings settings)
        {
            //returns a list of all attributes added to an allocation layer, need for delete attribs
            
            List<string> names = new List<string>();

            //Dictionary holds single LU codes, or blank, and attribute names:
            Dictionary<string, string> gcAndAttributeName = GetCycles_LU_AllocatedAttributes(settings);
            names.AddRange(gcAndAttributeName.Values);

            // Virtual-parcel runs do not get the single assigned land use attribute.
            if (settings.AllocatorAssignsLUs && !settings.AssignVirtualParcels)
            {
                names.Add(AssignedLandUse);
            }

            gcAndAttributeName = GetRemainingCapacityAttributes(settings);
            names.AddRange(gcAndAttributeName.Values);

            if (settings.IncrementGrowth)
            {
                if (!settings.AssignVirtualParcels)
                {
                    names.Add(AllocatedGrowth_Previous);
                }
                else
                {
                    // One previous-growth attribute per included land use, e.g.
                    // "AlctdGrowth_Previous_R".
                    foreach (string luName in settings.IncludedLandUses)
                    {
                        string luCode = settings.LandUseShortCodes[luName];
                        string previousGrowthByLU = GetPreviousGrowthByLUAttribute(luCode);
                        names.Add(previousGrowthByLU);

                    }
                }
            }

            if (settings.AssignVirtualParcels)
            {
                gcAndAttributeName = GetAllocatedGrowthByLUAttributes(settings);
                names.AddRange(gcAndAttributeName.Values);
            }
            else
            {
                names.Add(AllocatedGrowthAttribute);
            }

            return names;
        }

        /// <summary>
        /// Returns list of attributes holding remaining capacity.
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        public static Dictionary<string, string> GetRemainingCapacityAttributes(Allocator5Settings settings)
        {
            // Keyed by land-use name with one attribute per land use when the allocator assigns
            // land uses; otherwise a single entry with an empty-string key names the plain
            // Remaining_Capacity attribute.
            Dictionary<string, string> luUnitsAttributes = new Dictionary<string, string>();

            if (settings.AllocatorAssignsLUs)
            {
                foreach (string luName in settings.IncludedLandUses)
                {
                    string luCode = settings.LandUseShortCodes[luName];
                    string attributeName = RemainingCapacity + "_" + luCode;
                    luUnitsAttributes[luName] = attributeName;
                }
            }
            else
            {
                luUnitsAttributes[""] = RemainingCapacity;
            }

            return luUnitsAttributes;
        }

        /// <summary>
        /// Code "R" gives "AlctdGrowth_Previous_R".
        /// </summary>
        public static string GetPreviousGrowthByLUAttribute(string luCode)
        {
            return AllocatedGrowth_Previous + "_" + luCode;
        }

        /// <summary>
        /// Keyed by short code; land uses sharing a code collapse into one entry because the
        /// indexer overwrites.
        /// </summary>
        public static Dictionary<string, string> GetAllocatedGrowthByLUAttributes(Allocator5Settings settings)
        {
            Dictionary<string, string> valuesByLU = new Dictionary<string, string>();
            
            foreach (string luName in settings.IncludedLandUses)
            {
                string luCode = settings.LandUseShortCodes[luName];
                string attributeName = AllocatedGrowthAttribute + "_" + luCode;
                valuesByLU[luCode] = attributeName;
            }

            return valuesByLU;
        }

        /// <summary>
        /// Same values as GetAllocatedGrowthByLUAttributes, but keyed by land-use name instead of
        /// short code.
        /// </summary>
        public static Dictionary<string, string> GetAllocatedGrowthByLUAttributeNames(Allocator5Settings settings)
        {
            Dictionary<string, string> valuesByLU = new Dictionary<string, string>();

            foreach (string luName in settings.IncludedLandUses)
            {
                string luCode = settings.LandUseShortCodes[luName];
                string attributeName = AllocatedGrowthAttribute + "_" + luCode;
                valuesByLU[luName] = attributeName;
            }

            return valuesByLU;
        }

        /// <summary>
        /// A single cycle, or a Cycles value below 1, yields an empty dictionary, so such runs get
        /// no per-cycle attributes.
        /// </summary>
        public static Dictionary<string, string> GetCycles_LU_AllocatedAttributes(Allocator5Settings settings)
        {
            Dictionary<string, string> gcAndAttributeName = new Dictionary<string, string>();

            int cycles = settings.Cycles;

            if (cycles == 1)
            {
                return gcAndAttributeName;
            }

            for (int i = 1; i <= cycles; i++)
            {
                if (settings.AssignVirtualParcels)
                {
                    foreach (string luName in settings.IncludedLandUses)
                    {
                        string luCode = settings.LandUseShortCodes[luName];
                        string attributeName = AllocatedGrowthPrefix_Attribute;
                        if (cycles > 1)
                            attributeName += i.ToString() + "_";

                        attributeName += luCode;

                        // Key is cycle number followed by code: cycle 2, code R gives key "2R" and
                        // attribute "AlctdGrowth_2_R".
                        string gc = i.ToString() + luCode;
                        gcAndAttributeName[gc] = attributeName;
                    }
                }

                else
                {
                    // Without virtual parcels, cycle 2 gives key "2" and attribute
                    // "AlctdGrowth_2".
                    gcAndAttributeName[i.ToString()] = AllocatedGrowthPrefix_Attribute + i.ToString();
                }
            }


            return gcAndAttributeName;
        }

        /// <summary>
        /// Keeps the first 25 characters, so layer names that differ only after that produce
        /// identical indicator, assumption, category and report names.
        /// </summary>
        public static string GetAbbreviatedName(string allocationLayerName)
        {
            if (allocationLayerName.Length > 25)
                return allocationLayerName.Substring(0, 25);

            return allocationLayerName;
        }
        /// <summary>
        /// "Parcels" gives "Total Amount Allocated_Parcels".
        /// </summary>
        public static string GetTotalAmountIndicatorName(string allocationLayerName)
        {
            string abbreviatedName = GetAbbreviatedName(allocationLayerName);
            return AllocatedGrowthPrefix_Indicator + abbreviatedName;
        }

        /// <summary>
        /// Same abbreviation, with the randomness prefix.
        /// </summary>
        public static string GetAssumptionName(string allocationLayerName)
        {
            string abbreviatedName = GetAbbreviatedName(allocationLayerName);
            return RandomnessPrefix + abbreviatedName;
        }

        /// <summary>
        /// Same abbreviation, with the category prefix.
        /// </summary>
        public static string GetCategoryName(string allocationLayerName)
        {
            string abbreviatedName = GetAbbreviatedName(allocationLayerName);
            return Allocator5Elements.CategoryNamePrefix + abbreviatedName;
        }


    }
}
