/*
 * Holds the settings of one build-out scenario: its analysis, projected spatial reference, input,
 * constraint and existing-building layers, land-use rules, value sources, floor-area unit,
 * minimum-lot-size options and storage where clause. Load and Save move these settings through a
 * flat dictionary keyed by upper-case names, with nested Hashtables for the layer and value
 * collections. Initialize binds the stored layer parameters to the feature layers of a map by
 * layer ID and drops the ones the map lacks, so it should run after Load and again whenever the
 * map changes. Clone and CopyTo duplicate the settings, calling Clone on each layer and value
 * parameter.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing.Design;

using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Most members are plain accessors over the fields below; Initialize and the LandUseRules
	/// setter also look up layers in the wrapped map.
	/// </summary>
	public class AnalysisEnvironment : IBuildOutAnalysisEnvironment, ICloneable, IDisposable
	{
		/// <summary>
		/// BuildOutWorkspace reads its workspace name from this analysis, and Clone passes the same
		/// instance to the copy rather than cloning it.
		/// </summary>
		private ICVAnalysis          _Analysis;

		private ISpatialReference _SpatialReference;

		
		/// <summary>
		/// Null until set or loaded; Initialize clears it when its layer ID is not in the map.
		/// </summary>
		private IInputLayerParameter _InputLayer;
		private ICVUnit _OutputFAUnits;

		/// <summary>
		/// Stored as its integer value under EXECUTION_LEVEL.
		/// </summary>
		private ecv_BuildOutExecution _ExecutionLevel;

		private ConstraintLayersCollection _ConstraintLyrs;
		private BuildingLayersCollection _BuildingsLyrs;

		/// <summary>
		/// Only the where clause is read and written here; Clone and CopyTo copy that string into
		/// the target's own filter instead of sharing the filter.
		/// </summary>
		private IQueryFilter _QueryFilter;

		private LandUseRulesCollection _LandUseRules;

		private string _sScenario;
		
		/// <summary>
		/// Null until Initialize or the private constructor supplies a map, and reset to null by
		/// Dispose or Initialize(null).
		/// </summary>
		private BuildOutMap _BOMap;

		private ValueParameterCollection _ValueSources;


		/// <summary>
		/// Saved and loaded under RANDOM_TRIES.
		/// </summary>
		private int _iRandomTries = 10; // default to 10;

		// min_lot_size
		private double _MinLotSize;
		private bool _UseMinLotSize; // if this is false, don't enforce the minimum-lot-size
		private ICVUnit _MinLotSizeUnit;

		/// <summary>
		/// constructors
		/// </summary>
		[DebuggerStepThrough]
		public AnalysisEnvironment ()
		{
			// These defaults give a usable empty environment: unknown coordinate system,
			// square-foot units, minimum lot size off, numeric execution and empty collections.
			_SpatialReference = new UnknownCoordinateSystemClass();
			_InputLayer = null;
			_OutputFAUnits = CVUnits.Instance["sq feet"];
			_MinLotSize = 0.0;
			_MinLotSizeUnit = CVUnits.Instance["sq feet"];
			_UseMinLotSize = false;

			_ExecutionLevel = ecv_BuildOutExecution.Numeric;
			_ConstraintLyrs = new ConstraintLayersCollection();
			_BuildingsLyrs = new BuildingLayersCollection();
			_LandUseRules = new LandUseRulesCollection();
			_QueryFilter = new QueryFilterClass();
			_ValueSources = new ValueParameterCollection();
			// The value sources start filled by InitializeAll, which is why Clone clears them
			// before copying.
			_ValueSources.InitializeAll();
		}

		[DebuggerStepThrough]
		public AnalysisEnvironment(ICVAnalysis analysis, ISpatialReference spatialReference) : this()
		{
			// The as-cast yields null both for a null argument and for any system that is not
			// projected, so each of these throws before any field is set.
			IProjectedCoordinateSystem projCS = spatialReference as IProjectedCoordinateSystem;
			if ( projCS == null )
				throw new InvalidCoordinateSystemException(
					InvalidCoordinateSystemException.InvalidTypeMessage(InvalidCoordinateSystemException.cvCoordinateSystemType.ProjectedCoordinateSystem));


			_Analysis = analysis;
			_SpatialReference = spatialReference;
		} // constructor

		/// <summary>
		/// Used only by Clone: it skips the projected-system check and wraps the given map at once,
		/// so the copy starts bound to the same map.
		/// </summary>
		[DebuggerStepThrough]
		private AnalysisEnvironment ( ICVAnalysis analysis, ISpatialReference spatialReference, IMap map) : this()
		{
			
			_Analysis = analysis;
			_SpatialReference = spatialReference;
			_BOMap = new BuildOutMap(map);

		} // constructor



       #region IDisposable Implementation

		//needs to know when it has been disposed
		private bool _bDisposed = false;

		//deterministic disposal - clean up what we have created.
		[DebuggerStepThrough]
		public void Dispose()
		{
			Dispose(true);
			// Suppressing finalization keeps the finalizer from running the cleanup again after an
			// explicit Dispose.
			GC.SuppressFinalize(this);

		}//Dispose(void)

		[DebuggerStepThrough]
		private void Dispose(bool bDisposing)
		{
			
			//to see if the dispose method has run
			if (!_bDisposed)
			{
				_ConstraintLyrs.Clear();
				_BuildingsLyrs.Clear();

				_InputLayer = null;

				_BOMap = null;

				// Because the flag is set here, a second Dispose, or the finalizer after Dispose,
				// does nothing.
				_bDisposed = true;
			}

		}//Dispose(bool)

		//by the object Finalizer
		[DebuggerStepThrough]
		~AnalysisEnvironment()
		{
			Dispose(false);

		}//~AnalysisEnvironment

       #endregion

		#region ICloneable Implementation

		#region duplicating old code in an effort to be effecient.

		
		[DebuggerStepThrough]
		public object Clone()
		{
			AnalysisEnvironment clonedBOAEnv;

			// The spatial reference is cloned through IClone, but the analysis and the IMap are
			// passed as the same objects; only the BuildOutMap wrapper is new.
			clonedBOAEnv = new AnalysisEnvironment(_Analysis, (ISpatialReference)((IClone)SpatialReference).Clone(), ((BuildOutMap)_BOMap).Map);

			clonedBOAEnv.Name = String.Copy(Name);

			clonedBOAEnv.BuildingPlacerRandomTries = BuildingPlacerRandomTries;
			
			if (InputLayer != null)
			{
				clonedBOAEnv.InputLayer = (IInputLayerParameter)((ICloneable)InputLayer).Clone();
			}
					
			if (OutputFloorAreaUnit != null)
			{
				// The floor-area unit is looked up again in CVUnits.Instance by its name rather
				// than assigned directly.
				clonedBOAEnv.OutputFloorAreaUnit = CVUnits.Instance[((ICVAnalysisComponent)OutputFloorAreaUnit).Name];
			}

			if (MinLotSizeUnit != null)
			{
				// The minimum-lot-size unit, unlike the floor-area unit, is shared by reference
				// between both environments.
				clonedBOAEnv.MinLotSizeUnit = (ICVUnit)(MinLotSizeUnit);
			}

			clonedBOAEnv.UseMinLotSize = UseMinLotSize;

			clonedBOAEnv.MinLotSize = MinLotSize;

			if ( StorageQueryFilter != null )
			{
				// The clone's filter was created by its constructor, so only the where clause
				// string is copied.
				clonedBOAEnv.StorageQueryFilter.WhereClause = String.Copy(StorageQueryFilter.WhereClause);
			}
			
			if ( ConstraintLayers != null)
			{
				// The clone's layer collections are empty from its constructor, so each parameter
				// is cloned and appended without clearing first.
				foreach ( ConstraintLayerParameter cons in ConstraintLayers )
				{
					clonedBOAEnv.ConstraintLayers.Add((LayerParameter)((ICloneable)cons).Clone());
				}
			}

			if ( ExistingBuildingsLayers != null)
			{
				foreach ( BuildingLayerParameter ex in ExistingBuildingsLayers )
				{
					clonedBOAEnv.ExistingBuildingsLayers.Add((LayerParameter)((ICloneable)ex).Clone());
				}
			}

			// Land-use rules are not copied; the clone keeps the empty collection from its
			// constructor.
			clonedBOAEnv.ExecutionLevel = ExecutionLevel;

			// Without this clear, the defaults from InitializeAll would stay beside the copied
			// value sources.
			clonedBOAEnv.ValueSources.Clear();

			if (ValueSources != null)
			{
				foreach ( ValueParameter val in ValueSources )
				{
					clonedBOAEnv.ValueSources.Add((ValueParameter)((ICloneable)val).Clone());
				}
			}

			return clonedBOAEnv;

		} // clone(void)

		#endregion

		/// <summary>
		/// 
		/// </summary>
		/// <param name="BOAEnv"></param>
		public void CopyTo (IBuildOutAnalysisEnvironment BOAEnv) 
		{
			((AnalysisEnvironment)BOAEnv).BuildingPlacerRandomTries = BuildingPlacerRandomTries;
			// The target must be an AnalysisEnvironment, or the casts throw InvalidCastException;
			// Name, spatial reference, map, analysis and land-use rules are not copied.
			if (InputLayer != null) 
			{
				((AnalysisEnvironment)BOAEnv).InputLayer = (IInputLayerParameter)((ICloneable)InputLayer).Clone();
			}
			if (OutputFloorAreaUnit != null) {
				((AnalysisEnvironment)BOAEnv).OutputFloorAreaUnit = CVUnits.Instance[((ICVAnalysisComponent)OutputFloorAreaUnit).Name];
			}

			if (MinLotSizeUnit != null) 
			{
				((AnalysisEnvironment)BOAEnv).MinLotSizeUnit = (ICVUnit)(MinLotSizeUnit);
			}

			((AnalysisEnvironment)BOAEnv).UseMinLotSize = UseMinLotSize;
			((AnalysisEnvironment)BOAEnv).MinLotSize = MinLotSize;

			if (StorageQueryFilter != null) 
			{
				((AnalysisEnvironment)BOAEnv).StorageQueryFilter.WhereClause = String.Copy(StorageQueryFilter.WhereClause);
			}
			
			((AnalysisEnvironment)BOAEnv).ConstraintLayers.Clear();
			// The target's list was cleared just above, so the copied parameters replace what it
			// held instead of adding to it.
			if (ConstraintLayers != null)
			{
				foreach (ConstraintLayerParameter cons in ConstraintLayers) 
				{
					((AnalysisEnvironment)BOAEnv).ConstraintLayers.Add((LayerParameter)((ICloneable)cons).Clone());
				}
			}

			((AnalysisEnvironment)BOAEnv).ExistingBuildingsLayers.Clear();
			if (ExistingBuildingsLayers != null)
			{
				foreach (BuildingLayerParameter ex in ExistingBuildingsLayers) 
				{
					((AnalysisEnvironment)BOAEnv).ExistingBuildingsLayers.Add((LayerParameter)((ICloneable)ex).Clone());
				}
			}
			
			((AnalysisEnvironment)BOAEnv).ExecutionLevel = ExecutionLevel;

			((AnalysisEnvironment)BOAEnv).ValueSources.Clear();
			if (ValueSources != null) 
			{
				foreach (ValueParameter val in ValueSources) 
				{
					((AnalysisEnvironment)BOAEnv).ValueSources.Add((ValueParameter)((ICloneable)val).Clone());
				}
			}
		} // CopyTo(void)

		#endregion

		public string Name
		{
			get
			{
				return _sScenario;
			}
			set
			{
				_sScenario = value;
			}
		}// Name: string

		public ISpatialReference SpatialReference
		{
			[DebuggerStepThrough]
			get
			{
				return _SpatialReference;
			}
		}// SpatialReference 

		public BuildOutWorkspace BuildOutWorkspace
		{
			[DebuggerStepThrough]
			get
			{
				// A new BuildOutWorkspace is built on every read from the analysis's workspace
				// name.
				return new BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(_Analysis,false));
			}
		}  // BuildOutWorkspace()

		public IInputLayerParameter InputLayer
		{
			[DebuggerStepThrough]
			get
			{
				return _InputLayer;
			}
			[DebuggerStepThrough]
			set
			{
				_InputLayer = value;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="Map"></param>
		public void Initialize (IMap Map)
		{

			// A null map unbinds the environment but leaves the stored layer parameters untouched.
			if ( Map == null)
				{
					_BOMap = null;
					return;
				}

			bool colCheck = false;

			if ( _BOMap == null)
			{
				_BOMap = new BuildOutMap(Map);
				colCheck = true;
			}
			else
			{
				// Layers are relinked only when the wrapper is new or wraps a different map; the
				// same IMap instance, compared by reference, skips all lookups.
				if (_BOMap.Map == Map)
				{
					colCheck = false;
				}
				else
				{
					((IDisposable)_BOMap).Dispose();
					_BOMap = null;

					// The old wrapper was disposed just above before this one for the new map
					// replaces it.
					_BOMap = new BuildOutMap(Map);
					colCheck = true;
				}
			}
			
			if ( colCheck)
			{
				int i = 0;
				IFeatureLayer featLyr = null;
				ArrayList removeLyrs = null;

				if ( _InputLayer != null)
				{
					try
					{
						// The input layer is matched by its stored LayerID and dropped when the
						// map has no such layer; an exception from the lookup is swallowed and
						// leaves the input layer as it was.
						featLyr = (IFeatureLayer)_BOMap.GetFeatureLayer(_InputLayer.LayerID);
					
						if ( featLyr == null)
						{
							_InputLayer = null;
						}
						else
						{
							_InputLayer.FeatureLayer = featLyr;
						}
					}
					catch (Exception e)
					{
					}
				}

				try
				{
					removeLyrs = new ArrayList();
					// Missing constraint layers are only collected here and removed in a second
					// loop, because removing items from _ConstraintLyrs while the foreach
					// enumerates it would break the enumeration.
					foreach ( ConstraintLayerParameter cLyr in _ConstraintLyrs)
					{
						featLyr = (IFeatureLayer)_BOMap.GetFeatureLayer(cLyr.LayerID);
						if ( featLyr == null)
						{
							removeLyrs.Add(cLyr);
						}
						else
						{
							cLyr.FeatureLayer = featLyr;
						}
					} // foreach (ConstraintLayerParameter cLyr in _ConstraintLyrs)
					try
					{
						// Each parameter is disposed before removal; an exception stops the
						// remaining removals, but the list is still cleared.
						foreach (ConstraintLayerParameter cLyr in removeLyrs)
						{
							((IDisposable)cLyr).Dispose();
							_ConstraintLyrs.Remove(cLyr);
						}
					}
					catch (Exception e)
					{
						//iterator failure
					}
					finally
					{
						removeLyrs.Clear();
					}
				}
				catch (Exception f)
				{
					//iterator failure while updating constraint Layers
				}

			
				try
				{
					removeLyrs = new ArrayList();
					// Existing-building layers follow the same collect-then-remove pattern as the
					// constraint layers.
					foreach ( BuildingLayerParameter bLyr in _BuildingsLyrs)
					{
						for ( i = 0; i < _BOMap.Map.LayerCount; i++)
						{
							featLyr =  (IFeatureLayer)_BOMap.GetFeatureLayer(bLyr.LayerID);
							if ( featLyr == null)
							{
								removeLyrs.Add(bLyr);
							}
							else
							{
								bLyr.FeatureLayer = featLyr;
							}
						

						} // for (i = 0; i < _BOMap.Map.LayerCount; i++)
					}// foreach (BuildingLayerParameter bLyr in _BuildingsLyrs)
					try
					{
						foreach (BuildingLayerParameter bLyr in removeLyrs)
						{
							((IDisposable)bLyr).Dispose();
							_BuildingsLyrs.Remove(bLyr);
						}
					}
					catch (Exception e)
					{
						//iterator failure
					}
					finally
					{
						removeLyrs.Clear();
					}
				}
				catch (Exception f)
				{
					//iterator failure while updating BuildingsLayers
				}

				try
				{
	                LayerParameter spl = null;
					// Land-use rules are never removed; a roads layer with LayerID -1 is left
					// alone, and one missing from the map is replaced by a fresh
					// BuildOutLayerParameter.
					foreach ( LandUseParameter lang in _LandUseRules)
					{
						spl = lang.SpatialLayoutRoadsLayer;
						if (spl != null)
						{
							if ( spl.LayerID != -1)
							{
								featLyr = (IFeatureLayer)_BOMap.GetFeatureLayer(spl.LayerID);
								if ( featLyr == null)
								{
									lang.SpatialLayoutRoadsLayer = new BuildOutLayerParameter();
								}
								else
								{
									spl.FeatureLayer = featLyr;
								}
							} // spl.LayerID != -1)

						} // if (spl != null)
					} // foreach (LandUseParameter lang in _LandUseRules)
				}
				catch (Exception k)
				{
					//iterator failure while updating LU SPLs
				}
			}// if (colCheck)
		}// Initialize(IMap Map)

		/// <summary>
		/// Reads and writes OutputFloorAreaUnit, so both names share one field.
		/// </summary>
		public ICVUnit OutputFloorAreaUnits
		{
			get
			{
				return this.OutputFloorAreaUnit;
			}
			set
			{
				this.OutputFloorAreaUnit = value;
			}
		}

		public ICVUnit OutputFloorAreaUnit
		{
			[DebuggerStepThrough]
			get
			{
				return _OutputFAUnits;
			}
			[DebuggerStepThrough]
			set
			{
				_OutputFAUnits = value;
			}
		}

		public ecv_BuildOutExecution ExecutionLevel
		{
			get
			{
				return _ExecutionLevel;
			}
			set
			{
				_ExecutionLevel = value;
			}
		}

		public ConstraintLayersCollection ConstraintLayers
		{
			[DebuggerStepThrough]
			get
			{
				return _ConstraintLyrs;
			}
			[DebuggerStepThrough]
			set
			{
				// The items are copied into the existing collection instead of keeping the given
				// one, so references returned earlier by the getter see the new contents.
				if ( _ConstraintLyrs == null)
				{
					_ConstraintLyrs = new ConstraintLayersCollection();
				}
				else
				{
					_ConstraintLyrs.Clear();
				}

				foreach (ConstraintLayerParameter cons in value)
				{
					_ConstraintLyrs.Add((LayerParameter)cons);
				}

			}
		}// ConstraintLayers

		/// <summary>
		/// Forwards to ExistingBuildingsLayers, so both names share one collection.
		/// </summary>
		public BuildingLayersCollection ExistingBuildingLayers
		{
			get
			{
				return this.ExistingBuildingsLayers;
			}
			set
			{
				ExistingBuildingsLayers = value;
			}
		}

		public BuildingLayersCollection ExistingBuildingsLayers
		{
			[DebuggerStepThrough]
			get
			{
				return _BuildingsLyrs;
			}
			[DebuggerStepThrough]
			set
			{
				if ( _BuildingsLyrs == null)
				{
					_BuildingsLyrs = new BuildingLayersCollection();
				}
				else
				{
					_BuildingsLyrs.Clear();
				}

				foreach (BuildingLayerParameter ex in value)
				{
					_BuildingsLyrs.Add((LayerParameter)ex);
				}
			}

		}

		public LandUseRulesCollection LandUseRules
		{
			[DebuggerStepThrough]
			get
			{
				return _LandUseRules;
			}
			[DebuggerStepThrough]
			set
			{
				
				// The rules collection is stored as given, then each roads layer is relinked as in
				// Initialize; with no map bound, the first lookup throws, the exception is
				// swallowed, and the remaining rules keep their layer parameters unchanged.
				_LandUseRules = value;

				try
				{
					LayerParameter spl = null;
					IFeatureLayer featLyr = null;
					foreach ( LandUseParameter lang in _LandUseRules)
					{
						spl = lang.SpatialLayoutRoadsLayer;
						if (spl != null)
						{
							if ( spl.LayerID != -1)
							{
								featLyr = (IFeatureLayer)_BOMap.GetFeatureLayer(spl.LayerID);
								if ( featLyr == null)
								{
									lang.SpatialLayoutRoadsLayer = new BuildOutLayerParameter();
								}
								else
								{
									spl.FeatureLayer = featLyr;
								}
							} // spl.LayerID != -1)

						} // if (spl != null)
					} // foreach (LandUseParameter lang in _LandUseRules)
				}
				catch (Exception k)
				{
					//iterator failure while updating LU SPLs
				}
			}
		}


		/// <summary>
		/// Read-only: callers change the where clause on the returned filter rather than replacing
		/// it.
		/// </summary>
		public IQueryFilter StorageQueryFilter
		{
			[DebuggerStepThrough]
			get
			{
				return _QueryFilter;
			}
		}

		/// <summary>
		/// 
		/// </summary>
		/// <param name="settings"></param>
		public void Load(IDictionary settings)
		{
			try
			{
				// Every key is optional; an absent key leaves the current value, so loading into a
				// fresh environment keeps the constructor defaults.
				Hashtable setts = null;
				string sUnitName = null;
				if (settings["RANDOM_TRIES"] != null)
				{
					_iRandomTries = Convert.ToInt32(settings["RANDOM_TRIES"]);
				}
				if (settings["EXECUTION_LEVEL"] != null)
				{
					_ExecutionLevel = (ecv_BuildOutExecution)Convert.ToInt32(settings["EXECUTION_LEVEL"]);
				}

				if (settings["INPUT_LAYER"] != null)
				{
					// Nested settings must be Hashtables; another dictionary type fails the cast
					// and surfaces as the wrapped load error.
					setts = (Hashtable)(settings["INPUT_LAYER"]);

					// The new input layer replaces any existing one and is not bound to a feature
					// layer until Initialize runs.
					_InputLayer = new InputLayerParameter();
					_InputLayer.Load(setts);
					
				}

				if (settings["OUTPUT_FLOOR_AREA_UNIT"] != null)
				{
					sUnitName = Convert.ToString(settings["OUTPUT_FLOOR_AREA_UNIT"]);
					_OutputFAUnits = CVUnits.Instance[sUnitName];
				}

				// min_lot_size
				if (settings["USE_MIN_LOT_SIZE"] != null)
				{
					// The three lot-size keys are read only when USE_MIN_LOT_SIZE is present, and
					// a failure keeps the assignments that already ran; for example, an
					// unconvertible MIN_LOT_SIZE leaves the flag loaded but the size and unit
					// unchanged.
					try
					{
						_UseMinLotSize = Convert.ToBoolean(settings["USE_MIN_LOT_SIZE"]);
						_MinLotSize = Convert.ToDouble(settings["MIN_LOT_SIZE"]);
						_MinLotSizeUnit = CVUnits.Instance[Convert.ToString(settings["MIN_LOT_SIZE_UNIT"])];
					}
					catch (Exception e)
					{}
				}

				if (settings["CONSTRAINT_LAYERS"] != null)
				{
					setts = (Hashtable)settings["CONSTRAINT_LAYERS"];
					if ( _ConstraintLyrs == null)
					{
						_ConstraintLyrs = new ConstraintLayersCollection();
					}

					// Existing collections are loaded in place through their own Load with the
					// nested table.
					_ConstraintLyrs.Load(setts);

				}
				if (settings["EXISTING_BUILDINGS_LAYERS"] != null)
				{
					setts = (Hashtable)settings["EXISTING_BUILDINGS_LAYERS"];
					if ( _BuildingsLyrs == null)
					{
						_BuildingsLyrs = new BuildingLayersCollection();
					}
					_BuildingsLyrs.Load(setts);
				}
				if (settings["STORAGE_WHERE_CLAUSE"] != null)
				{
					sUnitName = Convert.ToString(settings["STORAGE_WHERE_CLAUSE"]);
					if ( _QueryFilter == null)
						_QueryFilter = new QueryFilterClass();

					_QueryFilter.WhereClause = sUnitName;
				}

				if (settings["VALUE_SOURCES"] != null)
				{
					setts = (Hashtable)settings["VALUE_SOURCES"];
					if (_ValueSources == null)
						_ValueSources = new ValueParameterCollection();
                    _ValueSources.Load(setts);
				}
			}
			catch(Exception e)
			{
                // Any failure, including a cast or conversion error, is rethrown with the original
                // as inner exception.
                throw new Exception("BuildOut Analysis Environment Load Error", e);
			}


		}

		public void Save(System.Collections.IDictionary settings)
		{
			Hashtable setts = null;

			try
			{
				// Add throws when a key is already present, so Save expects a dictionary without
				// these keys; such an error is wrapped like any other.
				settings.Add("RANDOM_TRIES", _iRandomTries);
				settings.Add("EXECUTION_LEVEL", (int)_ExecutionLevel);

				if (_InputLayer != null)
				{
					setts = new Hashtable();
					_InputLayer.Save(setts);
					settings.Add("INPUT_LAYER", setts);
				}

				if ( _OutputFAUnits != null)
				{
					settings.Add("OUTPUT_FLOOR_AREA_UNIT", ((ICVAnalysisComponent)_OutputFAUnits).Name);
				}

				// min_lot_size
				if ( _MinLotSizeUnit != null)
				{
					// The unit is saved by name so Load can look it up in CVUnits.Instance again.
					settings.Add("MIN_LOT_SIZE_UNIT",((ICVAnalysisComponent)_MinLotSizeUnit).Name);
				}
				settings.Add("MIN_LOT_SIZE", _MinLotSize);
				settings.Add("USE_MIN_LOT_SIZE", _UseMinLotSize);

				if ( _ConstraintLyrs != null)
				{
					setts = new Hashtable();
					_ConstraintLyrs.Save(setts);
					settings.Add("CONSTRAINT_LAYERS", setts);
				}

				if ( _BuildingsLyrs != null)
				{
					setts = new Hashtable();
					_BuildingsLyrs.Save(setts);
					settings.Add("EXISTING_BUILDINGS_LAYERS", setts);
				}
				
				if ( _QueryFilter != null)
				{
					// The where clause is trimmed on save; Load assigns whatever string it finds.
					settings.Add("STORAGE_WHERE_CLAUSE", _QueryFilter.WhereClause.Trim());
				}

				if ( _ValueSources != null)
				{
					// Value sources are written only when FromLULayerCount is above zero;
					// otherwise the key is omitted and a later Load keeps the default value
					// sources.
					if (_ValueSources.FromLULayerCount() > 0)
					{
						setts = new Hashtable();
						_ValueSources.Save(setts, true);
						settings.Add("VALUE_SOURCES", setts);
					}
				}
			}
			catch(Exception e)
			{
                throw new Exception("BuildOut Analysis Environment Save Error", e);
			}
		}


		public BuildOutMap BuildOutMap
		{
			get
			{
				return _BOMap;
			}

		}

		public bool IsEmpty
		{
			get
			{
				bool isEmpty = false;
				try
				{
					
					bool inputLayer = ( InputLayer != null && !InputLayer.LayerName.Trim().Equals(""));
					bool luLayers = ( LandUseRules != null && LandUseRules.Count > 0);
					bool consLayers = ( ConstraintLayers != null && ConstraintLayers.Count > 0);
					bool buildLayers = ( ExistingBuildingsLayers != null && ExistingBuildingsLayers.Count > 0);
				
					// Empty only when all four checks are false; for example, an input layer named
					// with spaces alone and no rules or layers gives true, while a single
					// constraint layer gives false.
					isEmpty = !(inputLayer || luLayers || consLayers || buildLayers);
				}
				catch (Exception e)
				{
					// Any exception in the checks, such as a null LayerName, is rethrown as a
					// critical BuildoutException.
					throw new BuildoutException ("Analysis Environment Empty Error...", e, ecv_ErrorLevel.Critical);
				}
				return isEmpty;

			}// get..
		} // IsEmpty


		public ValueParameterCollection ValueSources
		{
			[DebuggerStepThrough]
			get
			{
				return _ValueSources;
			}
			[DebuggerStepThrough]
			set
			{
				// A new collection is built every time and the given items are added without
				// cloning; a null value leaves it empty, without the InitializeAll defaults.
				_ValueSources = new ValueParameterCollection();
				if (value != null)
				{
					foreach (ValueParameter val in value)
					{
						_ValueSources.Add(val);
					}
				}
			}
		}

		public int BuildingPlacerRandomTries
		{
			get
			{
				return _iRandomTries;
			}
			set
			{
				_iRandomTries = value;
			}
		}

		public double MinLotSize
		{
			[DebuggerStepThrough]
			get
			{
				return _MinLotSize;
			}
			[DebuggerStepThrough]
			set
			{
				_MinLotSize = value;
			}
		}

		public ICVUnit MinLotSizeUnit
		{
			[DebuggerStepThrough]
			get
			{
				return _MinLotSizeUnit;
			}
			[DebuggerStepThrough]
			set
			{
				_MinLotSizeUnit = value;
			}
		}


		public bool UseMinLotSize
		{
			[DebuggerStepThrough]
			get
			{
				return _UseMinLotSize;
			}
			[DebuggerStepThrough]
			set
			{
				_UseMinLotSize = value;
			}
		}

		/// <summary>
		/// BuildOutWorkspace uses whichever analysis is set at the time it is read.
		/// </summary>
		public ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
			set
			{
				_Analysis = value;
			}
		}

	} // AnalysisEnvironment
} // RenmeLix.BuildOut namespace
