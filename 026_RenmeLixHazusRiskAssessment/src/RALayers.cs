using System;
using System.Collections.Generic;

namespace RenmeLix.HazusRiskAssessment
{
	/// <summary>
	/// This class keeps track of the layer (equivalent to what could be displayed in the TOC) that could
	/// be included in a Risk Assessment.
	/// </summary>
	public class RALayers
	{
		#region Group Layers

		internal const string UTILITY_WATER = "str_layer_UtilWater";
		internal const string POWER_COMM = "str_layer_PowerComm";
		internal const string OIL_GAS = "str_layer_OilGas";
		internal const string HIGHWAY = "str_layer_Highway";
		internal const string RAIL = "str_layer_Rail";
		internal const string LIGHTRAIL = "str_layer_LightRail";
		internal const string AIR = "str_layer_Air";
		internal const string TRANS_WATER = "str_layer_TransWater";
		internal const string CRITICAL_FACILITIES = "str_layer_CriticalFacilities";
		internal const string ESSENTIAL_FACILITIES = "str_layer_EssentialFacilities";
		internal const string EQ_INJURIES = "str_layer_EqInjuries";
		internal const string SOCIAL_DISRUPT = "str_layer_SocialDisrupt";
		internal const string INDIV_BLDGS = "str_layer_IndivBldgs";
		internal const string BLDG_IMPACTS_TRACT = "str_layer_BldgImpactsTract";
		internal const string BLDG_IMPACTS_BLOCK = "str_layer_BldgImpactsBlock";
		internal const string GEOHAZ_POTENTIAL_EQ = "str_layer_GeoPotentEq";
		internal const string GEOHAZ_POTENTIAL_FL = "str_layer_GeoPotentFl";
		internal const string GEOHAZ_POTENTIAL_HU = "str_layer_GeoPotentHu";
		internal const string INDUCED_HAZARDS = "str_layer_InducedHazard";
		internal const string COMM_PROFILE = "str_layer_CommProfile";

		internal const string UTILITY_IMPACTS = "str_layer_Utilities";
		internal const string TRANSP_SYSTEMS = "str_layer_TranspSystems";
		internal const string FACILITIES = "str_layer_Facilities";
		internal const string SOCIAL_IMPACTS = "str_layer_SocialImpacts";
		internal const string BLDG_IMPACTS = "str_layer_BldgImpacts";
		internal const string GEOHAZ_POTENTIAL = "str_layer_GeoPotent";
		internal const string OTHER_GROUP = "str_layer_Other";

		#endregion

		private static Dictionary<string, List<string>> _childGroupLookup;

		/// <summary>
		/// Layer keys are resource names; the display text comes from the resource loader.
		/// </summary>
		internal static string LookupLayerName(string key)
		{
			return RAResourceLoader.LoadString(key);
		}
		internal static string LookupLayerDescription(string key)
		{
			// A description is stored under the layer key plus "_desc", e.g. "str_layer_Rail"
			// becomes "str_layer_Rail_desc".
			return RAResourceLoader.LoadString(key + "_desc");
		}

		internal static string[] GetAllGroupKeys() 
		{
			return new string[] { TRANSP_SYSTEMS, FACILITIES, SOCIAL_IMPACTS, UTILITY_IMPACTS, BLDG_IMPACTS, GEOHAZ_POTENTIAL, OTHER_GROUP };
		}
		internal static int NumberGroupsInFirstHalf()
		{
			// Has to be kept in step by hand with the order and count in GetAllGroupKeys; the
			// first three groups there form the first half.
			return 3; // depends on the items in GetAllGroupKeys, and how they're displayed in the TreeView dialog box
		}

		/// <summary>
		/// Passing All gives every child key in each group with no filtering by hazard type.
		/// </summary>
		internal static string[] GetAllKeys()
		{
			List<string> allKeys = new List<string>();
			foreach (string key in GetAllGroupKeys())
			{
				allKeys.AddRange(GetChildKeysInGroup(key, ecv_RAHazardEventType.All));
			}

			return allKeys.ToArray();
		}

		/// <summary>
		/// Built lazily on first use. FLOOD geohazard (GEOHAZ_POTENTIAL_FL) belongs to no group, so
		/// it never appears in GetAllKeys or in any group's child keys.
		/// </summary>
		private static void BuildChildGroupLookup()
		{
			_childGroupLookup = new Dictionary<string, List<string>>();
			List<string> childLayers;

			childLayers = new List<string>(new string[] { HIGHWAY, RAIL, LIGHTRAIL, AIR, TRANS_WATER });
			_childGroupLookup.Add(TRANSP_SYSTEMS, childLayers);

			childLayers = new List<string>(new string[] { CRITICAL_FACILITIES, ESSENTIAL_FACILITIES });
			_childGroupLookup.Add(FACILITIES, childLayers);

			childLayers = new List<string>(new string[] { EQ_INJURIES, SOCIAL_DISRUPT });
			_childGroupLookup.Add(SOCIAL_IMPACTS, childLayers);

			childLayers = new List<string>(new string[] { UTILITY_WATER, POWER_COMM, OIL_GAS });
			_childGroupLookup.Add(UTILITY_IMPACTS, childLayers);

			childLayers = new List<string>(new string[] { INDIV_BLDGS, BLDG_IMPACTS_TRACT, BLDG_IMPACTS_BLOCK });
			_childGroupLookup.Add(BLDG_IMPACTS, childLayers);

			childLayers = new List<string>(new string[] { GEOHAZ_POTENTIAL_EQ, GEOHAZ_POTENTIAL_HU });
			_childGroupLookup.Add(GEOHAZ_POTENTIAL, childLayers);

			childLayers = new List<string>(new string[] { INDUCED_HAZARDS, COMM_PROFILE });
			_childGroupLookup.Add(OTHER_GROUP, childLayers);
		}

		/// <summary>
		/// List layer keys is associated with the two FAST-based hazards that must be included in the Community
		/// ATM Analysis, because they aren't based upon HAZUS R2 results on the server. These layers shouldn't be 
		/// included in the tree dialog if the user hasn't selected the earthquake hazard (or hurricane, or flood) to include.
		/// </summary>
		private static List<string> HazardSpecificLayersToOmit(ecv_RAHazardEventType hazardTypes)
		{
			List<string> layerKeysToOmit = new List<string>();

			// Example: Flood alone omits EQ_INJURIES, GEOHAZ_POTENTIAL_EQ, CRITICAL_FACILITIES,
			// OIL_GAS, BLDG_IMPACTS_TRACT and GEOHAZ_POTENTIAL_HU, while keeping transportation,
			// water and power/comm.
			if ((hazardTypes & ecv_RAHazardEventType.Earthquake) != ecv_RAHazardEventType.Earthquake)
			{
				// base the earthquake-specific layers off whether or not earthquake events were included
				layerKeysToOmit.Add(EQ_INJURIES);
				layerKeysToOmit.Add(GEOHAZ_POTENTIAL_EQ);
				layerKeysToOmit.Add(CRITICAL_FACILITIES);
				layerKeysToOmit.Add(OIL_GAS);
				if ((hazardTypes & ecv_RAHazardEventType.Hurricane) != ecv_RAHazardEventType.Hurricane)
				{
					layerKeysToOmit.Add(BLDG_IMPACTS_TRACT);
				}
				if ((hazardTypes & ecv_RAHazardEventType.Flood) != ecv_RAHazardEventType.Flood)
				{
					// no need to worry if Earthquake is included here (it wouldn't have reached inside this block),
					//	just worry if _flood_ results were included
					layerKeysToOmit.AddRange(RALayers.GetChildKeysInGroup(RALayers.TRANSP_SYSTEMS, ecv_RAHazardEventType.All));

					// utilities did not indclude the water or power/comm layers if _flood_ was included
					//	(since built on top of earthquake damage functions):
					layerKeysToOmit.Add(UTILITY_WATER);
					layerKeysToOmit.Add(POWER_COMM);
				}
			}

			if ((hazardTypes & ecv_RAHazardEventType.Flood) != ecv_RAHazardEventType.Flood)
			{
				layerKeysToOmit.Add(BLDG_IMPACTS_BLOCK);
			}
			if ((hazardTypes & ecv_RAHazardEventType.Hurricane) != ecv_RAHazardEventType.Hurricane)
			{
				layerKeysToOmit.Add(GEOHAZ_POTENTIAL_HU);
			}

			return layerKeysToOmit;
		}

		/// <summary>
		/// Using an underlying dictionary, return the layer keys for the requested group.	If no results were included
		/// (like earthquake), any layers specific to that hazard type will be trimmed from the results.
		/// If no child keys are associated with the parent group key submitted, a NULL value will be returned
		/// </summary>
		/// <param name="parentGroupKey"></param>
		/// <param name="hazardTypes">Set to ecv_RAHazardEventType.None to return all child keys within a group</param>
		/// <returns></returns>
		internal static string[] GetChildKeysInGroup(string parentGroupKey, ecv_RAHazardEventType hazardTypes)
		{
			// The lazy build is not guarded against concurrent first calls from several threads.
			if (_childGroupLookup == null) BuildChildGroupLookup();
			if (_childGroupLookup.ContainsKey(parentGroupKey))
			{
				// None and All both skip filtering; any other mask removes the layers that
				// HazardSpecificLayersToOmit returns.
				if (hazardTypes == ecv_RAHazardEventType.None || hazardTypes == ecv_RAHazardEventType.All)
				{
					return _childGroupLookup[parentGroupKey].ToArray();
				}
				else
				{
					List<string> layerKeys = new List<string>(_childGroupLookup[parentGroupKey]);
					List<string> layersToOmit = RALayers.HazardSpecificLayersToOmit(hazardTypes);
					foreach (string layerKey in layersToOmit)
					{
						if (layerKeys.Contains(layerKey))
						{
							layerKeys.Remove(layerKey);
						}
					}

					return layerKeys.ToArray();
				}
			}
			else
			{
				// Callers must handle null for an unknown group key; GetAllKeys is safe only
				// because it passes the known group keys.
				return null;
			}
		}
	}
}
