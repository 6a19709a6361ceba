/*
 * Finds indicators by name and builds a nested conditional formula that maps land-use codes to
 * values. GetIndicator scans _allIndicators for the first exact name match and records the given
 * formula on it. SetLandUsesFormula appends one If clause per entry of _landUseMap, sorted by key,
 * to _landUsesModifiedFormula. Failures are rethrown as critical Indicators360Exceptions.
 */
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

using System.Windows.Forms;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.Indicators360 {
	public partial class Indicators360Manager {

		private Indicators360Data GetIndicator(string indName, string modifiedFormula) {
			try {
				foreach (Indicators360Data ind in _allIndicators) {
					if (indName == ind.Name) {
						// The match is changed in place, so the shared instance in _allIndicators
						// keeps this formula.
						ind.ModifiedFormula = modifiedFormula;
						return ind;
					}
				}
			} catch (System.Exception ex) {
				throw new Indicators360Exception("Error getting indicator: " + indName, ex, ecv_ErrorLevel.Critical) { DisplayMessage = "Error getting indicator: " + indName };
			}
			// Reached only when no name matches; callers get null.
			return null;
		}

		private void SetLandUsesFormula() {
			try {
				if (_landUseMap.Count > 0) {
					string closingParens = string.Empty;
					List<string> keys = new List<string>();
					Dictionary<string, string> newLandUseMap = new Dictionary<string, string>();
					keys.AddRange(_landUseMap.Keys);
					keys.Sort();
					foreach (string key in keys) {
						string newValue = _landUseMap[key];
						newLandUseMap.Add(key, newValue);
					}
					foreach (KeyValuePair<string, string> kvp in newLandUseMap) {
						_landUsesModifiedFormula +=
							"If ( [ Attribute:" + _parcelLayerName + ":" +
								_userLuFieldName + " ] = \"" + kvp.Key + "\", Then ( \"" + kvp.Value + "\" ), ";
						// Each If stays open until the end, so one parenthesis per key is owed;
						// with keys A and B the tail becomes Else ( "" ) ) ).
						closingParens += " )";
					}
					_landUsesModifiedFormula += "Else ( \"\" )" + closingParens;
				}
			} catch (System.Exception ex) {
				throw new Indicators360Exception("Error setting land use formula...", ex, ecv_ErrorLevel.Critical) { DisplayMessage = "Error setting land use formula..." };
			}
		}
	}
}
