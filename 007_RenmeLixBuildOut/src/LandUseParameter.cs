using System;
using System.Collections;
using System.Drawing;
using System.Diagnostics;
using System.Reflection;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using System.Text.RegularExpressions;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Summary description for LandUseParameters.
	/// </summary>

    #region Land Use Parameters

	public class LandUseParameter: BuildOutRowParameter, ICloneable
    {
        #region Collections

        /// <summary>
        /// Collections of MixedUseBuildingParameter Objects
        /// </summary>
		public class MixedUseBuildingCollection: System.Collections.CollectionBase
		{
			/// <summary>
			/// Typed wrapper over CollectionBase, so every insert, set and remove is checked to
			/// hold only MixedUseBuildingParameter items.
			/// </summary>
			public MixedUseBuildingParameter this[int index]
			{
                get { return (MixedUseBuildingParameter)List[index]; }
                [DebuggerStepThrough]
                set { List[index] = value; }
			}
				
			public int Add(MixedUseBuildingParameter value)
			{
				return List.Add(value);
			}
				
			public int IndexOf(MixedUseBuildingParameter value)
			{
				return List.IndexOf(value);
			}
                
			public void Insert(int index, MixedUseBuildingParameter value)
			{
				List.Insert(index, value);
			}
            
			public void Remove(MixedUseBuildingParameter value)
			{
				List.Remove(value);
			}
            
			public bool Contains(MixedUseBuildingParameter value)
			{
				return List.Contains(value);
			}
            
			protected override void OnInsert(int index, Object value)  
				// Restricts insertion to MixedUseBuildingParameter objects.
			{
				if (!(value is MixedUseBuildingParameter))
					throw new ArgumentException("value must be of type MixedUseBuildingParameter.","value");
			}
            
			protected override void OnRemove(int index, Object value)  
				// Restricts removal to MixedUseBuildingParameter objects.
			{
				if (!(value is MixedUseBuildingParameter))
					throw new ArgumentException("value must be of type MixedUseBuildingParameter.","value");
			}
            
			protected override void OnSet(int index, Object oldValue, Object newValue)  
				// Restricts setting to MixedUseBuildingParameter objects.
			{
				if (!(newValue is MixedUseBuildingParameter))
					throw new ArgumentException("newValue must be of type MixedUseBuildingParameter.","newValue");
			}
            
			/// <summary>
			/// OnValidate runs before each insert, set and remove, so a wrong type is rejected
			/// before the inner list changes.
			/// </summary>
			protected override void OnValidate(Object value)
			{
				if (!(value is MixedUseBuildingParameter))
					throw new ArgumentException("value must be of type MixedUseBuildingParameter.");
			}
		}
        /// <summary>
        /// Collectoin of DDDModelParamter objects
        /// </summary>
        public class DDDModelsCollection : System.Collections.CollectionBase
        {
            /// <summary>
            /// Same typed wrapper as MixedUseBuildingCollection, here for DDDModelParameter items.
            /// </summary>
            public DDDModelParameter this[int index]
            {
                get { return (DDDModelParameter)List[index]; }
                [DebuggerStepThrough]
                set { List[index] = value; }
            }

            public int Add(DDDModelParameter value)
            {
                return List.Add(value);
            }

            public int IndexOf(DDDModelParameter value)
            {
                return List.IndexOf(value);
            }

            public void Insert(int index, DDDModelParameter value)
            {
                List.Insert(index, value);
            }

            public void Remove(DDDModelParameter value)
            {
                List.Remove(value);
            }

            public bool Contains(DDDModelParameter value)
            {
                return List.Contains(value);
            }

            protected override void OnInsert(int index, Object value)  // Restricts insertion to DDDModelParameter objects.
            {
                if (!(value is DDDModelParameter))
                    throw new ArgumentException("value must be of type  DDDModelParameter.", "value");
            }

            protected override void OnRemove(int index, Object value)  // Restricts removal to DDDModelParameter objects.
            {
                if (!(value is DDDModelParameter))
                    throw new ArgumentException("value must be of type  DDDModelParameter.", "value");
            }

            protected override void OnSet(int index, Object oldValue, Object newValue)  // Restricts setting to DDDModelParameter objects.
            {
                if (!(newValue is DDDModelParameter))
                    throw new ArgumentException("newValue must be of type DDDModelParameter.", "newValue");
            }

            /// <summary>
            /// Runs before the other hooks; any non-DDDModelParameter value throws before the list
            /// changes.
            /// </summary>
            protected override void OnValidate(Object value)
            {
                if (!(value is DDDModelParameter))
                    throw new ArgumentException("value must be of type DDDModelParameter.");
            }
        }

        #endregion

        #region Local Member Variables

        /// <summary>
        /// The use code is also the value ToString returns, so lists that show this object display
        /// the code.
        /// </summary>
        private string _sUseCode = null;
		private string _sDescription = null;
		private double _dRDValue;
		private ecv_BuildOutDensityTypes _eRDType;
		private ICVUnit _RDUnit;
		private double _dNRDValue;
		private ecv_BuildOutDensityTypes _eNRDType;
		private ICVUnit _NRDUnit;
		private bool _bEfficiencyUsed;
		private bool _bMixedUse;
        /// <summary>
        /// Mixed Use Building Small Percent Used.
        /// </summary>
        private bool _bMixedUseSmallPctUsed;
		/// <summary>
		/// The same collection instance lives for the whole life of the object; MixedUses has no
		/// setter, so callers change the contents and never swap the list.
		/// </summary>
		private MixedUseBuildingCollection _MixedUses;
		private double _dBldgFootprint;
		private ICVUnit _BFUnit;
		/// <summary>
		/// A new land use starts with one floor and one dwelling unit per building. Both setters
		/// ignore negative input, so these values stay unless a non-negative one is set.
		/// </summary>
		private int _iFloor = 1;
		private double _dDUPerBuilding = 1;
		/// <summary>
		/// All three percentages start at 100 and their setters clamp input to 0..100.
		/// </summary>
		private double _dRUsePct = 100;
		private double _dNRUsePct = 100;
		private double _dEfficiencyPct = 100;
		private ecv_BuildOutSpatialBuildingType _buildingType;
		private LandUseStatistics _Statistics;
		/// <summary>
		/// Puts the spatial settings back to points, an empty roads layer, random layout, and the
		/// current static default setback and separation. It reads the defaults at call time, so
		/// later changes to them affect only later resets.
		/// </summary>
		public void ResetSpatialValues()
		{
			_buildingType = ecv_BuildOutSpatialBuildingType.POINTS;
            _layoutRoadLayer = new BuildOutLayerParameter();
            _layoutRoadSetback = _defaultRdSetback;
			_layoutRoadSetbackUnit = _defaultRdSetbackUnit;
			_minSeparation = _defaultMinSep;
			_minSeparationUnit = _defaultMinSepUnit;
			_spatialLayout = ecv_BuildOutSpatialLayoutPatterns.RANDOM;
		}

        /// <summary>
        /// Small Mixed-Use Value (percentage) used with this land use?
        /// (some Build-Outs use this, others don't)
        /// </summary>
		public bool MixedUseSmallPctUsed
		{
            [DebuggerStepThrough] 
			get {return _bMixedUseSmallPctUsed;}
            [DebuggerStepThrough] 
			set {_bMixedUseSmallPctUsed = value;}
		}
        /// <summary>
        /// These spatial fields are set by ResetSpatialValues, which the constructor calls, so a
        /// new instance never has them null.
        /// </summary>
        private BuildOutLayerParameter _layoutRoadLayer;
		private double _layoutRoadSetback;
		private ICVUnit _layoutRoadSetbackUnit;
		private double _minSeparation;
		private ICVUnit _minSeparationUnit;
		private ecv_BuildOutSpatialLayoutPatterns _spatialLayout;
		private DDDModelsCollection _DDDModels;

		#endregion

		#region Static Members

		// these values, once set (via a SetStaticUnits() call
		// from BuildOutInstall) cannot be changed.  

		// SYSTEM VALUES
		private static ICVUnit _systemBFUnit = CVUnits.Instance["sq feet"];
		/// <summary>
		/// System values are fixed at type load. The Default* values below start as copies of them
		/// and can be changed afterwards through their public setters.
		/// </summary>
		private static ICVUnit _systemRDUnit = CVUnits.Instance["sq feet"];
		private static ICVUnit _systemNRDUnit = CVUnits.Instance["sq feet"];
		private static string _systemResMsrmt = "DU per acre";
		private static string _systemNResMsrmt = "FAR";
		private static double _systemRdSetback = 30;
		private static ICVUnit _systemRdSetbackUnit = CVUnits.Instance["feet"];
		private static double _systemMinSep = 60;
		private static ICVUnit _systemMinSepUnit = CVUnits.Instance["feet"];

      
		// LANDUSE param values
		private static ICVUnit _defaultBFUnit = _systemBFUnit;
		/// <summary>
		/// Static initializers run in the order written, so each default takes the system value
		/// declared above it.
		/// </summary>
		private static ICVUnit _defaultRDUnit = _systemRDUnit;
		private static ICVUnit _defaultNRDUnit = _systemNRDUnit;
		private static string _defaultResMsrmt = _systemResMsrmt;
		private static string _defaultNResMsrmt = _systemNResMsrmt;
		private static double _defaultRdSetback = _systemRdSetback;
		private static ICVUnit _defaultRdSetbackUnit = _systemRdSetbackUnit;
		private static double _defaultMinSep = _systemMinSep;
		private static ICVUnit _defaultMinSepUnit = _systemMinSepUnit;

		#endregion

		#region Constructors
		/// <summary>
		/// Every other constructor chains here, so collections, units and spatial defaults exist
		/// before any field from a row or code is applied.
		/// </summary>
		public LandUseParameter()
		{
			_Statistics = new LandUseStatistics();
			_MixedUses = new MixedUseBuildingCollection();
			_DDDModels = new DDDModelsCollection();
			// Units come from the static defaults as they are at construction time. Changing a
			// default later does not touch instances that already exist.
			_BFUnit = _defaultBFUnit;
			_RDUnit = _defaultRDUnit;
			_NRDUnit = _defaultNRDUnit;
			// This runs through the ResidentialMeasurement parser, which sets the density type and
			// also replaces _RDUnit. With the default "DU per acre" that gives DUpA and the acre
			// unit, so the _RDUnit assigned just above is overwritten.
			ResidentialMeasurement = _defaultResMsrmt;
			// The default "FAR" sets only the non-residential type and leaves _NRDUnit as assigned
			// above.
			NonResidentialMeasurement = _defaultNResMsrmt;
			//spatial defaults
			ResetSpatialValues();
		}

        /// <summary>
        /// Create a Land Use Parameter with a set UseCode
        /// </summary>
        /// <param name="sUseCode">the UseCode</param>
        public LandUseParameter(string sUseCode)
            : this()
        {
            // Runs after the parameterless constructor, so all defaults are already in place.
            _sUseCode = sUseCode;
        }

        /// <summary>
        /// Create a new Landuse Parameter from a row in a Geodatabase
        /// </summary>
        /// <param name="aRow">Geodatabase row (Landuse Table)</param>
        public LandUseParameter(IRow aRow)
            : this()
		{
				// Builds the object from a land-use table row. Each field whose model name equals
				// a public property name is written through that property's setter, so setter
				// rules apply: clamping, ignoring negatives, and parsing of measurement strings.
				IModelInfo modelInfo = null;
				object val = null;
				short valEnum;
				string valString;
                string layerName=null;
                string unitName = null;

                // Use reflection to find the parameter properties, then set their values accordingly.
                PropertyInfo[] myProperties = this.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);

                // Loop through the fields of the input row
                for (int i = 0; i < aRow.Fields.FieldCount; i++)
                {
                    // Extract the model name the i-th field.
                    modelInfo = (IModelInfo)aRow.Fields.get_Field(i);

                    // Fields are processed in table order. A later field can overwrite what an
                    // earlier one set through a side effect, such as ResidentialMeasurement
                    // replacing the residential unit.
                    for (int j = 0; j < myProperties.Length; j++)
                    {   // Does the model name match this parameter's name?
                        // The match is exact and case-sensitive. A field whose model name matches
                        // no property is skipped and leaves the default in place.
                        if (modelInfo.ModelName.Equals(myProperties[j].Name))
                        {
                            string sType = myProperties[j].PropertyType.ToString();

                            // Strings and doubles, and MixedUsesCollection
                            // with geodatabase types text, double, and double, respectively
                            switch (sType)
                            {
                                case "System.String":
                                    valString = (String)aRow.get_Value(i);
                                    // Strips a trailing CR/LF pair so an older stored string
                                    // compares equal to current values and the measurement parsers
                                    // can read it.
                                    if (valString.EndsWith("\r\n"))// deal with pre-v3.0 DGNs
                                    {
                                        valString = valString.Substring(0, valString.Length - 2);
                                    }
                                    myProperties[j].SetValue(this, valString, null);
                                    break;
                                case "System.Double":
                                // The raw row value is passed straight to SetValue, so the stored
                                // type must already match the property type; reflection does not
                                // convert it.
                                case "System.Int32":
                                    val = aRow.get_Value(i);
                                    myProperties[j].SetValue(this, val, null);
                                    break;

                                case "System.Boolean":
                                    // Convert.ToBoolean accepts the numeric form the geodatabase
                                    // stores, where zero is false and any other value is true.
                                    myProperties[j].SetValue(this, Convert.ToBoolean(aRow.get_Value(i)), null);
                                    break;
                                // enumerators and uses with geodatabase type short
                                case "RenmeLix.BuildOut.ecv_BuildOutSpatialLayoutPatterns":
                                    // Enums are stored as short integers; the cast assumes the
                                    // field is a short and not null.
                                    valEnum = (short)aRow.get_Value(i);
                                    myProperties[j].SetValue(this, (ecv_BuildOutSpatialLayoutPatterns)valEnum, null);
                                    break;
                                case "RenmeLix.BuildOut.ecv_BuildOutDensityTypes":
                                    valEnum = (short)aRow.get_Value(i);
                                    myProperties[j].SetValue(this, (ecv_BuildOutDensityTypes)valEnum, null);
                                    break;
                                case "RenmeLix.BuildOut.ecv_BuildOutSpatialBuildingType":
                                    // A null building type means the row holds no value, so it
                                    // falls back to POINTS, the same as ResetSpatialValues.
                                    if (Convert.IsDBNull(aRow.get_Value(i)))
                                    {
                                        myProperties[j].SetValue(this, ecv_BuildOutSpatialBuildingType.POINTS, null);
                                    }
                                    else
                                    {
                                        valEnum = (short)aRow.get_Value(i);
                                        myProperties[j].SetValue(this, (ecv_BuildOutSpatialBuildingType)valEnum, null);
                                    }
                                    break;
                                case "RenmeLix.Analysis.ICVUnit":
                                    unitName = System.Convert.ToString(aRow.get_Value(i));
                                    // The word "none" or a unit name the registry does not know
                                    // leaves the constructor's unit in place. Passing null on
                                    // would make the unit setters throw.
                                    if (unitName != "none")
                                    {
                                        ICVUnit unit = CVUnits.Instance[unitName];
                                        if (unit != null)
                                        {
                                            myProperties[j].SetValue(this, unit, null);
                                        }
                                    }
                                    break;
                                case "RenmeLix.BuildOut.BuildOutLayerParameter":
                                    layerName = System.Convert.ToString(aRow.get_Value(i)).Trim();
                                    // An empty or blank layer name keeps the default empty
                                    // BuildOutLayerParameter set by ResetSpatialValues.
                                    if (!layerName.Equals(""))
                                    {
                                        myProperties[j].SetValue(this, new BuildOutLayerParameter(layerName), null);
                                    }
                                    break;
                                default:
                                    break;
                            }// end switch
                        }// End if
                    }// End for
                }// End for
            
		}
		#endregion

        #region Public Overides

        /// <summary>
        /// Return content of the object as a string
        /// </summary>
        /// <returns>UseCode</returns>
		public override string ToString()
		{
			// Shows the use code only. A land use with no code gives null.
			return _sUseCode;
		}

        /// <summary>
        /// A helper that puts out UI units
        /// </summary>
        private string CleanupUnit(string Unit)
        {
            // Turns stored unit text into the wording the measurement parser expects, for example
            // "du/acre" becomes "du per acre". The caller lowercases the text first, so the
            // matches are lowercase.
            Unit = Unit.Replace("_", " ");
            Unit = Unit.Replace("/", " per ");
            Unit = Regex.Replace(Unit, @"\#([^ ])", "# $1");
            Unit = Unit.Replace("#", "number");
            Unit = Regex.Replace(Unit, @"number ([^o])", "number of ${1}");
            // "min lot size (acre)" becomes "min. lot size (acre)", the prefix the
            // ResidentialMeasurement parser looks for.
            Unit = Regex.Replace(Unit, @"min ", "min. ");
            Unit = Regex.Replace(Unit, @"[\b]+", " ");
            // A bare "du" is read as the exact-count measurement.
            if (Unit == "du") Unit = "number of du";
            return Unit;
        }

        /// <summary>
        /// Populate the fields of a Geodatabase RowBuffer with the LandUseParameter values
        /// </summary>
        /// <param name="aRowBuffer">Geodatabase RowBuffer (Landuse Table)</param>
        public void PopulateRowBuffer(IRowBuffer aRowBuffer)
        {
            // The reverse of the row constructor: each field whose model name matches a public
            // property gets that property's value. Any failure is wrapped in a BuildoutException
            // at message level.
            try
            {
                IModelInfo modelInfo = null;
                ILayerParameter layer = null;
                string unitName = null;

                // Use reflection to find the parameter properties, then set their values accordingly.
                PropertyInfo[] myProperties = this.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance);

                // Loop through the fields of the input row
                for (int i = 0; i < aRowBuffer.Fields.FieldCount; i++)
                {
                    // Extract the model name the i-th field.
                    modelInfo = (IModelInfo)aRowBuffer.Fields.get_Field(i);

                    for (int j = 0; j < myProperties.Length; j++)
                    {   // Does the model name match this parameter's name?
                        if (modelInfo.ModelName.Equals(myProperties[j].Name))
                        {
                            string sType = myProperties[j].PropertyType.ToString();

                            // Strings and doubles, and MixedUsesCollection
                            // with geodatabase types text, double, and double, respectively
                            switch (sType)
                            {
                                case "System.String":
                                case "System.Double":
                                case "System.Boolean":
                                case "System.Int32":
                                    // These values are written as they are. Types that appear in
                                    // no case are skipped and leave the field unchanged.
                                    aRowBuffer.set_Value(i, myProperties[j].GetValue(this, null));
                                    break;

                                // enumerators and uses with geodatabase type short
                                case "RenmeLix.BuildOut.ecv_BuildOutSpatialLayoutPatterns":
                                case "RenmeLix.BuildOut.ecv_BuildOutDensityTypes":
                                case "RenmeLix.BuildOut.ecv_BuildOutSpatialBuildingType":
                                    // Enums are written as integers, the same numbers the row
                                    // constructor casts back from short.
                                    aRowBuffer.set_Value(i, Convert.ToInt32(myProperties[j].GetValue(this, null)));
                                    break;

                                case "RenmeLix.Analysis.ICVUnit":
                                    // The unit is stored by its text form, which the row
                                    // constructor looks up again by name. A null unit would fail
                                    // here and be reported as a BuildoutException.
                                    unitName = (myProperties[j].GetValue(this, null)).ToString();
                                    aRowBuffer.set_Value(i, unitName);
                                    break;

                                case "RenmeLix.BuildOut.BuildOutLayerParameter":
                                    layer = (ILayerParameter)myProperties[j].GetValue(this, null);
                                    // A null layer leaves the field unchanged and does not write
                                    // an empty value.
                                    if (layer != null)
                                    {
                                        aRowBuffer.set_Value(i, layer.ToStorageString());
                                    }
                                    break;

                                default:
                                    break;
                            }// end switch
                        }// End if
                    }// End for
                }// End for
            }
            catch (Exception e)
            {
                throw new BuildoutException("populated row buffer failed", e, ecv_ErrorLevel.Critical);
            }
        }/* PopulateRowBuffer */


		#endregion

		#region Public Methods

        /// <summary>
        /// Load source values int the LandUse Parameter from a Landuse feature
        /// </summary>
        /// <param name="sources">the names and types of values to extract from the feature</param>
        /// <param name="afeat">the feature with LandUse data in it</param>
        /// <param name="layerParam">the layer in which this LandUse Parameter (feature) is located </param>
		public void LoadSourceValues(ValueParameterCollection sources, IFeature afeat, IInputLayerParameter layerParam)
		{
			// Only sources marked GetFromLULayer are read. Other sources, and sources whose field
			// is not found, leave the current values unchanged.
			int iIndex = 0;

			foreach (ValueParameter vp in sources)
			{
				// look in the value parameter class for all the values marked to
				// come from LU layer (not source map, etc)
				if (vp.GetFromLULayer)
				{
					// The actual field name is tried first. Only when it is missing is the map
					// alias name tried.
					iIndex = afeat.Fields.FindField(vp.SourceName);
					// if not indicated by field name, look by field alias name (since there is not a
					// drop-down list of field names when picking this value in the outline,  alias names
					// are used as well as actual field names)
					if (iIndex == -1)
					{
						iIndex = layerParam.GetAttributeIndex(vp.SourceName, ecv_FieldNameType.MAP_ALIAS_NAME);
					}
					// attribute name was found somewhere in the landuse layer - assign the LU param value accordingly
					if (iIndex != -1)
					{
						switch (vp.ValueType)
						{
							case ecv_BuildOutValueType.Designation: 
								// Each value passes through its property setter, so negative
								// values are ignored, percentages are clamped and unit setters
								// throw on null. A unit name the registry does not know gives
								// null, and the setter then throws.
								UseCode = Convert.ToString(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.DUDensityType: 							
								ResidentialDensityType = (ecv_BuildOutDensityTypes) Convert.ToInt32(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.DUDensityUnits: 
								ResidentialDensityUnits = CVUnits.Instance[Convert.ToString(afeat.get_Value(iIndex))];
								break;
							case ecv_BuildOutValueType.DUPerBuilding:								
								// Stored values are rounded to whole numbers here even though the
								// property holds a double.
								DwellingUnitsPerBuilding = Convert.ToInt32(afeat.get_Value(iIndex)); 
								break;
							case ecv_BuildOutValueType.DUQuantity: 
								ResidentialDensityValue = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.EfficiencyPct: 
								CompositeBuildoutEfficiencyPercent = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.FADensityType: 
								NonResidentialDensityType = (ecv_BuildOutDensityTypes) Convert.ToInt32(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.FADensityUnits: 
								NonResidentialDensityUnits = CVUnits.Instance[Convert.ToString(afeat.get_Value(iIndex))];
								break;
							case ecv_BuildOutValueType.FAQuantity: 
								NonResidentialDensityValue = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.FootprintArea: 
								BuildingFootprintArea = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.FootprintFloors: 
								FloorsPerBuilding = Convert.ToInt32(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.LayoutPattern: 
								SpatialLayoutPattern = (ecv_BuildOutSpatialLayoutPatterns) Convert.ToInt32(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.MinimumSeparation: 
								MinimumBuildingSeparation = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.ModelFile: 						
								// A delimited path string rebuilds the whole DDDModels list and
								// tags each model with the current UseCode. If the Designation
								// source comes later in the same loop, the models keep the old
								// code.
								DDDModelPaths = Convert.ToString(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.NonResidentialPct: 
								NonResidentialUsePercent = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.ResidentialPct: 
								ResidentialUsePercent = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.RoadSetback: 
								SpatialLayoutRoadSetbackDistance = Convert.ToDouble(afeat.get_Value(iIndex));
								break;
							case ecv_BuildOutValueType.RoadSetbackUnits: 
								SpatialLayoutRoadSetbackUnits = CVUnits.Instance[Convert.ToString(afeat.get_Value(iIndex))];
								break;
							case ecv_BuildOutValueType.BuildingType: 
								SpatialBuildingType = (ecv_BuildOutSpatialBuildingType)Convert.ToInt32(afeat.get_Value(iIndex));
								break;
							default: 							
								break;
						}						
					}
				}
			}
		}

        /// <summary>
        /// Create a new LandUse Parameter that is an exact copy of this one.
        /// </summary>
        /// <returns>the new copy</returns>
        public override object Clone()
        {
            // Scalars and unit references are copied. The roads layer, mixed-use entries and DDD
            // models are cloned one by one, so later edits to the copy's collections leave this
            // object untouched.
            LandUseParameter newLUParam = new LandUseParameter();

            newLUParam.UseCode = UseCode;
            newLUParam.UseDescription = UseDescription;
            // Copies the mixed-use flag only; the entries themselves are cloned in the loop below.
            newLUParam.MixedUseBuildings = MixedUseBuildings;
            newLUParam.MixedUseSmallPctUsed = MixedUseSmallPctUsed;

            newLUParam.ResidentialDensityValue = ResidentialDensityValue;
            // Reads the field, not the property, because the getter reports UpA as DUpA and the
            // copy would otherwise lose the UpA type.
            newLUParam.ResidentialDensityType = _eRDType;
            newLUParam.ResidentialDensityUnits = ResidentialDensityUnits;
            newLUParam.ResidentialUsePercent = ResidentialUsePercent;

            newLUParam.NonResidentialDensityValue = NonResidentialDensityValue;
            newLUParam.NonResidentialDensityType = NonResidentialDensityType;
            newLUParam.NonResidentialDensityUnits = NonResidentialDensityUnits;
            newLUParam.NonResidentialUsePercent = NonResidentialUsePercent;

            newLUParam.CompositeBuildoutEfficiencyPercent = CompositeBuildoutEfficiencyPercent;
            newLUParam.CompositeBuildoutEfficiencyUsed = CompositeBuildoutEfficiencyUsed;

            newLUParam.BuildingFootprintArea = BuildingFootprintArea;
            newLUParam.BuildingFootprintUnits = BuildingFootprintUnits;
            newLUParam.FloorsPerBuilding = FloorsPerBuilding;
            newLUParam.DwellingUnitsPerBuilding = DwellingUnitsPerBuilding;

            newLUParam.MinimumBuildingSeparation = MinimumBuildingSeparation;
            newLUParam.MinimumBuildingSeparationUnits = MinimumBuildingSeparationUnits;

            newLUParam.SpatialLayoutPattern = SpatialLayoutPattern;
            newLUParam.SpatialLayoutRoadsLayer = (BuildOutLayerParameter)((ICloneable)SpatialLayoutRoadsLayer).Clone();
            newLUParam.SpatialLayoutRoadSetbackDistance = SpatialLayoutRoadSetbackDistance;
            newLUParam.SpatialLayoutRoadSetbackUnits = SpatialLayoutRoadSetbackUnits;
            newLUParam.SpatialBuildingType = SpatialBuildingType;

            foreach (MixedUseBuildingParameter mx in MixedUses)
            {
                newLUParam.MixedUses.Add((MixedUseBuildingParameter)((ICloneable)mx).Clone());
            }

            foreach (DDDModelParameter ddd in DDDModels)
            {
                newLUParam.DDDModels.Add((DDDModelParameter)((ICloneable)ddd).Clone());
            }

            // Statistics has no setter, so each value is copied into the instance the new object
            // already owns.
            newLUParam.Statistics.BuildableArea = Statistics.BuildableArea;
            newLUParam.Statistics.ExistingBuildings = Statistics.ExistingBuildings;
            newLUParam.Statistics.ExistingDwellingUnits = Statistics.ExistingDwellingUnits;
            newLUParam.Statistics.ExistingFloorArea = Statistics.ExistingFloorArea;
            newLUParam.Statistics.NumericBuildings = Statistics.NumericBuildings;
            newLUParam.Statistics.NumericDwellingUnits = Statistics.NumericDwellingUnits;
            newLUParam.Statistics.NumericFloorArea = Statistics.NumericFloorArea;
            newLUParam.Statistics.SpatialBuildings = Statistics.SpatialBuildings;
            newLUParam.Statistics.SpatialDwellingUnits = Statistics.SpatialDwellingUnits;
            newLUParam.Statistics.SpatialFloorArea = Statistics.SpatialFloorArea;
            newLUParam.Statistics.TotalArea = Statistics.TotalArea;

            return newLUParam;
        }

        #endregion

        #region LanUse Properties

        /// <summary>
        /// Return the Unique ID of the LanUse layer - corresponding to the unique ID value in the geodatabase
        /// </summary>
        public string UseCode
        {
            [DebuggerStepThrough]
            get { return _sUseCode; }
            [DebuggerStepThrough]
            set
            {
                // Setting the code marks the object edited. Many other setters, such as
                // percentages, units and spatial values, do not.
                _sUseCode = value;
                _bEdited = true;
            }
        }

        /// <summary>
        /// The description of the LandUse
        /// </summary>
        public string UseDescription
		{
            [DebuggerStepThrough]
            get{return _sDescription;}
            [DebuggerStepThrough]
			set
				{
					_sDescription = value;
					_bEdited = true;
				}
		}

        /// <summary>
        /// Return the IDs of the LanUses that are part of the Mixed Use District 
        /// </summary>
        public LandUseParameter.MixedUseBuildingCollection MixedUses
        {
            [DebuggerStepThrough]
            get { return _MixedUses; }
        }

        /// <summary>
        /// Return the total % of the mixed use buildings
        /// </summary>
        public double MixedUsesPercentTotal
        {
            [DebuggerStepThrough]
            get
            {
                double totalPct = 0;

                // The sum is not clamped or checked against 100. An empty collection gives 0.
                foreach (MixedUseBuildingParameter mx in _MixedUses)
                {
                    totalPct = totalPct + mx.UsePercent;
                }
                return totalPct;
            }
        }

        /// <summary>
        /// LandUse Statistics.
        /// </summary>
        public LandUseStatistics Statistics
        {
            [DebuggerStepThrough]
            get { return _Statistics; }
        }
     
        /// <summary>
        /// Returns the residtential density value - try using the accessor function 
        /// "ResidentialDensityValue" to alter the value instead.
        /// </summary>
        public double ResidentialDensityValue
		{
			[DebuggerStepThrough]
			get{return _dRDValue;}
			[DebuggerStepThrough]
			set{
				// A negative value is ignored and the old value kept; it is not clamped to zero.
				if(value < 0) return;
                _dRDValue = value;
                _bEdited = true;
			}
		}

		public ecv_BuildOutDensityTypes ResidentialDensityType
		{
			[DebuggerStepThrough]
			get{
			    // UpA is reported as DUpA, so callers that branch on the type treat both the same.
			    // The stored field keeps UpA for ResidentialMeasurement and the storage strings.
			    if(_eRDType == ecv_BuildOutDensityTypes.UpA) return ecv_BuildOutDensityTypes.DUpA;
				return _eRDType; 
			}
			set{
				_eRDType = value;
                _bEdited = true;
			}
		}

		public ICVUnit ResidentialDensityUnits
		{
			[DebuggerStepThrough]
			get{return _RDUnit;}
			[DebuggerStepThrough]
			set{
				// Null is rejected so the measurement strings can always read Name and PluralName.
				if(value == null)
					throw new ArgumentException("Value cannot be nothing");
				_RDUnit = value;
			}
		}

		public string ResidentialMeasurement
		{
			// Uses the raw type so UpA and DUpA give different text. A type not listed here, such
			// as FAR, returns null.
			get
			{
				string str = null;
				switch (_eRDType) 
				{
					case ecv_BuildOutDensityTypes.DUpA:
						str = "DU per " + ResidentialDensityUnits.Name;
						break;
					case ecv_BuildOutDensityTypes.EXACT:
						str = "Number of DU";
						break;
					case ecv_BuildOutDensityTypes.MINLOT:
						str = "Min. Lot Size (" + ResidentialDensityUnits.PluralName + ")";
						break;
					case ecv_BuildOutDensityTypes.NONE:
						str = "None";
						break;
					case ecv_BuildOutDensityTypes.UpA:
						str = "Units per " + ResidentialDensityUnits.Name;
						break;
				}
				return str;
			}
			set
			{
                // Stays empty for "number of du" and "none", so the unit lookup misses and the
                // unit falls back to acre.
                string valUnits = "";

				if(value == null) value = "";
                // Example: "DU/Acre" → "du/acre" → "du per acre". The prefixes checked below
                // expect this cleaned, lowercase form.
                value = CleanupUnit(value.ToLower().Trim());

				// DU per Acre, Min Lot Size (Acre) are ex. values
				if(value.StartsWith("du"))
				{
					_eRDType = ecv_BuildOutDensityTypes.DUpA;
                    // Skips "du per ", which is 7 characters, so "du per acre" gives "acre". The
                    // text after the prefix must be a unit name the registry knows.
                    valUnits = value.Substring(7);
				}		
				else if(value.StartsWith("min. lot size ("))
				{
					_eRDType = ecv_BuildOutDensityTypes.MINLOT;
                    // Skips "min. lot size (", which is 15 characters, and drops the closing
                    // parenthesis: "min. lot size (acres)" gives "acres".
                    valUnits = value.Substring(15, value.Length - 16);
				}
				else if(value == "number of du")
				{
					_eRDType = ecv_BuildOutDensityTypes.EXACT;
				}
				else if(value.StartsWith("units"))
				{
					_eRDType = ecv_BuildOutDensityTypes.UpA;
                    // Skips "units per ", which is 10 characters, so "units per hectare" gives
                    // "hectare".
                    valUnits = value.Substring(10);
				}
				else
                {
					// Any text not recognised sets NONE and does not throw.
					_eRDType = ecv_BuildOutDensityTypes.NONE;
                }

                // An unknown or empty unit name falls back to acre, so _RDUnit is never left null
                // by this setter.
                _RDUnit = CVUnits.Instance[valUnits];
                if (_RDUnit == null)
                {
                    _RDUnit = CVUnits.Instance["acre"];
                }

			}
		}
        
        /// <summary>
        /// Residential use percent - in percent
        /// </summary>
		public double ResidentialUsePercent
		{
	        [DebuggerStepThrough]
            get { return _dRUsePct; }
	        [DebuggerStepThrough]
            set
            {
		        // Out-of-range input is clamped, unlike the density values, which ignore bad
		        // input.
		        if (value < 0) value = 0;
                else if (value > 100) value = 100;
                _dRUsePct = value;
            }
		}

        /// <summary>
        /// Residential use percent - as a fraction
        /// </summary>
        public double ResidentialUseFraction
        {
            [DebuggerStepThrough]
            get { return (_dRUsePct / 100.0f); }
        }

        /// <summary>
        /// Return a string represenatation of the  Residential Density Value and type.
        /// </summary>
        public string ResidentialMeasurementString
		{
            [DebuggerStepThrough] 
			get 
			{
				string str = "None";
				// A zero value prints "None" whatever the type. A type not listed in the switch
				// also keeps "None".
				if( ResidentialDensityValue > 0)
				{
					switch (_eRDType)
					{
						case ecv_BuildOutDensityTypes.DUpA:	
							str = (ResidentialDensityValue.ToString() + " DU per " + ResidentialDensityUnits.Name);
							break;
						case ecv_BuildOutDensityTypes.EXACT:	
							str = (ResidentialDensityValue.ToString() + " DU");
							break;
						case ecv_BuildOutDensityTypes.MINLOT: 
							str = (ResidentialDensityValue.ToString() + " " + ResidentialDensityUnits.Name + " min. lot size");
							break;
						case ecv_BuildOutDensityTypes.UpA: 
							str = (ResidentialDensityValue.ToString() + " Units per " + ResidentialDensityUnits.Name);
							break;
					}
				}

				return str;
			}
		}

        /// <summary>
        /// Returns the non-residtential density value - try using the accessor function 
        /// "NonResidentialDensityValue" to alter the value instead.
        /// </summary>
        public double NonResidentialDensityValue
		{
            [DebuggerStepThrough] 
			get {return _dNRDValue;}
            [DebuggerStepThrough] 
			set{
				// Negative input is ignored, as for the residential value.
				if(value < 0) return;
                _dNRDValue = value;
                _bEdited = true;
			}
		}

		public ecv_BuildOutDensityTypes NonResidentialDensityType
		{
			get{return _eNRDType;}
			set{
				_eNRDType = value;
                _bEdited = true;
			}
		}

		public ICVUnit NonResidentialDensityUnits
		{
            [DebuggerStepThrough] 
			get{return _NRDUnit;}
            [DebuggerStepThrough] 
			set{
				if(value == null)
					throw new ArgumentException("Value cannot be nothing");
				_NRDUnit = value;
			}
		}

		public string NonResidentialMeasurement
		{
			get
			{
				string sMeasure = null;
				switch (NonResidentialDensityType)
				{
					// A type with no case here returns null. EXACT also needs a non-null _NRDUnit.
					case ecv_BuildOutDensityTypes.FAR:
						sMeasure = "FAR";
						break;
					case ecv_BuildOutDensityTypes.EXACT:
						sMeasure = "Floor Area (" + _NRDUnit.PluralName + ")";
						break;
					case ecv_BuildOutDensityTypes.NONE:
						sMeasure = "None";
						break;
				}
				return sMeasure;
			}
			set
			{
				// Only the exact text "far" and the "floor area (...)" form are recognised;
				// anything else sets NONE.
				if(value == null) value = "";
				value = value.ToLower().Trim();				

				if (value == "far")
				{
					_eNRDType = ecv_BuildOutDensityTypes.FAR;
				}
				else if (value.StartsWith("floor area"))
				{
					_eNRDType = ecv_BuildOutDensityTypes.EXACT;
					// get everything inside the parens
					_NRDUnit = CVUnits.Instance[value.Substring(12, value.Length - 13)];
				}
				else
				{
					_eNRDType = ecv_BuildOutDensityTypes.NONE;
				}				
			}
		}
        /// <summary>
        /// The Use Percent of the Non-Residential use (in Percent)
        /// </summary>
		public double NonResidentialUsePercent
		{
			[DebuggerStepThrough]
			get{return _dNRUsePct;}
			[DebuggerStepThrough]
			set{
				if(value < 0) value = 0;
				else if(value > 100) value = 100;
				_dNRUsePct = value;
			}
		}
        /// <summary>
        /// The Use Percent of the Non-Residential use (as a Fraction)
        /// </summary>
        public double NonResidentialUseFraction
        {
            [DebuggerStepThrough]
            get { return (_dNRUsePct / 100.0f); }
        }

        /// <summary>
        /// Return a string represenatation of the  Non-Residential Density Value and type.
        /// </summary>
        public string NonResidentialMeasurementString
		{
            [DebuggerStepThrough] 
			get 
			{
				string str="None";
				// A zero value or a type with no case prints "None".
				if(NonResidentialDensityValue > 0)
				{
					switch (NonResidentialDensityType)
					{
						case ecv_BuildOutDensityTypes.FAR:	
							str = (NonResidentialDensityValue.ToString() + " FAR");							
							break;
						case ecv_BuildOutDensityTypes.EXACT:	
							str = (NonResidentialDensityValue.ToString() + " " + NonResidentialDensityUnits.PluralName);
							break;
					}
				}
				return str;
			}
		}
        /// <summary>
        /// Returns true when this land use has both residential and non-residential density
        /// </summary>
		public bool MixedUseZoning
		{
            [DebuggerStepThrough] 
			get{
			    // Means both densities are set. This is separate from MixedUseBuildings, which is
			    // a stored flag and not derived.
			    if(_dNRDValue > 0 && _dRDValue > 0) return true;
				return false;
			}
		}

        /// <summary>
        /// Return True when this land use IS a mixed use district
        /// </summary>
		public bool MixedUseBuildings
		{
            [DebuggerStepThrough] 
			get{return _bMixedUse;}
            [DebuggerStepThrough] 
			set{_bMixedUse = value;}
		}
        /// <summary>
        /// Return a string concatenation of all the mixed uses
        /// </summary>
		public string MixedUseBuildingUses
		{
            // set the mixed use flag if F is the value otherwise set false
            // parse out units and put them in teh MixedUses collection
			[DebuggerStepThrough] 
			get
			{
				// Storage form: a leading "F" when the flag is off, then each entry's bracketed
				// string. Example: "F" plus two entries gives "F[..][..]".
				string str="";
				if(!MixedUseBuildings) str="F";
				foreach(MixedUseBuildingParameter u in _MixedUses)
				{
					str += u.ToStorageString();
				}
				return str;
			}
			[DebuggerStepThrough] 
			set
			{  
				// The list is cleared first, so a rejected string still leaves it empty.
				_MixedUses.Clear();
				// An empty string means not mixed use with no entries. A leading "F" means not
				// mixed use, and the entries may still follow.
				if (value.Length>0)
				{
					if (value.StartsWith("F")) 
					{
						MixedUseBuildings = false;
						value=value.Substring(1);
					}
					else MixedUseBuildings = true;
				}
				else MixedUseBuildings=false;

				if(value.Length >0)
				{
					// After the flag is removed, the rest must start with "[" and end with "]".
					if (!value.StartsWith("[") || !value.EndsWith("]")) 
					{ 
						throw new ArgumentException("Invalid storage string");
					}
					int start=0;
					int end=0;
					int len=0;
					string junk=null;
					// Walks bracket pairs until the closing "]" at the last position. Pairs of 5
					// characters or fewer, brackets included, are skipped as empty.
					while (end!=value.Length-1)
					{
						start = value.IndexOf("[",end);
						end = value.IndexOf("]",start);
						len=end-start+1;
						junk = value.Substring(start,len);
						if(len>5) _MixedUses.Add(new MixedUseBuildingParameter(junk));
					}
				}
			}
		}
        /// <summary>
        /// The area Efficiency as a %
        /// </summary>
		public double CompositeBuildoutEfficiencyPercent
		{
			[DebuggerStepThrough]
			get{return _dEfficiencyPct;}
			[DebuggerStepThrough]
			set{
				// Clamped to 0..100.
				if(value < 0) value = 0;
				else if(value > 100) value = 100;
				_dEfficiencyPct = value;
			}
		}
        /// <summary>
        /// The area Efficiency as a Fraction
        /// </summary>
		public double CompositeBuildoutEfficiencyFraction
		{
			[DebuggerStepThrough] 
			get
			{
				// When efficiency is not in use the fraction is always 1, so it can be multiplied
				// in without a check. Example: used and 80 gives 0.8.
				if(_bEfficiencyUsed) return (_dEfficiencyPct/100.0f);
				return 1.0f;
			}
		}

        /// <summary>
        /// Is the area efficiency used
        /// </summary>
		public bool CompositeBuildoutEfficiencyUsed
		{
            [DebuggerStepThrough] 
			get{ return _bEfficiencyUsed;}
            [DebuggerStepThrough] 
			set{_bEfficiencyUsed = value;}
		}

        /// <summary>
        /// The building footprint area
        /// </summary>
		public double BuildingFootprintArea
		{
            [DebuggerStepThrough]
            get{ return _dBldgFootprint;}
            [DebuggerStepThrough] 
			set
			{
				// Negative input is ignored and the old value kept.
				if(value < 0) return;
				_dBldgFootprint = value;
			}
		}

		public ICVUnit BuildingFootprintUnits
		{
			[DebuggerStepThrough] 
			get{return _BFUnit;}
			[DebuggerStepThrough] 
			set{
				if(value == null)
					throw new ArgumentException("Value cannot be nothing");
				_BFUnit = value;
			}
		}

        /// <summary>
        /// Number of floors
        /// </summary>
		public int FloorsPerBuilding
		{
            [DebuggerStepThrough] 
			get{return _iFloor;}
            [DebuggerStepThrough] 
			set{
				// Negative input is ignored. Zero is accepted.
				if(value < 0) return;
				_iFloor = value;
			}
		}

        /// <summary>
        /// Number of DU
        /// </summary>
		public double DwellingUnitsPerBuilding
		{
            [DebuggerStepThrough] 
			get{return _dDUPerBuilding;}
            [DebuggerStepThrough] 
			set{
				// Negative input is ignored. Fractional values are allowed here, but values loaded
				// from a feature are whole numbers.
				if(value < 0) return;
				_dDUPerBuilding = value;
			}
		}

        /// <summary>
        /// Building seperation distance
        /// </summary>
		public double MinimumBuildingSeparation
		{
 			get{return _minSeparation;}
			set{
				// Negative input is ignored, as for the setback distance.
				if(value < 0) return;
				_minSeparation = value;
			}
		}

		public ICVUnit MinimumBuildingSeparationUnits
		{
			[DebuggerStepThrough] 
			get{return _minSeparationUnit;}
			[DebuggerStepThrough] 
			set{
				if(value == null)
					throw new ArgumentException("Value cannot be nothing");
				_minSeparationUnit = value;
			}
		}

        /// <summary>
        /// Layout Pattern
        /// </summary>
		public ecv_BuildOutSpatialLayoutPatterns SpatialLayoutPattern
		{
			[DebuggerStepThrough]
			get{return _spatialLayout;}
			[DebuggerStepThrough]
			set{_spatialLayout = value;}
		}
        /// <summary>
        /// Layout Pattern as a string
        /// </summary>
		public string SpatialLayoutPatternString
		{
			[DebuggerStepThrough]
			get
			{
				switch(_spatialLayout)
				{
					case ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS:
                        return Properties.Resources.str_followroads;
					case ecv_BuildOutSpatialLayoutPatterns.GRID:
                        return Properties.Resources.str_grid;
					case ecv_BuildOutSpatialLayoutPatterns.NONE:
                        return Properties.Resources.str_none;
					case ecv_BuildOutSpatialLayoutPatterns.RANDOM:
                        return Properties.Resources.str_random;
					default:
						return "";
				}
			}
			[DebuggerStepThrough]
			set{
				// Matched against the localized resource text without regard to case. Text that
				// matches none leaves the pattern unchanged.
				if(value.ToLower() == Properties.Resources.str_followroads.ToLower()) SpatialLayoutPattern = ecv_BuildOutSpatialLayoutPatterns.FOLLOW_ROADS;
				else if(value.ToLower() == Properties.Resources.str_grid.ToLower()) SpatialLayoutPattern = ecv_BuildOutSpatialLayoutPatterns.GRID;
				else if(value.ToLower() == Properties.Resources.str_none.ToLower()) SpatialLayoutPattern = ecv_BuildOutSpatialLayoutPatterns.NONE;
				else if(value.ToLower() == Properties.Resources.str_random.ToLower()) SpatialLayoutPattern = ecv_BuildOutSpatialLayoutPatterns.RANDOM;									
			}
		}

        /// <summary>
        /// Layout Roads Layer
        /// </summary>
        public BuildOutLayerParameter SpatialLayoutRoadsLayer
        {
            [DebuggerStepThrough]
            get { return _layoutRoadLayer; }
            [DebuggerStepThrough]
            set { _layoutRoadLayer = value; }
        }

        /// <summary>
        /// Distance to Road Setback
        /// </summary>
		public double SpatialLayoutRoadSetbackDistance
		{
            [DebuggerStepThrough] 
			get{return _layoutRoadSetback;}
            [DebuggerStepThrough] 
			set{
				if(value < 0) return;
                _layoutRoadSetback = value;
			}
		}

        /// <summary>
        /// Road Setback Units
        /// </summary>
		public ICVUnit SpatialLayoutRoadSetbackUnits
		{
            [DebuggerStepThrough] 
			get{return _layoutRoadSetbackUnit;}
            [DebuggerStepThrough] 
			set{
				if(value == null)
					throw new ArgumentException("Value cannot be nothing");
                _layoutRoadSetbackUnit = value;
			}
		}

        /// <summary>
        /// Building Spatial Building Type - points or footprints
        /// </summary>
		public ecv_BuildOutSpatialBuildingType SpatialBuildingType
		{
            [DebuggerStepThrough] 
			get{return _buildingType;}
            [DebuggerStepThrough] 
			set{_buildingType = value;}
		}
        /// <summary>
        /// Return SpatialBuilding Type as string
        /// </summary>
		public string SpatialBuildingTypeString
		{
            [DebuggerStepThrough] 
			get{
				switch(_buildingType)
				{
					case ecv_BuildOutSpatialBuildingType.POINTS:
                        return Properties.Resources.str_points;
					case ecv_BuildOutSpatialBuildingType.FOOTPRINTS:
                        return Properties.Resources.str_footprints;
					default:
						return null;
				}
			}
            [DebuggerStepThrough] 
			set{
				// Text that matches neither resource leaves the building type unchanged.
				if(value.ToLower() == Properties.Resources.str_points.ToLower()) SpatialBuildingType = ecv_BuildOutSpatialBuildingType.POINTS;
				else if(value.ToLower() == Properties.Resources.str_footprints.ToLower()) SpatialBuildingType = ecv_BuildOutSpatialBuildingType.FOOTPRINTS;
			}
		}

        /// <summary>
        /// Collection of DDD Models used for this land use
        /// </summary>
        public DDDModelsCollection DDDModels
        {
            [DebuggerStepThrough]
            get { return _DDDModels; }
        }

        /// <summary>
        /// Return a delimited string of DDD Model Paths.
        /// </summary>
		public string DDDModelPaths
		{
			[DebuggerStepThrough] 
			get { 				
				string str = "";
				// Joined with ";" and no trailing separator. The setter splits on the same
				// character.
				foreach (DDDModelParameter d in DDDModels)
				{
					if (str == "") str = d.ModelPath;
					else str += ";" + d.ModelPath;
				}
				return str;
			}
			[DebuggerStepThrough] 
			set { 
                // Replaces all models. Each path becomes one model named after its file name
                // without extension and tagged with the current UseCode.
                DDDModels.Clear();
                string nameOnly = null;
                foreach (string path in value.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    nameOnly = System.IO.Path.GetFileNameWithoutExtension(path);
                    DDDModels.Add(new DDDModelParameter(this.UseCode, nameOnly, null, path));
                }
			}
		}

        /// <summary>
        /// Return a list of Resdidential Measurement options
        /// </summary>
        public static string[] ResidentialMeasurementOptions
		{
			get
			{ 
			    // Each option matches a branch of the ResidentialMeasurement parser once
			    // lowercased.
			    return new string[] {"DU per acre", "DU per hectare", "Min. Lot Size (acres)", "Min. Lot Size (hectares)", "Number of DU", "Units per acre", "Units per hectare"}; 
			}
		}
        /// <summary>
        /// Get the sytem building footprint units
        /// </summary>
        public static ICVUnit SystemBuildingFootprintUnits
        {
            get { return _systemBFUnit; }
        }

        /// <summary>
        /// Get the sytem Residential Density Units
        /// </summary>
		public static ICVUnit SystemResidentialDensityUnits
		{
			get{return _systemRDUnit;}
		}

        /// <summary>
        /// Get the sytem Non-Residential Density Units
        /// </summary>
        public static ICVUnit SystemNonResidentialDensityUnits
		{
			get{return _systemNRDUnit;}
		}

        /// <summary>
        /// Get the sytem Residential Density Measurement
        /// </summary>
        public static string SystemResidentialMeasurement
		{
			get{return _systemResMsrmt;}
		}

        /// <summary>
        /// Get the sytem Non Residential Density Measurement
        /// </summary>
        public static string SystemNonResidentialMeasurement
		{
			get{return _systemNResMsrmt;}
		}

        /// <summary>
        /// Get the sytem Road Setback Distance
        /// </summary>
        public static double SystemRoadSetback
		{
			get{return _systemRdSetback;}
		}

        /// <summary>
        /// Get the sytem Road Setback Units
        /// </summary>
        public static ICVUnit SystemRoadSetbackUnits
        {
			get{return _systemRdSetbackUnit;}
		}

        /// <summary>
        /// Get the sytem Minimum Building Separation
        /// </summary>
        public static double SystemMinimumSeparation
		{
			get{return _systemMinSep;}
		}

        /// <summary>
        /// Get the sytem Building Separation Distance Units
        /// </summary>
        public static ICVUnit SystemMinimumSeparationUnits
        {
			get{return _systemMinSepUnit;}
		}

        /// <summary>
        /// Get or Set the Default building footprint units
        /// </summary>
		public static ICVUnit DefaultBuildingFootprintUnits
		{
			get{return _defaultBFUnit;}
			// Only instances created or reset after this change pick up the new value.
			set{_defaultBFUnit = value;}
		}

        /// <summary>
        /// Get or Set the Default Residential Density Units
        /// </summary>
		public static ICVUnit DefaultResidentialDensityUnits
		{
			get{return _defaultRDUnit;}
			set{_defaultRDUnit = value;}
		}
        /// <summary>
        /// Get or Set the Default Non-Residential Density Units
        /// </summary>
		public static ICVUnit DefaultNonResidentialDensityUnits
		{
			get{return _defaultNRDUnit;}
			set{_defaultNRDUnit = value;}
		}
        /// <summary>
        /// Get or Set the Default Residential Density measurment
        /// </summary>
		public static string DefaultResidentialMeasurement
		{
			get{return _defaultResMsrmt;}
			set{_defaultResMsrmt = value;}
		}
        /// <summary>
        /// Get or Set the Default Non-Residential Density measurment
        /// </summary>
		public static string DefaultNonResidentialMeasurement
		{
			get{return _defaultNResMsrmt;}
			set{_defaultNResMsrmt = value;}
		}
        /// <summary>
        /// Get or Set the Default Road Setback
        /// </summary>
		public static double DefaultRoadSetback
		{
			get{return _defaultRdSetback;}
			set{_defaultRdSetback = value;}
		}
        /// <summary>
        /// Get or Set the Default Road Setback Units
        /// </summary>
		public static ICVUnit DefaultRoadSetbackUnits
		{
			get{return _defaultRdSetbackUnit;}
			set{_defaultRdSetbackUnit = value;}
		}
        /// <summary>
        /// Get or Set the Default Building Separation Distance
        /// </summary>
        public static double DefaultMinimumSeparation
		{
			get{return _defaultMinSep;}
			set{_defaultMinSep = value;}
		}
        /// <summary>
        /// Get or Set the Default Building Separation Units
        /// </summary>
        public static ICVUnit DefaultMinimumSeparationUnits
        {
			get{return _defaultMinSepUnit;}
			set{_defaultMinSepUnit = value;}
		}

		#endregion
	}

    #endregion
}
