using System;
using System.Collections;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.ProgressMonitor;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	#region SpatialBuildOutModel Class
	/// <summary>
	/// The analysis model that will place buildings within the study area input feature class.
	/// </summary>
	public class SpatialBuildOutModel : IDisposable
	{
		// Data Members
		#region Data Members
		private bool							_bDisposed;						// boolean flagging whether this object has been disposed of.
		private BuildingPlacer					_bldgPlacer;					// building placer object
		private VisualBuildOutModel				_VisualModel;					// the visual model object used to model DDD

		private ESRI.ArcGIS.Geodatabase.IFeatureClass 					_fclsBArea;						// study area (buildable area) feature class
		private ESRI.ArcGIS.Geodatabase.IFeatureClass 					_fclsBldgs;						// staging feature class for building points used for 3D modelling
		private ESRI.ArcGIS.Geodatabase.IFeatureClass 					_fclsFoots;						// staging feature class for building footprints
        private ProgressMonitorForm _progressMonitorForm = ProgressMonitorForm.Instance;
		#endregion
		
		// Construction/Destruction
		#region Construction and Destruction
		/// <summary>
		/// The public constructor of the SpatialBuildOutModel.
		/// </summary>
		public SpatialBuildOutModel(IFeatureClass buildableArea, IFeatureClass buildings, IFeatureClass footprints)
		{
			_bDisposed = false;
			_bldgPlacer = new BuildingPlacer();
			_VisualModel = new VisualBuildOutModel(buildings);
			_fclsBArea = buildableArea;
			_fclsBldgs = buildings;
			_fclsFoots = footprints;
		}
		
		/// <summary>
		/// Implements the IDisposable interface for this object.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
				
		/// <summary>
		/// Called by <see cref="Dispose()"/> passing true and the garbage collector with a call back to the destructor 
		/// passing false.
		/// </summary>
		/// <param name="bDisposing">Flag bDisposing = true if called from the Dispose method, false if 
		/// called from the garbage collector.</param>
		private void Dispose(bool bDisposing)
		{
			if (!_bDisposed)
			{
				// perform cleanup
				_bldgPlacer = null;
				if (_VisualModel != null)
				{
					_VisualModel.Dispose();
					_VisualModel = null;
				}
				
				_fclsBArea = null;
				_fclsBldgs = null;
				
				// flag that the dtor has run
				_bDisposed = true;
			}
		}
		
		/// <summary>
		/// Implements the unmanaged Finalize method.
		/// </summary>
		~SpatialBuildOutModel()
		{
			// Call dispose method passing false for the managed code.
			Dispose(false);
		}
	
		#endregion
	
		// Methods
		#region Methods

		#region Execute()
		/// <summary>
		/// The main method used to execute the Spatial Build-Out Model, placing new buildings within a study area.
		/// </summary>
		/// <param name="analysisEnv">A set of parameters that define the Build-Out analysis environment</param>
		/// <param name="featureCount">The number of features to be analyzed</param>
		/// <returns>The model statistics, storing the execution time and error messages during the run</returns>
		public ModelStatistics Execute(IBuildOutAnalysisEnvironment analysisEnv, int featureCount)
		{
			// local variables
			ModelStatistics			retStats = new ModelStatistics();
			// Bitwise test: the visual flag may be combined with other execution levels, and when
			// it is set each building written gives its staging row a random 3D model path.
			bool					bExecuteVisual = ((analysisEnv.ExecutionLevel & ecv_BuildOutExecution.Visual) == ecv_BuildOutExecution.Visual);

			retStats.StartTimer();

			// check spatial reference of input feature class
			IGeoDataset gds = _fclsBArea as IGeoDataset;
			// Only a projected system is accepted, because footprint squares are sized from areas
			// in map units. A missing or geographic spatial reference throws before any cursor is
			// opened, so nothing is written.
			if(gds.SpatialReference == null || !(gds.SpatialReference is IProjectedCoordinateSystem))
			{
				throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
			}
			else 
			{
				ISpatialReference 	geomSR = gds.SpatialReference;
				IProjectedCoordinateSystem geomPCS = geomSR as IProjectedCoordinateSystem;
				ILinearUnit geomLinearUnits = geomPCS.CoordinateUnit as ILinearUnit;
			}

			ESRI.ArcGIS.Geodatabase.IFeatureCursor pNoRecycleFeatureCursor = null;
			BuildableAreaBuffer pBuildableAreaBuffer = null;
			try 
			{
				// The update cursor is non-recycling, so each NextFeature returns its own object.
				// pFeature stays valid while other queries run and can then be written back with
				// UpdateFeature.
				pNoRecycleFeatureCursor = _fclsBArea.Update(analysisEnv.StorageQueryFilter, false);

				// containers
				String sAreaUseCode = null;
				String sParentObjectID = null;
				IFeature pFeature = null;
				IFeature pFeatureForMixedUse = null;
				LandUseParameter aLUParam = null;
				LandUseParameter aClonedLUParam = null;
				IGeometry geomSpatialConstrained = null;
				double dblAreaInNumeric = 0.0;
				int intUnitsInNumeric = 0;
				int intMixedUnitsInNumeric = 0;
				BuildingsCollection colExistingBuildings = null;
				BuildingsCollection colBuildingsToPlace = null;
				BuildingsCollection colNewBuildings = null;
				BuildingsCollection colMixedUseNewBuildings = null;
				double dblResUnitsInMixedUse = 0.0;
				double dblFloorAreaResUnitsInMixedUse = 0.0;
				ArrayList colConstraints = null;
				double dblResFloorAreaRatio = 0.0;

				// set up the NumericBuildOutModel's existing building index queries
				NumericBuildOutModel.InitializeExistingBuildingIndexQueries(analysisEnv.InputLayer.FeatureLayer.FeatureClass, 
					analysisEnv.ExistingBuildingLayers, analysisEnv);

				// clear out the statistics
				foreach(LandUseParameter param in analysisEnv.LandUseRules)
				{
					// Totals are reset per run because the load methods only add to them, and one
					// rule's totals accumulate over every study area with that use code.
					param.Statistics.SpatialFloorArea = 0.0;
					param.Statistics.SpatialDwellingUnits = 0.0;
					param.Statistics.SpatialBuildings = 0;
				}

				//Hook into the progress monitor
				_progressMonitorForm.Message = "Running Spatial Build-Out";
				_progressMonitorForm.OverallValue = _progressMonitorForm.OverallValue + 1;
				_progressMonitorForm.StepValue = 0;
				// Uses the same filter as the cursor, so the step count matches the features
				// visited.
				_progressMonitorForm.MaxStepValue = _fclsBArea.FeatureCount(analysisEnv.StorageQueryFilter);

				// for each feature in the feature class
				pFeature = pNoRecycleFeatureCursor.NextFeature();
				while (pFeature != null)
				{
					// buildable area buffer
					pBuildableAreaBuffer = new BuildableAreaBuffer((IFeatureBuffer)pFeature);
					
					// get the land use code for this study area
					sAreaUseCode = pBuildableAreaBuffer.LandUseCode;

					// look in land use rules analysis parameters to get the use rule
					aLUParam = analysisEnv.LandUseRules[sAreaUseCode];
					// A missing rule is recorded against the feature and the feature is left
					// unwritten. The loop carries on with the next study area.
					if (aLUParam == null)
					{
						// error if no land use rule set is found for this land use
						retStats.Errors.Add(new CalculationFailure(pFeature.OID, 
							new BuildoutException( "No land use rule parameter found for use code: " + sAreaUseCode, ecv_ErrorLevel.Critical)));
					}
					else
					{
						// Failures inside this block are recorded against the study area's OID and
						// the run continues. Only errors outside it reach the outer catch and
						// abort.
						try
						{

							//moved up because of possible use of values from from clones
							sParentObjectID = pBuildableAreaBuffer.ParentObjectId;

							//Check to see if any of the land use values are from the LU layer and if so copy the land use
							//and load the new values
							if(analysisEnv.ValueSources.FromLULayerCount() > 0)
							{
								ESRI.ArcGIS.Geodatabase.IQueryFilter pQF = new QueryFilterClass();
								int IDAttributeIndex = analysisEnv.InputLayer.IDAttributeIndex;
								ESRI.ArcGIS.Geodatabase.IField pFld = analysisEnv.InputLayer.FeatureLayer.FeatureClass.Fields.get_Field(IDAttributeIndex);
								if(pFld.Type == esriFieldType.esriFieldTypeString)
								{
									// For string ID fields the value is quoted and embedded single
									// quotes are doubled, so O'Neil becomes 'O''Neil'. A null
									// parent id becomes an empty string.
									pQF.WhereClause = pFld.Name + "='" + (sParentObjectID ?? String.Empty).Replace("'", "''") +"'";
								}
								else
								{
									// Numeric ID fields take the parent id unquoted.
									pQF.WhereClause = pFld.Name + (String.IsNullOrEmpty(sParentObjectID) ? " IS NULL" : "=" + sParentObjectID);
								}
								// Only the first matching input feature supplies source values.
								ESRI.ArcGIS.Geodatabase.IFeatureCursor pMixedUseCursor = analysisEnv.InputLayer.FeatureLayer.Search(pQF, false);
								try
								{
									pFeatureForMixedUse = pMixedUseCursor.NextFeature();
								}
								finally
								{
									Marshal.ReleaseComObject(pMixedUseCursor);
								}
						
								//This landuse rule is a copy of the original rule that should have it's values overwritten.
								aClonedLUParam = (LandUseParameter)aLUParam.Clone();
								// Source values are loaded into a clone so that one study area's
								// values never overwrite the shared rule used by the next.
								aClonedLUParam.LoadSourceValues(analysisEnv.ValueSources, pFeatureForMixedUse, analysisEnv.InputLayer);

							}
							else
							{
								// With no values taken from the land use layer, the shared rule is
								// used directly.
								aClonedLUParam = aLUParam;
							}
							
							// get a copy of the geometry
							IGeometry geomStudyArea = pFeature.ShapeCopy;
							IArea geomSAArea = geomStudyArea as IArea;
						
							// get the spatial buildings that currently exist in the study area
							colExistingBuildings = NumericBuildOutModel.ExistingBuildings(geomStudyArea.Envelope, analysisEnv.ExistingBuildingLayers);

							// get how many square footage we need to place in this polygon
							dblAreaInNumeric = pBuildableAreaBuffer.NumericFloorArea;
							// A negative planned floor area is treated as zero.
							if (dblAreaInNumeric < 0)
								dblAreaInNumeric = 0;
				
							// create new buildings container to hold building model enabled buildings
							colNewBuildings = NumericBuildOutModel.Buildings(dblAreaInNumeric, analysisEnv.OutputFloorAreaUnits, 
								aClonedLUParam.BuildingFootprintArea, aClonedLUParam.BuildingFootprintUnits, aClonedLUParam.FloorsPerBuilding);

							// mixed-use counts if applicable
							if (aClonedLUParam.MixedUseBuildings)
							{
								// create buildings according to mixed uses 
								colNewBuildings.CreateDwellingUnits(aClonedLUParam.MixedUses, out dblFloorAreaResUnitsInMixedUse, out dblResUnitsInMixedUse);
								// Dwelling units already carried by mixed-use buildings are
								// rounded to whole units. They are subtracted from the unit target
								// below so they are not placed twice.
								intMixedUnitsInNumeric = Convert.ToInt32(Math.Round(colNewBuildings.TotalDwellingUnits));

								// Guards the division. When the mixed uses yield no residential
								// units the ratio is 0, so the mixed-use residential floor area
								// recorded below is 0.
								if (dblResUnitsInMixedUse > 0)
									dblResFloorAreaRatio = dblFloorAreaResUnitsInMixedUse / dblResUnitsInMixedUse;
								else
									dblResFloorAreaRatio = 0;
							}
							else
							{
								// no mixed use
								dblFloorAreaResUnitsInMixedUse =0.0;
								// These are reset so values from the previous study area do not
								// carry into one without mixed use.
								intMixedUnitsInNumeric = 0;
								dblResFloorAreaRatio = 0;
							}

							// get how many units we need to place in this polygon
							intUnitsInNumeric = pBuildableAreaBuffer.NumericDwellingUnits;
							// A negative planned unit count is treated as zero.
							if (intUnitsInNumeric < 0)
								intUnitsInNumeric = 0;

							// bring in the extra dwelling units from mix-use
							colMixedUseNewBuildings = NumericBuildOutModel.Buildings(intUnitsInNumeric - intMixedUnitsInNumeric, 
								aClonedLUParam.DwellingUnitsPerBuilding);

							// create buildable area buffer from the new study area shape
							geomSpatialConstrained = (IGeometry)((IClone)geomStudyArea).Clone();

							// update the buildable area to remove any density constraint areas
							colConstraints = NumericBuildOutModel.ConstructConstraintArea(ref geomSpatialConstrained, 
								analysisEnv.ConstraintLayers, ecv_ConstraintDensityTransfer.DensityTransfersOnly);
							// Constraint errors are recorded, but the study area is still
							// processed with whatever geometry remains.
							if (colConstraints != null && colConstraints.Count > 0)
							{
								foreach (Exception ex in colConstraints)
									retStats.Errors.Add(new CalculationFailure(pFeature.OID, ex));
							}

							// no buildings are placed if there is no buildable area left
							if (geomSpatialConstrained.IsEmpty)
							{
								// An empty collection makes the statistics below record zero
								// placed, so each difference equals the full planned value.
								colBuildingsToPlace = new BuildingsCollection();
							}
							else
							{
								colBuildingsToPlace = new BuildingsCollection();
								colBuildingsToPlace.AddRange(colNewBuildings);
								colBuildingsToPlace.AddRange(colMixedUseNewBuildings);
								
								// set all their parent properties
								colBuildingsToPlace.SetAllParentIds(sParentObjectID);

								// place all the buildings in the collection
								colBuildingsToPlace = PlaceBuildings(geomSpatialConstrained, analysisEnv.InputLayer.Units, 
									aClonedLUParam, colExistingBuildings, colBuildingsToPlace, analysisEnv);
					

								// write out the buildings of this study area or record in study area
								if (aClonedLUParam.SpatialBuildingType == ecv_BuildOutSpatialBuildingType.POINTS)
								{
									// Statistics go to the original rule, not the clone, so totals
									// stay per use code across study areas.
									LandUseStatistics aLUStats = aLUParam.Statistics;
									LoadBuildingPoints(_fclsBldgs, colBuildingsToPlace, aClonedLUParam, ref aLUStats, bExecuteVisual);
								}
								else
								{
									LoadBuildingFootprints(_fclsFoots, colBuildingsToPlace, aClonedLUParam, aLUParam.Statistics, bExecuteVisual);
								}
							}

							// store statistics for the study area feature
							pBuildableAreaBuffer.SpatialBuildings = colBuildingsToPlace.Count;
							pBuildableAreaBuffer.SpatialDwellingUnits = colBuildingsToPlace.TotalDwellingUnits;
							pBuildableAreaBuffer.SpatialFloorArea = colBuildingsToPlace.GetTotalFloorArea(analysisEnv.OutputFloorAreaUnits);
							// Differences are planned minus placed, read from the stored numeric
							// fields rather than the clamped locals. For example, 40 planned and
							// 35 placed buildings give 5.
							pBuildableAreaBuffer.BuildingsDifference = pBuildableAreaBuffer.NumericBuildings - pBuildableAreaBuffer.SpatialBuildings;
							pBuildableAreaBuffer.DwellingUnitsDifference = pBuildableAreaBuffer.NumericDwellingUnits - pBuildableAreaBuffer.SpatialDwellingUnits;
							pBuildableAreaBuffer.FloorAreaDifference = pBuildableAreaBuffer.NumericFloorArea - pBuildableAreaBuffer.SpatialFloorArea;
							// For example, a ratio of 0.25 and 8000 placed floor area give 2000.
							pBuildableAreaBuffer.MixedUseSpatialResFloorArea = dblResFloorAreaRatio * pBuildableAreaBuffer.SpatialFloorArea;
						
							// update the feature
							pNoRecycleFeatureCursor.UpdateFeature(pFeature);
						}
						catch (Exception inner) 
						{
							// individual study area or record fail condition
							retStats.Errors.Add(new CalculationFailure(pFeature.OID, inner));
						}
					}
					// increment cursor
					pFeature = pNoRecycleFeatureCursor.NextFeature();
					// Progress advances for skipped and failed features too. On cancel the loop
					// stops, and rows already updated stay written.
					_progressMonitorForm.StepValue = _progressMonitorForm.StepValue + 1;
					if(_progressMonitorForm.Cancelled) break;
				}
			} 
			catch (Exception outer)
			{
				throw new BuildoutException("error executing spatial build-out model", outer, ecv_ErrorLevel.Fatal);
			}
			finally
			{
				retStats.StopTimer();
				// A failure while releasing the cursor is swallowed so it cannot hide an exception
				// already being thrown.
				try
				{
					//close the cursor
					if (pNoRecycleFeatureCursor != null)
						Marshal.ReleaseComObject(pNoRecycleFeatureCursor);
				}
				catch (Exception ){}
				finally
				{
					pNoRecycleFeatureCursor = null;
				}
			}

			// clear out the NumericBuildOutModel's spatial index queries
			NumericBuildOutModel.ClearIndexQueries(analysisEnv.ExistingBuildingLayers);

			return retStats;
		}
		#endregion

		/// <summary>
		/// Places buildings inside a specified geometry in order to match a target quantity usually found in a land use rule paramter.
		/// </summary>
		/// <param name="geomSpatialConstrainted">The constrained buildable area.</param>
		/// <param name="geomUnits">The geometry's units.</param>
		/// <param name="aLUParam">The land use rule parameter with which to place buildings in the geometry.</param>
		/// <param name="colExBldgs">A building collection of buildings already existing in the geometry.</param>
		/// <param name="colBldgsToPlace">The building quantities that need to be placed within this geometry.</param>
		/// <param name="BOAEnv">Environment built for this build-out analysis, containing values set by the user.</param>
		public BuildingsCollection PlaceBuildings(IGeometry geomSpatialConstrainted, ICVUnit geomUnits, LandUseParameter aLUParam, 
			BuildingsCollection colExBldgs, BuildingsCollection colBldgsToPlace, IBuildOutAnalysisEnvironment BOAEnv)
		{
			try
			{
				// setup BuildingPlacer
				_bldgPlacer.RandomTries = BOAEnv.BuildingPlacerRandomTries;
				_bldgPlacer.LandUseUnit = geomUnits;
				return _bldgPlacer.PlaceBuildings(geomSpatialConstrainted as IPolygon, aLUParam, colExBldgs, colBldgsToPlace);

			} 
			catch (Exception e) 
			{
				throw new BuildoutException("Spatial Build-Out : Place Buildings Error", e, ecv_ErrorLevel.Fatal);
			} 
		}
		
		/// <summary>
		/// Writes buildings from a studyarea/record/use rule combination to the build-out points staging feature class.
		/// </summary>
		/// <param name="fclsBldgs">The staging feature class</param>
		/// <param name="colNewBldgs">The collection of buildings to be written out</param>
		/// <param name="aLUParam">The build-out analysis parameter for this land use (may be a clone containing values loaded from source)</param>
		/// <param name="aLUStats">The land use's spatial build-out statistics</param>
		/// <param name="bExecuteVisual">Whether to use the visualisation files to place a 3D building model</param>
		public void LoadBuildingPoints(IFeatureClass fclsBldgs, BuildingsCollection colNewBldgs, LandUseParameter aLUParam, ref LandUseStatistics aLUStats, 
			bool bExecuteVisual)
		{
			// load a the geometry and attributes of building into the input feature class
			ESRI.ArcGIS.Geodatabase.IFeatureCursor pFC = null;

			try 
			{	
				// One buffered insert cursor per call, released in the finally block.
				pFC = fclsBldgs.Insert(true);
				IFeatureBuffer pFB =  fclsBldgs.CreateFeatureBuffer();
				// A single feature buffer is reused for every building, so each attribute is set
				// again before each insert.
				BuildingBuffer bldg = new BuildingBuffer(pFB);
                DDDModelParameter ddd = null;
				ISpatialReference pSRef = null;

				// get spatial reference for this feature class
                pSRef = ((IGeoDataset)fclsBldgs).SpatialReference;
				// The spatial reference is set once, because the same buffer is reused.
				bldg.SpatialReference = pSRef;

				// INSERT THE ROWS INTO THE BUILDING FEATURE CLASS
				foreach(Building aBldg in colNewBldgs)
				{
					// set the location of the feature with the geometry
					bldg.Shape = aBldg.IPoint;
				
					// set the values of the building attributes
					bldg.ParentObjectId = aBldg.ParentObjectID; 
					bldg.LandUseCode = aLUParam.UseCode;
					bldg.BuildingUseCode = (int)aBldg.Type;
					bldg.DwellingUnits = aBldg.DwellingUnits;
					bldg.FloorArea = aBldg.FloorArea;
					// Floors and footprint area come from the rule and are the same for every
					// building of this call.
					bldg.Floors = aLUParam.FloorsPerBuilding;
					bldg.FootprintArea = aLUParam.BuildingFootprintArea;

					if (bExecuteVisual)
                    {
						// A new random pick is made for each building. The result is null when the
						// rule has no models.
						ddd = _VisualModel.Random3DModel(aLUParam.DDDModels);
						if (ddd != null)
						{
							bldg.DDDModel = ddd.ModelPath;
						}
					}

					// insert the feature
					pFC.InsertFeature(bldg);

					// Totals add onto whatever earlier study areas with this use code recorded.
					aLUStats.SpatialBuildings++;
					aLUStats.SpatialDwellingUnits += aBldg.DwellingUnits;
					aLUStats.SpatialFloorArea = aLUStats.SpatialFloorArea + aBldg.FloorArea;
				}
				return;
			} 
			catch (Exception e) 
			{
				throw new BuildoutException("Spatial Build-Out : Place Buildings Error", e, ecv_ErrorLevel.Fatal);
			} 
			finally 
			{
				//flush the cursor buffer
                if (pFC != null)
                {
                    try
                    {
                        Marshal.ReleaseComObject(pFC);
                    }
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        pFC = null;
                    }
                }				
			}
		}

		/// <summary>
		/// Writes buildable from a studyarea/record/use rule combination to the staging feature class.
		/// </summary>
		/// <param name="fclsFoots">The staging feature class</param>
		/// <param name="colNewBldgs">The collection of buildings to be written out</param>
		/// <param name="aLUParam">The build-out analysis parameter for this land use (may contain a clone- whose property values may have been loaded from source feature)</param>
		/// <param name="aLUStats">The land use's spatial build-out statistics</param>
		/// <param name="bExecuteVisual">Whether to use the visualisation files to place a 3D building model</param>
        public void LoadBuildingFootprints(ESRI.ArcGIS.Geodatabase.IFeatureClass fclsFoots, BuildingsCollection colNewBldgs, LandUseParameter aLUParam, LandUseStatistics aLUStats, 
			bool bExecuteVisual)
		{
			// load a the geometry and attributes of building into the input feature class
			IFeatureCursor pFC = null;

			try 
			{
                pFC = fclsFoots.Insert(true);
                IFeatureBuffer pFB = fclsFoots.CreateFeatureBuffer();
				BuildingBuffer bldg = new BuildingBuffer(pFB);
                DDDModelParameter ddd = null;
				ICVUnit fclsUnits = null;
				ICVUnit luUnits = null;

				ISpatialReference pSRef = null;
				// this approach now more consistent with the BuildingPointsLayer 
			    // get spatial reference for this feature class
                pSRef = ((IGeoDataset)fclsFoots).SpatialReference;
                // The footprint area is converted from the rule's unit to the area unit of this
                // class's spatial reference, so the square is sized in map units.
                fclsUnits = CVUnits.Instance.GetAreaUnit(pSRef);
				luUnits = aLUParam.BuildingFootprintUnits;

				bldg.SpatialReference = pSRef;

				// INSERT THE ROWS INTO THE BUILDING FEATURE CLASS
				foreach(Building aBldg in colNewBldgs) 
				{
					// set the location of the feature with the geometry
					bldg.Shape = MakeFootprint(aBldg.Location.X, aBldg.Location.Y, luUnits.ConvertTo(aLUParam.BuildingFootprintArea, fclsUnits));
				
					// set the values of the building attributes
					bldg.ParentObjectId = aBldg.ParentObjectID; 
					bldg.LandUseCode = aLUParam.UseCode;
					bldg.BuildingUseCode = (int)aBldg.Type;
					bldg.DwellingUnits = aBldg.DwellingUnits;
					bldg.FloorArea = aBldg.FloorArea;
					bldg.Floors = aLUParam.FloorsPerBuilding;
					bldg.FootprintArea = aLUParam.BuildingFootprintArea;

					if (bExecuteVisual)
					{
						// Set on each building while 3D models are being assigned.
						_progressMonitorForm.Message = "Loading Visual Building Footprints";
						ddd = _VisualModel.Random3DModel(aLUParam.DDDModels);
						if (ddd != null)
                        {
							bldg.DDDModel = ddd.ModelPath;
						}
					}

					// insert the feature
					pFC.InsertFeature(bldg);

					aLUStats.SpatialBuildings++;
					aLUStats.SpatialDwellingUnits += aBldg.DwellingUnits;
					aLUStats.SpatialFloorArea = aLUStats.SpatialFloorArea + aBldg.FloorArea;
				}
				return;
			}
			catch (Exception e) 
			{
				throw new BuildoutException("Spatial Build-Out : Place Buildings Error", e, ecv_ErrorLevel.Fatal);
			} 
			finally 
			{
				//flush the feature cursor
                if (pFC != null)
                {
                    try
                    {
                        Marshal.ReleaseComObject(pFC);
                    }
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        pFC = null;
                    }
                }
			}
		}

		#endregion

		/// <summary>
		/// Builds an axis-aligned square centred on (cx, cy) whose area equals area. The offset is
		/// half the side: an area of 400 gives side 20, offset 10, and corners at cx±10, cy±10. A
		/// negative area gives NaN coordinates.
		/// </summary>
		private IPolygon MakeFootprint(double cx, double cy, double area)
		{
			double offset = 0;
			// Type.Missing fills the optional before/after arguments, so each point is appended at
			// the end. Corners run from upper-left clockwise, and Close joins the last corner to
			// the first.
			Object missing = System.Type.Missing; 
			PolygonClass pPoly = new PolygonClass();
			IPointCollection pColl = pPoly as IPointCollection;
			offset = System.Math.Sqrt(area)/2;
							
			pColl.AddPoint(MakePoint(cx - offset, cy + offset),ref missing, ref missing);
			pColl.AddPoint(MakePoint(cx + offset, cy + offset),ref missing, ref missing);
			pColl.AddPoint(MakePoint(cx + offset, cy - offset),ref missing, ref missing);
			pColl.AddPoint(MakePoint(cx - offset, cy - offset),ref missing, ref missing);
			pPoly.Close();

			return pPoly;
		}

		private IPoint MakePoint(double x, double y)
		{
			PointClass p = new PointClass();
			p.X = x;
			p.Y = y;
			return p as IPoint;
		}
	}
	#endregion
}
