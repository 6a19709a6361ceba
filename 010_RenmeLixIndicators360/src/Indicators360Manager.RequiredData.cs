/*
 * Copies the user's choices of map layers and attribute fields from the shared _requiredLayers and
 * _requiredAttributes dictionaries into the manager's individual name fields, which other parts of
 * the manager read. Layer names are resolved first, because every attribute key is built from a
 * layer name plus a label. Each stored attribute value is cut at its first colon to get the bare
 * field name. Some paired options share one field and also set a type marker that says how to read
 * it. Any exception is rethrown as a fatal Indicators360Exception.
 */
using System;
using RenmeLix.Analysis;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.Framework;
using RenmeLix.Utility;
using System.Windows.Forms;

namespace RenmeLix.Indicators360
{
    public partial class Indicators360Manager
    {
        #region private methods
        /// <summary>
        /// Each lookup is guarded by ContainsKey, so a missing key leaves the matching field at
        /// whatever value it already held instead of clearing it. Calling this again after the
        /// dictionaries change only overwrites the entries that are present.
        /// </summary>
        private void SetRequiredData()
        {
            try
            {
                if (_requiredLayers.ContainsKey("Parcels"))
                    _parcelLayerName = _requiredLayers["Parcels"];
                if (_requiredLayers.ContainsKey("Streets"))
                    _streetsLayerName = _requiredLayers["Streets"];
                if (_requiredLayers.ContainsKey("Sidewalks"))
                    _sidewalkLayerName = _requiredLayers["Sidewalks"];
                if (_requiredLayers.ContainsKey("Transit Stops"))
                    _transitStopsLayerName = _requiredLayers["Transit Stops"];
                if (_requiredLayers.ContainsKey("Amenities"))
                    _amenitiesLayerName = _requiredLayers["Amenities"];
                if (_requiredLayers.ContainsKey("Bicycle Routes"))
                    _bicycleRoutesLayerName = _requiredLayers["Bicycle Routes"];
                if (_requiredLayers.ContainsKey("Schools"))
                    _schoolsLayerName = _requiredLayers["Schools"];
                if (_requiredLayers.ContainsKey("Intersections"))
                    _intersectionsLayerName = _requiredLayers["Intersections"];
                if (_requiredLayers.ContainsKey("Parking Lots"))
                    _parkingLotsLayerName = _requiredLayers["Parking Lots"];
                if (_requiredLayers.ContainsKey("Parks"))
                    _parksLayerName = _requiredLayers["Parks"];
                if (_requiredLayers.ContainsKey("Open Space"))
                    _openSpaceLayerName = _requiredLayers["Open Space"];
                if (_requiredLayers.ContainsKey("Floodplain"))
                    _floodplainLayerName = _requiredLayers["Floodplain"];
                if (_requiredLayers.ContainsKey("Slopes"))
                    _slopesLayerName = _requiredLayers["Slopes"];
                if (_requiredLayers.ContainsKey("City Center"))
                    _cityCenterLayerName = _requiredLayers["City Center"];
                if (_requiredLayers.ContainsKey("Hazards and Risks"))
                    _hazardsRisksLayerName = _requiredLayers["Hazards and Risks"];
                if (_requiredLayers.ContainsKey("Points of Interest"))
                    _pointsOfInterestLayerName = _requiredLayers["Points of Interest"];
                if (_requiredLayers.ContainsKey("Additional Constraints"))
                    _constraintsLayerName = _requiredLayers["Additional Constraints"];
                if (_requiredLayers.ContainsKey("Parcels Bounding Area"))
                    _parcelsBoundingAreaLayerName = _requiredLayers["Parcels Bounding Area"];
                // _useNetworkDistance is switched off only when the key exists with a null value.
                // If the key is absent, the flag keeps its current value.
                if (_requiredLayers.ContainsKey("Network Dataset"))
                {
                    _networkDatasetName = _requiredLayers["Network Dataset"];
                    if (_networkDatasetName == null)
                        _useNetworkDistance = false;
                }

                // Attribute keys take the form "<layer name>:<label>", so this block depends on
                // the layer fields set above. If _parcelLayerName is null, C# concatenation treats
                // it as empty and the key becomes ":Population".
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Population"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Population"];
                    // The value keeps only the text after the first colon. For example,
                    // "Parcels:POP" gives "POP". With no colon, IndexOf returns -1 and
                    // Substring(0) returns the whole string unchanged. A null value makes IndexOf
                    // throw, and the catch below wraps that exception.
                    int index = temp.IndexOf(":");
                    _populationFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Dwelling Units"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Dwelling Units"];
                    int index = temp.IndexOf(":");
                    _duFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Dwelling Unit Type"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Dwelling Unit Type"];
                    int index = temp.IndexOf(":");
                    _duTypeFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Base Dwelling Units"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Base Dwelling Units"];
                    int index = temp.IndexOf(":");
                    _baseDuFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Employees"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Employees"];
                    int index = temp.IndexOf(":");
                    _employeesFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Base Employees"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Base Employees"];
                    int index = temp.IndexOf(":");
                    _baseEmployeesFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Land Use"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Land Use"];
                    int index = temp.IndexOf(":");
                    _userLuFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_parcelLayerName + ":Non-Residential Floor Area"))
                {
                    string temp = _requiredAttributes[_parcelLayerName + ":Non-Residential Floor Area"];
                    int index = temp.IndexOf(":");
                    _floorAreaFieldName = temp.Substring(index + 1);
                }
                // The key is built from the network dataset name. That name may be null from the
                // block above, in which case the key becomes ":Network Attribute".
                if (_requiredAttributes.ContainsKey(_networkDatasetName + ":Network Attribute"))
                {
                    string temp = _requiredAttributes[_networkDatasetName + ":Network Attribute"];
                    int index = temp.IndexOf(":");
                    _networkAttributeFieldName = temp.Substring(index + 1);
                }
                // Intersections and streets each supply a 0/1 flag field. These lookups find a
                // field only when the matching layer name was resolved above, or when an entry was
                // stored under the bare ":label" key.
                if (_requiredAttributes.ContainsKey(_intersectionsLayerName + ":Cul de Sac 0/1"))
                {
                    string temp = _requiredAttributes[_intersectionsLayerName + ":Cul de Sac 0/1"];
                    int index = temp.IndexOf(":");
                    _culdesacFieldName = temp.Substring(index + 1);
                }
                if (_requiredAttributes.ContainsKey(_streetsLayerName + ":Excluded Street 0/1"))
                {
                    string temp = _requiredAttributes[_streetsLayerName + ":Excluded Street 0/1"];
                    int index = temp.IndexOf(":");
                    _excludedStreetsFieldName = temp.Substring(index + 1);
                }
                // Floodplain can be given either as a 0/1 field or as FEMA codes. Both options
                // write the same _floodplainTypeFieldName, and _floodplainFieldType records which
                // reading applies.
                if (_requiredAttributes.ContainsKey(_floodplainLayerName + ":Floodplain 0/1"))
                {
                    string temp = _requiredAttributes[_floodplainLayerName + ":Floodplain 0/1"];
                    int index = temp.IndexOf(":");
                    _floodplainTypeFieldName = temp.Substring(index + 1);
                    _floodplainFieldType = "0/1";
                }
                // This check runs after the 0/1 check. If both keys are present, the FEMA field
                // and the "FEMA" type overwrite the 0/1 choice.
                if (_requiredAttributes.ContainsKey(_floodplainLayerName + ":FEMA Codes"))
                {
                    string temp = _requiredAttributes[_floodplainLayerName + ":FEMA Codes"];
                    int index = temp.IndexOf(":");
                    _floodplainTypeFieldName = temp.Substring(index + 1);
                    _floodplainFieldType = "FEMA";
                }
                // Slopes follow the same pattern as floodplain: one shared field name, plus
                // _slopesFieldType set to "0/1" or "percent".
                if (_requiredAttributes.ContainsKey(_slopesLayerName + ":Steep Slope 0/1"))
                {
                    string temp = _requiredAttributes[_slopesLayerName + ":Steep Slope 0/1"];
                    int index = temp.IndexOf(":");
                    _slopeTypeFieldName = temp.Substring(index + 1);
                    _slopesFieldType = "0/1";
                }
                // Being checked last, the slope percentage option wins when both slope keys exist,
                // leaving _slopesFieldType as "percent".
                if (_requiredAttributes.ContainsKey(_slopesLayerName + ":Slope Percentage"))
                {
                    string temp = _requiredAttributes[_slopesLayerName + ":Slope Percentage"];
                    int index = temp.IndexOf(":");
                    _slopeTypeFieldName = temp.Substring(index + 1);
                    _slopesFieldType = "percent";
                }
                // The constraints layer has a single 0/1 option, so there is no type marker. The
                // field name is left unchanged when the key is missing.
                if (_requiredAttributes.ContainsKey(_constraintsLayerName + ":Constraint 0/1"))
                {
                    string temp = _requiredAttributes[_constraintsLayerName + ":Constraint 0/1"];
                    int index = temp.IndexOf(":");
                    _constraintsFieldName = temp.Substring(index + 1);
                }
            }
            catch (Exception e)
            {
                // Any exception raised above is wrapped with the original as the inner exception
                // and marked ecv_ErrorLevel.Fatal. DisplayMessage carries the same text for
                // showing to the user. Fields assigned before the failure keep their new values,
                // since nothing here rolls them back.
                throw new Indicators360Exception("Error setting required data variables...", e, ecv_ErrorLevel.Fatal) { DisplayMessage = "Error setting required data variables..." };
            }
        }
        #endregion
    }
}
