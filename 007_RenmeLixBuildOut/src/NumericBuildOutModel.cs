/*
 * Runs a build-out estimate over every feature of an input land-use layer and writes one
 * buildable-area record per qualifying feature. For each feature, Execute looks up its land-use
 * rule and subtracts constraint layers. It counts existing buildings and derives net floor area
 * and dwelling units from the rule's densities. It then splits those totals into building lists.
 * When the spatial execution level is set, it hands the buildings to the shared
 * SpatialBuildOutModel for placement and compares the placed totals with the numeric ones. The
 * static helpers can be called on their own. InitializeExistingBuildingIndexQueries must run
 * before ExistingBuildings is used inside Execute, and ClearIndexQueries runs after the loop.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using RenmeLix.Utility;



namespace RenmeLix.BuildOut
{
	/// <summary>
	/// Summary description for NumericBuildOutModel.
	/// </summary>
	public class NumericBuildOutModel : IDisposable
	{
		#region fields
		/// <summary>
		/// Set once the first Dispose call has run, so repeated Dispose calls or a later finalizer
		/// run do nothing.
		/// </summary>
		private bool _bDisposed;
		/// <summary>
		/// Shared progress window instance; Execute advances its overall and step counters and
		/// reads its Cancelled flag after every input feature.
		/// </summary>
		private RenmeLix.ProgressMonitor.ProgressMonitorForm _progressMonitorForm = RenmeLix.ProgressMonitor.ProgressMonitorForm.Instance;
		/// <summary>
		/// Placement engine built over the same three feature classes; it is used only when the
		/// spatial execution level is set, and it is disposed with this model.
		/// </summary>
		private SpatialBuildOutModel _SpatialModel;

		/// <summary>
		/// Output class for buildable-area records. Its spatial reference must be a projected
		/// system, and every stored shape is projected into it.
		/// </summary>
		private ESRI.ArcGIS.Geodatabase.IFeatureClass _fclsBArea;
		/// <summary>
		/// Point output class that receives placed buildings when a rule's spatial building type is
		/// POINTS; it must also be in a projected system.
		/// </summary>
		private ESRI.ArcGIS.Geodatabase.IFeatureClass _fclsBldgs;
		/// <summary>
		/// Polygon output class that receives placed building footprints for every other spatial
		/// building type.
		/// </summary>
		private ESRI.ArcGIS.Geodatabase.IFeatureClass _fclsFoots;
		#endregion fields

		#region constructors
		/// <summary>
		/// Keeps the three output classes and builds the spatial placement model over them; no
		/// validation happens here, and the projection checks are done in Execute.
		/// </summary>
		public NumericBuildOutModel(ESRI.ArcGIS.Geodatabase.IFeatureClass buildableArea, ESRI.ArcGIS.Geodatabase.IFeatureClass buildings, ESRI.ArcGIS.Geodatabase.IFeatureClass footprints)
		{
			_bDisposed = false;
			_fclsBArea = buildableArea;
			_fclsBldgs = buildings;
			_fclsFoots = footprints;
			
			_SpatialModel = new SpatialBuildOutModel(buildableArea, buildings,footprints);
		}
		#endregion constructors

		#region dispose methods
		/// <summary>
		/// Disposes the spatial model and drops the feature class references, then suppresses the
		/// finalizer because the cleanup has already run.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			System.GC.SuppressFinalize(this);
		}

		/// <summary>
		/// The bDisposing flag is not read, so the same steps run whether cleanup comes from
		/// Dispose or from the finalizer.
		/// </summary>
		private void Dispose(bool bDisposing)
		{
			if (!_bDisposed)
			{
				if (_SpatialModel != null)
				{
					((IDisposable)_SpatialModel).Dispose();
					_SpatialModel = null;
				}

				_fclsBArea = null;
				_fclsBldgs = null;


				_bDisposed = true;

			}
		}

		/// <summary>
		/// Finalizer path used only when Dispose was never called.
		/// </summary>
		~NumericBuildOutModel()
		{
			Dispose(false);
		}
		#endregion dispose methods

		/// <summary>
		/// Returns timing and per-feature errors; per-land-use totals accumulate in each rule's
		/// Statistics object, which are reset at the start. Problems with a single feature are
		/// recorded as CalculationFailure entries and the loop goes on. Anything escaping the loop
		/// is rethrown as a Critical BuildoutException. featureCount only sets the progress bar
		/// maximum.
		/// </summary>
		public ModelStatistics Execute(IBuildOutAnalysisEnvironment analysisEnv, int featureCount)
		{
			double dMixedUseDURatio;
			double dSpatialResFloorArea;

			BuildableAreaBuffer buildableAreaBuf = null;
			ESRI.ArcGIS.Geodatabase.IFeatureCursor inputCursor = null;
			ESRI.ArcGIS.Geodatabase.IFeatureCursor insertCursor = null;
			ModelStatistics stats = new ModelStatistics();
			stats.StartTimer();
			insertCursor = null;
			inputCursor = null;

			// Populate the existing buildings
			RenmeLix.BuildOut.NumericBuildOutModel.InitializeExistingBuildingIndexQueries(analysisEnv.InputLayer.FeatureLayer.FeatureClass, analysisEnv.ExistingBuildingLayers, analysisEnv);
			double dResFloorAreaRatio;


			// determine which execution level we are at
			bool bSpatial = ((analysisEnv.ExecutionLevel & ecv_BuildOutExecution.Spatial) == ecv_BuildOutExecution.Spatial);
			bool bVisual = ((analysisEnv.ExecutionLevel & ecv_BuildOutExecution.Visual) == ecv_BuildOutExecution.Visual);

			// validate the spatial reference of the projections of all the feature classes
			ESRI.ArcGIS.Geodatabase.IGeoDataset geoDS = (ESRI.ArcGIS.Geodatabase.IGeoDataset)_fclsBArea;
			// Area and density conversions below depend on the projected coordinate unit, so an
			// unprojected or missing reference stops the run before any cursor is opened.
			if( (geoDS.SpatialReference == null) || !(geoDS.SpatialReference is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem) )
			{
				throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
			}

			ESRI.ArcGIS.Geodatabase.IGeoDataset bldgGeo = (ESRI.ArcGIS.Geodatabase.IGeoDataset)_fclsBldgs;
			if( (bldgGeo.SpatialReference == null) || !(bldgGeo.SpatialReference is ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem) )
			{
				throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
			}

			// The buildable-area class's reference and linear unit become the analysis units for
			// all area maths and for projecting output shapes.
			ESRI.ArcGIS.Geometry.ISpatialReference analysisSR = geoDS.SpatialReference;
			ESRI.ArcGIS.Geometry.ILinearUnit aAnalysisUnits = ((ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem)geoDS.SpatialReference).CoordinateUnit;

			try
			{
				// We have to resolve the inputs before we start the project
				ESRI.ArcGIS.Geodatabase.IFeature aLUFeat = null;
				ESRI.ArcGIS.Geometry.IGeometry aLUFeatGeom = null;
				ESRI.ArcGIS.Geometry.IGeometry aBuildableArea = null;
				ESRI.ArcGIS.Geometry.IArea aBuildableAreaPolygon = null;
				string sLandUseCode;
				string sParentOID;
				LandUseParameter aLUEnv = null;

				double dFloorAreaTotal = 0;
				// This is the floor area, after the existing building have been accounted for
				double dNetFloorArea;
				double dExistingFloorAreaTotal;

				LandUseParameter aModifiedLUEnv = null;

				int iDUUnitsExp = 0;
				int iDUNet = 0;
				int iRemovedBldgs=0;
				int iDUEx = 0;
				int iBldgsAdded = 0;

				BuildingsCollection exFloorBldgs = null;
				BuildingsCollection exDUnitBldgs = null;
				BuildingsCollection floorBldgs = null;
				BuildingsCollection dUnitBldgs = null;
				BuildingsCollection totBldgs = null;

				ArrayList errs = null;

				RenmeLix.Analysis.ICVUnit inputAreaUnit = null;
				RenmeLix.Analysis.ICVUnit minAreaUnit = null;
				double minLotSize = 0;
				bool useMinLotSize = false;

				// Clears the running totals on every land-use rule so a second Execute call does
				// not add to the first run's figures.
				analysisEnv.LandUseRules.ResetStatistics();
				inputAreaUnit = analysisEnv.InputLayer.AreaUnits;
				minAreaUnit = analysisEnv.MinLotSizeUnit;
				minLotSize = analysisEnv.MinLotSize;
				useMinLotSize = analysisEnv.UseMinLotSize;

				// Recycling cursor: the feature object is reused on each NextFeature, which is why
				// the loop takes ShapeCopy rather than keeping Shape.
				inputCursor = analysisEnv.InputLayer.FeatureLayer.Search(null, true);
				insertCursor = _fclsBArea.Insert(true);
				// One feature buffer is reused for every inserted record; each field is reassigned
				// per feature before InsertFeature.
				buildableAreaBuf = new BuildableAreaBuffer(_fclsBArea.CreateFeatureBuffer());

				_progressMonitorForm.Message = "Executing Build-Out";
				_progressMonitorForm.OverallValue = _progressMonitorForm.OverallValue + 1;
				_progressMonitorForm.StepValue = 0;
				_progressMonitorForm.MaxStepValue = featureCount;

				aLUFeat = inputCursor.NextFeature();

				while( aLUFeat != null )
				{
					object land_use_object;

					land_use_object = aLUFeat.get_Value(analysisEnv.InputLayer.DesignationAttributeIndex);

					// A null designation is recorded as a warning and leaves aLUEnv null. The
					// feature is then skipped without a second error, because sLandUseCode is also
					// null.
					if (land_use_object.GetType().Equals(System.DBNull.Value.GetType()))
					{
						stats.Errors.Add(new CalculationFailure(aLUFeat.OID, new BuildoutException("Use code is DBNull", ecv_ErrorLevel.Warning)));
						sLandUseCode = null;
						aLUEnv = null;
					}
					else
					{
						sLandUseCode = System.Convert.ToString(land_use_object);
						aLUEnv = analysisEnv.LandUseRules[sLandUseCode];
					}
					// Record an error, if we don't have an environment for this land use code
					if (aLUEnv == null)
					{
						if (sLandUseCode != null)
						{
							stats.Errors.Add(new CalculationFailure(aLUFeat.OID, new BuildoutException("No land use rule parameter found for use code: " + sLandUseCode, ecv_ErrorLevel.Warning)));
						}

					}
						// Otherwise, buffer the feature
					else
					{
						try
						{
							aLUFeatGeom = aLUFeat.ShapeCopy;

							double dLUEnvW = aLUFeatGeom.Envelope.Height;
							double dLUEnvH = aLUFeatGeom.Envelope.Width;
							double dLUE_LL = aLUFeatGeom.Envelope.LowerLeft.X;
							double dLUE_LR = aLUFeatGeom.Envelope.LowerRight.X;
							double dLUE_UL = aLUFeatGeom.Envelope.UpperLeft.X;
							double dLUE_UR = aLUFeatGeom.Envelope.UpperRight.X;

							ESRI.ArcGIS.Geometry.IArea aPolyArea = (ESRI.ArcGIS.Geometry.IArea)aLUFeatGeom;

							// Total area is added for every feature that has a rule, even if
							// constraints later leave it empty or it fails the minimum lot size,
							// so TotalArea can exceed BuildableArea.
							aLUEnv.Statistics.TotalArea = aLUEnv.Statistics.TotalArea + aPolyArea.Area;

							aBuildableArea = aLUFeat.ShapeCopy;
							// First pass: only constraint layers that do not allow density
							// transfer are subtracted. The area of density-transfer constraints
							// still counts toward numeric floor area and dwelling units.
							errs = RenmeLix.BuildOut.NumericBuildOutModel.ConstructConstraintArea(ref aBuildableArea, analysisEnv.ConstraintLayers, ecv_ConstraintDensityTransfer.NonDensityTransfersOnly);
							if (errs != null && errs.Count > 0)
							{
								foreach (Exception e in errs)
								{
									stats.Errors.Add(new CalculationFailure(aLUFeat.OID, e));
								}
							}

							if (!aBuildableArea.IsEmpty)
							{
								aBuildableAreaPolygon = (ESRI.ArcGIS.Geometry.IArea)aBuildableArea;

								// Features whose buildable area is below the minimum lot size are
								// skipped silently. For example, 0.4 converted units against a
								// minimum of 0.5 writes no record and adds no statistics.
								if (!useMinLotSize || inputAreaUnit.ConvertTo(aBuildableAreaPolygon.Area, minAreaUnit) >= minLotSize)
								{
									try
									{
										sParentOID = System.Convert.ToString(aLUFeat.get_Value(analysisEnv.InputLayer.IDAttributeIndex));
									}
									catch (Exception)
									{
										// A missing or unreadable ID attribute falls back to the
										// text "-1" as the parent identifier.
										sParentOID = "-1";
									}

									// construct a modified (sampled) land use env if we need to
									if (analysisEnv.ValueSources.FromLULayerCount() > 0)
									{
										aModifiedLUEnv = (LandUseParameter)aLUEnv.Clone();
										aModifiedLUEnv.LoadSourceValues(analysisEnv.ValueSources, aLUFeat, analysisEnv.InputLayer);
									}
									else
									{
										aModifiedLUEnv = aLUEnv;
									}


									// COMPUTE floor areas and buildings:

									// Dont pass in the aBuildable, because the constraint area
									// may contain density-transfer polygons and we calc the ex
									// floorarea first and subtract from total FA
									exFloorBldgs = RenmeLix.BuildOut.NumericBuildOutModel.ExistingBuildings(aLUFeatGeom, analysisEnv.ExistingBuildingLayers);
									// Existing buildings are found against the whole land-use
									// polygon, not the constrained area. Their floor area is
									// expressed in the output floor-area units so it can be
									// subtracted directly.
									dExistingFloorAreaTotal = exFloorBldgs.GetTotalFloorArea(analysisEnv.OutputFloorAreaUnits);

									
									// CALCULATE change in total floor area:
									if (aModifiedLUEnv.MixedUseZoning == true)
									{
										 dFloorAreaTotal = RenmeLix.BuildOut.NumericBuildOutModel.FloorArea(aBuildableAreaPolygon, 
											aModifiedLUEnv.NonResidentialUseFraction, aAnalysisUnits,
											aModifiedLUEnv.NonResidentialDensityValue, aModifiedLUEnv.NonResidentialDensityType, 
											aModifiedLUEnv.NonResidentialDensityUnits, 
											aModifiedLUEnv.CompositeBuildoutEfficiencyFraction,
											analysisEnv.OutputFloorAreaUnits);
									}
									else
									{
										dFloorAreaTotal = RenmeLix.BuildOut.NumericBuildOutModel.FloorArea(aBuildableAreaPolygon, 
											1,aAnalysisUnits,
											aModifiedLUEnv.NonResidentialDensityValue, aModifiedLUEnv.NonResidentialDensityType, 
											aModifiedLUEnv.NonResidentialDensityUnits, 
											aModifiedLUEnv.CompositeBuildoutEfficiencyFraction,
											analysisEnv.OutputFloorAreaUnits);								
									}
									// Net floor area never goes below zero. For example, a
									// potential of 5000 with 6200 already built gives 0, not
									// -1200.
									dNetFloorArea = dFloorAreaTotal - dExistingFloorAreaTotal;
									if (dNetFloorArea < 0) dNetFloorArea = 0;

									floorBldgs = RenmeLix.BuildOut.NumericBuildOutModel.Buildings(dNetFloorArea, 
										analysisEnv.OutputFloorAreaUnits, 
										aModifiedLUEnv.BuildingFootprintArea,
										aModifiedLUEnv.BuildingFootprintUnits, 
										aModifiedLUEnv.FloorsPerBuilding);
									// The floor-area buildings are the list that may receive
									// dwelling units when the rule uses mixed-use buildings.
									totBldgs = floorBldgs;

									// COMPUTE DUnits and Buildings
									iBldgsAdded = totBldgs.Count;
									if (aModifiedLUEnv.MixedUseBuildings)
									{
										// Puts dwelling units into the floor-area buildings and
										// returns a ratio and a spatial residential floor area.
										// Their quotient is kept so the spatial result can later
										// be scaled by placed floor area.
										totBldgs.CreateDwellingUnits(aModifiedLUEnv.MixedUses, out dMixedUseDURatio, out dSpatialResFloorArea);
										iDUEx = System.Convert.ToInt32(System.Math.Round(totBldgs.TotalDwellingUnits, 0));

										if (dSpatialResFloorArea > 0)
											dResFloorAreaRatio = dMixedUseDURatio / dSpatialResFloorArea;
										else
											dResFloorAreaRatio = 0;
									}
									else
									{
										dMixedUseDURatio = 0;
										iDUEx = 0;
										dResFloorAreaRatio = 0;
									}

									// Existing dwelling units to be replaced: when the rule has
									// mixed uses, only units in single-use existing buildings
									// count.
									if (aLUEnv.MixedUses.Count > 0)
										iRemovedBldgs = System.Convert.ToInt32(System.Math.Round(exFloorBldgs.TotalSingleUseDwellingUnits,0));
									else
										iRemovedBldgs = System.Convert.ToInt32(System.Math.Round(exFloorBldgs.TotalDwellingUnits, 0));


									// Compute change in DUs
									if (aModifiedLUEnv.MixedUseZoning)
									{
										// Under mixed-use zoning the residential fraction of the
										// area sets the dwelling-unit potential; otherwise the
										// full area is used.
										iDUUnitsExp = NumericBuildOutModel.DwellingUnits(aBuildableAreaPolygon, aModifiedLUEnv.ResidentialUseFraction, aAnalysisUnits,
											aModifiedLUEnv.ResidentialDensityValue, aModifiedLUEnv.ResidentialDensityType, aModifiedLUEnv.ResidentialDensityUnits, 
											aModifiedLUEnv.CompositeBuildoutEfficiencyFraction);
									}
									else
									{
										iDUUnitsExp = NumericBuildOutModel.DwellingUnits(aBuildableAreaPolygon, 1,
											aAnalysisUnits,
											aModifiedLUEnv.ResidentialDensityValue, aModifiedLUEnv.ResidentialDensityType, aModifiedLUEnv.ResidentialDensityUnits, 
											aModifiedLUEnv.CompositeBuildoutEfficiencyFraction);
									}
									
									
									// Don't remove more DUs than the potential...
									iDUNet = iDUUnitsExp + iDUEx - iRemovedBldgs;
									if (iDUNet < 0) iDUNet = 0;

									// Only units not already held by mixed-use buildings get
									// residential buildings. Continuing the example, 18 - 3 = 15
									// units are split into buildings. If the net was clamped to 0
									// the difference is negative, and Buildings returns an empty
									// list.
									dUnitBldgs = RenmeLix.BuildOut.NumericBuildOutModel.Buildings(iDUNet - iDUEx, aModifiedLUEnv.DwellingUnitsPerBuilding);
									totBldgs = dUnitBldgs;
									// The buildings count covers both the floor-area buildings and
									// the dwelling-unit buildings.
									iBldgsAdded = iBldgsAdded + totBldgs.Count;


									ESRI.ArcGIS.esriSystem.IObjectCopy oc;
									oc = new ESRI.ArcGIS.esriSystem.ObjectCopyClass();

									object oGeom;
									// The stored shape is a copy so that projecting it does not
									// alter aBuildableArea, which the spatial pass below still
									// uses.
									oGeom = oc.Copy(aBuildableArea);
									ESRI.ArcGIS.Geometry.IGeometry geom;
									geom = (ESRI.ArcGIS.Geometry.IGeometry)oGeom;

									// Projects the copy into the buildable-area class's own
									// reference before it is assigned to the buffer.
									geom.Project(analysisSR);

									buildableAreaBuf.Shape = geom;
									buildableAreaBuf.LandUseCode = sLandUseCode;
									buildableAreaBuf.ParentObjectId = sParentOID;
									buildableAreaBuf.NumericDwellingUnits = iDUNet;
									buildableAreaBuf.NumericFloorArea = dNetFloorArea;
									buildableAreaBuf.NumericBuildings = iBldgsAdded;
									
									buildableAreaBuf.ExistingDwellingUnits = System.Convert.ToInt32(System.Math.Round(exFloorBldgs.TotalDwellingUnits, 0));
									buildableAreaBuf.ExistingFloorArea = dExistingFloorAreaTotal;
									buildableAreaBuf.ExistingBuildings = exFloorBldgs.Count;

									buildableAreaBuf.MixedUseNumericResFloorArea = dMixedUseDURatio;

									// Spatial fields default to zero, so a non-spatial run writes
									// difference fields equal to the numeric values.
									buildableAreaBuf.SpatialBuildings = 0;
									buildableAreaBuf.SpatialDwellingUnits = 0;
									buildableAreaBuf.SpatialFloorArea = 0;

									buildableAreaBuf.MixedUseSpatialResFloorArea = 0;

									if(bSpatial)
									{
										try
										{
											// Second pass on a clone: density-transfer constraints
											// are now removed too, so buildings are not placed on
											// them. aBuildableAreaPolygon still refers to the
											// first-pass geometry, and that is the area later
											// added to BuildableArea.
											aBuildableArea = (ESRI.ArcGIS.Geometry.IGeometry) ((ESRI.ArcGIS.esriSystem.IClone)aBuildableArea).Clone();
											errs = RenmeLix.BuildOut.NumericBuildOutModel.ConstructConstraintArea(ref aBuildableArea, analysisEnv.ConstraintLayers, ecv_ConstraintDensityTransfer.DensityTransfersOnly);
											if (errs != null && errs.Count > 0)
											{
												foreach (Exception e in errs)
												{
													stats.Errors.Add(new CalculationFailure(aLUFeat.OID, e));
												}
											}
											if (aBuildableArea.IsEmpty)
											{
												// If nothing is left after density-transfer
												// constraints, no buildings are placed and the
												// spatial fields are set to zero from the empty
												// list.
												totBldgs = new BuildingsCollection();
											}
											else
											{
												// combine the new dwelling unit and floor area buildings:
												exDUnitBldgs = new BuildingsCollection();
												// The placement input holds both the dwelling-unit
												// and floor-area buildings, each tagged with the
												// parent identifier of the land-use feature.
												exDUnitBldgs.AddRange( dUnitBldgs );
												exDUnitBldgs.AddRange( floorBldgs );
												
												exDUnitBldgs.SetAllParentIds(sParentOID);

												totBldgs = _SpatialModel.PlaceBuildings(aBuildableArea, 
													analysisEnv.InputLayer.Units,
													aModifiedLUEnv,
													exFloorBldgs,
													exDUnitBldgs,
													analysisEnv);

												if (aModifiedLUEnv.SpatialBuildingType == ecv_BuildOutSpatialBuildingType.POINTS)
												{
													LandUseStatistics stats1 = aLUEnv.Statistics;
													// Point output takes the statistics by ref through a
													// local copy of the reference; footprint output
													// receives the statistics object directly.
													_SpatialModel.LoadBuildingPoints(_fclsBldgs, totBldgs, aModifiedLUEnv, ref stats1, bVisual);
												}
												else
												{
													_SpatialModel.LoadBuildingFootprints(_fclsFoots, totBldgs, aModifiedLUEnv, aLUEnv.Statistics, bVisual);
												}
	
												buildableAreaBuf.SpatialBuildings = totBldgs.Count;
												buildableAreaBuf.SpatialDwellingUnits = totBldgs.TotalDwellingUnits;
												buildableAreaBuf.SpatialFloorArea = totBldgs.GetTotalFloorArea(analysisEnv.OutputFloorAreaUnits);

												// Residential floor area of the placed buildings is
												// estimated by applying the numeric ratio to the
												// placed total floor area.
												buildableAreaBuf.MixedUseSpatialResFloorArea = dResFloorAreaRatio * buildableAreaBuf.SpatialFloorArea;
											}
										}
										catch (Exception se)
										{
											// A placement failure is recorded for this feature,
											// but its record is still inserted below with whatever
											// spatial values were set.
											stats.Errors.Add(new CalculationFailure(aLUFeat.OID, se));
										}

									}

									// Differences are numeric minus spatial, so a positive value
									// means fewer buildings, units or floor area were placed than
									// estimated.
									buildableAreaBuf.BuildingsDifference = buildableAreaBuf.NumericBuildings - buildableAreaBuf.SpatialBuildings;
									buildableAreaBuf.DwellingUnitsDifference = buildableAreaBuf.NumericDwellingUnits - buildableAreaBuf.SpatialDwellingUnits;
									buildableAreaBuf.FloorAreaDifference = buildableAreaBuf.NumericFloorArea - buildableAreaBuf.SpatialFloorArea;

									insertCursor.InsertFeature((ESRI.ArcGIS.Geodatabase.IFeatureBuffer)buildableAreaBuf);

									// Statistics are updated only after a successful insert, so a
									// feature that failed earlier in this block adds nothing
									// beyond TotalArea.
									aLUEnv.Statistics.BuildableArea = aLUEnv.Statistics.BuildableArea + aBuildableAreaPolygon.Area;
									aLUEnv.Statistics.NumericBuildings = aLUEnv.Statistics.NumericBuildings + iBldgsAdded;
									aLUEnv.Statistics.NumericDwellingUnits = aLUEnv.Statistics.NumericDwellingUnits + iDUNet;
									aLUEnv.Statistics.NumericFloorArea = aLUEnv.Statistics.NumericFloorArea + dNetFloorArea;
									aLUEnv.Statistics.ExistingBuildings = aLUEnv.Statistics.ExistingBuildings + exFloorBldgs.Count;
									aLUEnv.Statistics.ExistingDwellingUnits = aLUEnv.Statistics.ExistingDwellingUnits + System.Convert.ToInt32(System.Math.Round(exFloorBldgs.TotalDwellingUnits, 0));
									aLUEnv.Statistics.ExistingFloorArea = aLUEnv.Statistics.ExistingFloorArea + dExistingFloorAreaTotal;
								}
							}
						}
						catch (System.Exception e)
						{
							stats.Errors.Add(new CalculationFailure(aLUFeat.OID, e));
						}
					}

					// The cursor advances before the cancel check, so cancelling leaves statistics
					// for all features handled so far.
					aLUFeat = inputCursor.NextFeature();
					_progressMonitorForm.StepValue = _progressMonitorForm.StepValue + 1;
					if (_progressMonitorForm.Cancelled == true)
					{
						break;
					}
				}

			}
			catch (Exception e)
			{
				throw new BuildoutException("error executing numeric build-out model", e, RenmeLix.Utility.ecv_ErrorLevel.Critical);
			}
			
			finally
			{
				// Runs on success, on the critical rethrow and after cancellation, so timing
				// always stops and both cursors are released.
				stats.StopTimer();
				
				try
				{
					if (insertCursor != null)
					{
						System.Runtime.InteropServices.Marshal.ReleaseComObject(insertCursor);
					}
				}
				catch (Exception)
				{
				}
				finally
				{
					insertCursor = null;
				}
				
				try
				{
					if (inputCursor != null)
					{
						System.Runtime.InteropServices.Marshal.ReleaseComObject(inputCursor);
					}
				}
				catch (Exception)
				{
				}
				finally
				{
					inputCursor = null;
				}
			}

			// Reached only when the loop ends without an exception escaping. It drops the
			// index-query caches that were built at the start of Execute.
			RenmeLix.BuildOut.NumericBuildOutModel.ClearIndexQueries(analysisEnv.ExistingBuildingLayers);

			return stats;
		}

		#region public static functions
		/// <summary>
		/// Returns floor area in oFAUnit. EXACT ignores the geometry and uses the density value
		/// times its unit factor and efficiency. FAR multiplies the polygon area, converted with
		/// the squared linear factor, by the use fraction, ratio and efficiency. Any other density
		/// type yields 0. For example, FAR on 10000 square metres with fraction 0.5, ratio 2 and
		/// efficiency 0.8 gives 8000 before division by the output factor.
		/// </summary>
		public static double FloorArea(ESRI.ArcGIS.Geometry.IArea aArea, double dUseFrac, ESRI.ArcGIS.Geometry.ILinearUnit aAreaUnit, double dDensityValue, ecv_BuildOutDensityTypes eDensityType, RenmeLix.Analysis.ICVUnit oDensityUnit, double dEfficiency, RenmeLix.Analysis.ICVUnit oFAUnit)
		{
			double dReturn = 0;
			// convert to linear when needed for certain density types
			double dArea2LinearConvert = 0;

			// convert from analysis polygon units with polygon scale factor
			int code = aAreaUnit.FactoryCode;
			// Factory code 9003 takes its factor from the "sq foot" unit rather than squaring
			// MetersPerUnit.
			if (code == 9003)
			{
				// survey feet use the square foot factor
				dArea2LinearConvert = RenmeLix.Analysis.CVUnits.Instance["sq foot"].Factor;
			}
			else
			{
				dArea2LinearConvert = System.Math.Pow(aAreaUnit.MetersPerUnit, 2);
			}

			// compute floor area

			switch (eDensityType)
			{
				case ecv_BuildOutDensityTypes.EXACT:
					dReturn = dDensityValue * oDensityUnit.Factor * dEfficiency;
					break;
				case ecv_BuildOutDensityTypes.FAR:
					dReturn = aArea.Area * dUseFrac * dArea2LinearConvert * dDensityValue * dEfficiency;
					break;
				default:
					dReturn = 0;
					break;
			}

			// The result is divided by the output unit's factor, so the caller receives it in the
			// unit passed as oFAUnit.
			dReturn /= oFAUnit.Factor;


			return dReturn;
		}

		/// <summary>
		/// Returns whole dwelling units. Per-area densities multiply the converted area by the
		/// density, minimum-lot densities divide by the lot size, and EXACT uses the value as
		/// given. Any other type gives 0.
		/// </summary>
		static public int DwellingUnits(ESRI.ArcGIS.Geometry.IArea aArea, double dUseFrac, ESRI.ArcGIS.Geometry.ILinearUnit aAreaUnit, double dDensityValue, ecv_BuildOutDensityTypes eDensityType, RenmeLix.Analysis.ICVUnit oDensityUnits, double dEfficiency)
		{
			double dPolyToMeter = 0;
			double iUnits;
			// convert from analysis polygon units with polygon scale factor
			
			int code = aAreaUnit.FactoryCode;
			// Same unit handling as FloorArea: code 9003 uses the "sq foot" factor and other units
			// square MetersPerUnit.
			if (code == 9003)
			{
				// survey feet use the square foot factor
				dPolyToMeter = RenmeLix.Analysis.CVUnits.Instance["sq foot"].Factor;
			}
			else
			{
				dPolyToMeter = System.Math.Pow(aAreaUnit.MetersPerUnit, 2);
			}

			// (assume we use all the Res area on a per-lot basis which will put non-useable Res
			// in the constraint layer anyway(wetlands, ponds, roads, etc.))
			iUnits = 0;

			switch (eDensityType)
			{
				case ecv_BuildOutDensityTypes.DUpA:
				case ecv_BuildOutDensityTypes.UpA:
					// Any positive fraction below one becomes a single unit, and larger values are
					// floored. For example, 0.4 gives 1 and 3.7 gives 3; exactly 1 and zero are
					// left as they are.
					iUnits = aArea.Area * dUseFrac * dPolyToMeter / oDensityUnits.Factor * dDensityValue * dEfficiency;
					// convert acres to desired units
					if (iUnits > 0 & iUnits < 1)
					{
						iUnits = 1;
					}
					else if (iUnits > 1)
					{
						iUnits = System.Math.Floor(iUnits);
					}
					break;
				case ecv_BuildOutDensityTypes.EXACT:
					// exact is given in DUs, so use as-is
					iUnits = dDensityValue * dEfficiency;
					iUnits = System.Math.Floor(iUnits);
					break;
				case ecv_BuildOutDensityTypes.MINLOT:
					// A zero lot size yields no units rather than dividing by zero.
					if (dDensityValue == 0) iUnits = 0;
					else
					{
						// Example: 2 area units per lot on 9 converted area units at full
						// efficiency gives 4.5, floored to 4.
						iUnits = aArea.Area * dUseFrac * dPolyToMeter / oDensityUnits.Factor / dDensityValue * dEfficiency;
						if (iUnits > 0 & iUnits < 1)
						{
							iUnits = 1;
						}
						else if (iUnits > 1)
						{
							iUnits = System.Math.Floor(iUnits);
						}
					}
					break;
				default:
					iUnits = 0;
					break;
			}

			return System.Convert.ToInt32(iUnits);
		}

		/// <summary>
		/// Splits floor area into buildings of one footprint times the number of floors. For
		/// example, 2500 of floor area with a footprint of 400 over 2 floors gives three buildings
		/// of 800 plus one of 100. Zero or negative floor area returns an empty list.
		/// </summary>
		static public BuildingsCollection Buildings(double dFA, RenmeLix.Analysis.ICVUnit aFAUnit, double dFootprintArea, RenmeLix.Analysis.ICVUnit aFPAUnit, int iFloors)
		{
			BuildingsCollection aFlBldgList = new BuildingsCollection();

			if (dFA > 0)
			{
				// convert footprint area to FloorArea
				// the footprint area, which is in different units than 
				// floor area, needs to be converted to the floor area units BEFORE 
				// multiplying it, otherwise the converted value is incorrect
				double dFootprintAreaInFloorAreaUnits;

				// The footprint is converted into floor-area units before multiplying by floors,
				// so both quantities are in the same unit when compared with dFA.
				dFootprintAreaInFloorAreaUnits = aFPAUnit.ConvertTo(dFootprintArea, aFAUnit);
				dFootprintArea =  dFootprintAreaInFloorAreaUnits * iFloors;
				
				// A building larger than the whole floor area, or a zero footprint or floor count,
				// produces a single building holding all of dFA.
				if (dFootprintArea > dFA || dFootprintArea == 0)
				{
					aFlBldgList.AddBuildings(1, dFA, aFAUnit);
				}
				else
				{
					int irem = System.Convert.ToInt32(System.Math.Floor(dFA / dFootprintArea));
					aFlBldgList.AddBuildings(irem, dFootprintArea, aFAUnit);
					double fleftover = dFA - irem * dFootprintArea;
					if (fleftover > 0)
					{
						aFlBldgList.AddBuildings(1, fleftover, aFAUnit);
					}
					// always count the leftovers as a building
				}
			}

			return aFlBldgList;
		}

		/// <summary>
		/// Splits dwelling units into buildings of dDUpB units each plus one partial building. For
		/// example, 10 units at 4 per building gives two of 4 and one of 2. A zero or negative
		/// per-building value puts every unit in one building.
		/// </summary>
		static public BuildingsCollection Buildings(double dDU, double dDUpB)
		{
			BuildingsCollection aDUBldgList = new BuildingsCollection();

			if (dDU > 0)
			{
				if (dDUpB <= 0)
				{
					aDUBldgList.AddBuildings(1, dDU);
				}
				else
				{
					int irem = System.Convert.ToInt32(System.Math.Floor(dDU / dDUpB));
					aDUBldgList.AddBuildings(irem, dDUpB);
					// The remainder is converted to an integer before the test, so a fractional
					// leftover is rounded by Convert.ToInt32.
					int ileftover = System.Convert.ToInt32(dDU - irem*dDUpB);
					if (ileftover > 0)
					{
						aDUBldgList.AddBuildings(1, ileftover);
					}
				}
			}

			return aDUBldgList;
		}

		/// <summary>
		/// Subtracts constraint features from aGeom in place through the ref parameter, using the
		/// transfer mode to decide which layers take part. Failures for one layer become Warning
		/// exceptions in the returned list, and the next layer is still processed. The list is
		/// empty when every layer succeeds; anything outside the loop is rethrown as Critical.
		/// </summary>
		static public System.Collections.ArrayList ConstructConstraintArea(ref ESRI.ArcGIS.Geometry.IGeometry aGeom, ConstraintLayersCollection lstConstraintLayers, ecv_ConstraintDensityTransfer eDensityTranfer)
		{
			try
			{
				ArrayList retErrors = new ArrayList();

				// The difference operator (used below) requires input geometries to have the same spatial reference, so to be safe, we convert
				ESRI.ArcGIS.Geometry.ISpatialReference inputSpatRef = aGeom.SpatialReference;

				bool needToProjectConstraints = false;

				ESRI.ArcGIS.Geometry.IGeometry constraintUnion;
				ESRI.ArcGIS.Geometry.IGeometry results;

				ESRI.ArcGIS.Geodatabase.ISpatialFilter spatFilter = new ESRI.ArcGIS.Geodatabase.SpatialFilterClass();
				// The filter keeps the original input geometry even after aGeom is reassigned, so
				// every layer is searched against the area passed in.
				spatFilter.Geometry = aGeom;
				spatFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects;

				ESRI.ArcGIS.Geometry.ISpatialReference aSpatRef = null;
				ESRI.ArcGIS.Carto.IFeatureLayer aFCLayer = null;
				ESRI.ArcGIS.Geodatabase.IFeatureCursor aFCursor = null;
				ConstraintLayerParameter aCLayerEnv = null;
				int i = 0;

				// lots-o' error handling here to make sure things are cleaned up relatively quickly
				// Especially the constraints cursor.  I hit a locking bug with ArcGIS when I didnt
				// cleanup this cursor before throwing.  I can't be certain that this was the cause
				// of the bug, but removing this cursor fixed the problem.
				for (i = 0; i < lstConstraintLayers.Count; i++)
				{
					try
					{
						aCLayerEnv = lstConstraintLayers[i];

						// determine constraint class to include based on transfer flag and constructor arg
						switch(eDensityTranfer)
						{
							case ecv_ConstraintDensityTransfer.All:
								aFCLayer = aCLayerEnv.FeatureLayer;
								break;
							case ecv_ConstraintDensityTransfer.DensityTransfersOnly:
								if (aCLayerEnv.AllowDensityTransfer)
								{
									aFCLayer = aCLayerEnv.FeatureLayer;
								}
								break;
							case ecv_ConstraintDensityTransfer.NonDensityTransfersOnly:
								if (aCLayerEnv.AllowDensityTransfer == false)
								{
									aFCLayer = aCLayerEnv.FeatureLayer;
								}
								break;
						}
						
						if (aFCLayer != null)
						{


							aSpatRef = ((ESRI.ArcGIS.Geodatabase.IGeoDataset)aFCLayer).SpatialReference;
							ESRI.ArcGIS.esriSystem.IClone sr1, sr2;
							sr1 = (ESRI.ArcGIS.esriSystem.IClone)inputSpatRef;
							sr2 = (ESRI.ArcGIS.esriSystem.IClone)aSpatRef;

							// Spatial references are compared with IClone.IsEqual; only when they
							// differ is the union projected to the input's reference.
							needToProjectConstraints = ! sr1.IsEqual(sr2);

							spatFilter.GeometryField = aFCLayer.FeatureClass.ShapeFieldName;
							// Only the object ID and shape are fetched, since nothing but geometry
							// is used from constraint features.
							spatFilter.SubFields = aFCLayer.FeatureClass.OIDFieldName + "," + aFCLayer.FeatureClass.ShapeFieldName;


							aFCursor = aFCLayer.Search(spatFilter, true);



							try
							{
								// Fast path: one union of all intersecting constraint features,
								// then a single difference.
								constraintUnion = RenmeLix.BuildOut.NumericBuildOutModel.UnionGeometries(aFCursor, aSpatRef);

								if (constraintUnion != null && !constraintUnion.IsEmpty)
								{
									if (needToProjectConstraints)
									{
										constraintUnion.Project(inputSpatRef);
									}

									results = ((ESRI.ArcGIS.Geometry.ITopologicalOperator2)aGeom).Difference(constraintUnion);

									aGeom = SimplifyGeometry(results);
								}
							}
							catch (System.Exception)
							{
								// If the union or difference throws, a fresh cursor is opened and
								// features are subtracted one at a time. This lets a single
								// problem feature fail on its own without losing the others.
								aFCursor = aFCLayer.Search(spatFilter, true);

								if (needToProjectConstraints)
								{
									aGeom = RenmeLix.BuildOut.NumericBuildOutModel.DifferenceGeometries(aFCursor, aGeom, inputSpatRef);
								}
								else
								{
									aGeom = RenmeLix.BuildOut.NumericBuildOutModel.DifferenceGeometries(aFCursor, aGeom, null);
								}
							}
						}
					}
					catch (Exception e)
					{
						retErrors.Add(new BuildoutException("Numeric Build-Out error: Subtracting area for constraint layer: " + aFCLayer.Name + System.Environment.NewLine + "\t" + e.Message, ecv_ErrorLevel.Warning));
					}
					finally
					{
						// The cursor is released at the end of each layer, whether it succeeded or
						// failed, before the next layer opens another search.
						if (aFCursor != null)
						{
							try
							{
								System.Runtime.InteropServices.Marshal.ReleaseComObject(aFCursor);
							}
							catch (System.Exception)
							{
							}
							finally
							{
								aFCursor = null;
							}
						}
					}
				}

				return retErrors;
			}
			catch (System.Exception e)
			{
				throw new BuildoutException("numeric construct constraint area failed.", e, ecv_ErrorLevel.Critical);			
			}
		}

		/// <summary>
		/// Collects existing buildings from each building layer that intersect aGeom, in layer
		/// order. Any failure, including a non-point shape, is rethrown as a Critical
		/// BuildoutException and no partial list is returned.
		/// </summary>
		static public BuildingsCollection ExistingBuildings(ESRI.ArcGIS.Geometry.IGeometry aGeom, BuildingLayersCollection lstExBldgLyrs)
		{
			BuildingsCollection exBldgs = new BuildingsCollection();


			try
			{

				ESRI.ArcGIS.Geometry.ISpatialReference aSpatRef = aGeom.SpatialReference;
				ESRI.ArcGIS.Geodatabase.IFeatureCursor aBCursor = null;
				ESRI.ArcGIS.Geodatabase.IFeature aBFeat = null;
				ESRI.ArcGIS.Geometry.IPoint aBPoint = null;

				BuildingLayerParameter aBldgLyr = null;
				int i_layer = 0;
				int dwellingUnitsAttribValue = 0;
				double floorAreaAttribValue = 0;

				for (i_layer = 0; i_layer < lstExBldgLyrs.Count; i_layer++)
				{
					aBldgLyr = (BuildingLayerParameter)lstExBldgLyrs[i_layer];

					if (aBldgLyr.FeatureLayer != null)
					{
						ESRI.ArcGIS.Carto.IFeatureLayer aBldgFLyr;
						aBldgFLyr = aBldgLyr.FeatureLayer;

						// A numeric attribute setting is treated as a constant applied to every
						// building. Otherwise -1 marks that the value is read per feature from the
						// attribute index.
						if (Microsoft.VisualBasic.Information.IsNumeric(aBldgLyr.DwelllingUnitsAttribute))
						{
							dwellingUnitsAttribValue = System.Convert.ToInt32(aBldgLyr.DwelllingUnitsAttribute);
						}
						else
						{
							dwellingUnitsAttribValue = -1;
						}

						if (Microsoft.VisualBasic.Information.IsNumeric(aBldgLyr.FloorAreaAttribute))
						{
							floorAreaAttribValue = System.Convert.ToDouble(aBldgLyr.FloorAreaAttribute);
						}
						else
						{
							floorAreaAttribValue = -1;
						}

						ESRI.ArcGIS.Geodatabase.ISpatialFilter aSFil;
						aSFil = new ESRI.ArcGIS.Geodatabase.SpatialFilterClass();
						aSFil.Geometry = aGeom;
						aSFil.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects;

						// Recycling cursor; values are copied out of each feature before
						// NextFeature reuses it.
						aBCursor = aBldgLyr.FeatureLayer.Search(aSFil, true);

						if (aBCursor != null)
						{
							try 
							{
								Building aExBldg = null;

								aBFeat = aBCursor.NextFeature();

								while( aBFeat!=null )
								{
									aExBldg = new Building();

									if (dwellingUnitsAttribValue < 0)
									{
										aExBldg.DwellingUnits = System.Convert.ToInt32(aBFeat.get_Value(aBldgLyr.DwellingUnitsAttributeIndex));
									}
									else
									{
										aExBldg.DwellingUnits = dwellingUnitsAttribValue;
									}

									if (floorAreaAttribValue < 0)
									{
										aExBldg.FloorArea = System.Convert.ToDouble(aBFeat.get_Value(aBldgLyr.FloorAreaAttributeIndex));
									}
									else
									{
										aExBldg.FloorArea = floorAreaAttribValue;
									}

									// Existing building layers must hold point features. Any other
									// shape throws, and the outer catch passes the error on.
									aBPoint = (ESRI.ArcGIS.Geometry.IPoint)aBFeat.Shape;

									aExBldg.Location = new PointD(aBPoint.X, aBPoint.Y);
									// Each building carries its layer's floor-area unit, so totals
									// can later be converted to a common output unit.
									aExBldg.FloorAreaUnit = aBldgLyr.FloorAreaUnits;
									exBldgs.Add(aExBldg);

									aBFeat = aBCursor.NextFeature();

 

								}
							}
							catch(Exception e)
							{ 
								// Caught by the outer handler, which passes it on to the caller.
								throw new System.Exception("error querying features", e);
							}
							finally
							{
								if (aBCursor != null)
								{
									try
									{
										System.Runtime.InteropServices.Marshal.ReleaseComObject(aBCursor);
									}
									catch (System.Exception)
									{
									}
									finally
									{
										aBCursor = null;
									}
								}
							}
						}
					}
				}
			}

			catch (System.Exception e)
			{
				throw new BuildoutException("numeric existing buildings failed.", e, ecv_ErrorLevel.Critical);
			}

			return exBldgs;
		}

		/// <summary>
		/// Returns null for no features, the single shape unchanged for one feature, or a new
		/// polygon union in aSpatRef for two or more. Each input shape is copied and simplified
		/// first.
		/// </summary>
		static public ESRI.ArcGIS.Geometry.IGeometry UnionGeometries(ESRI.ArcGIS.Geodatabase.IFeatureCursor aFCur, ESRI.ArcGIS.Geometry.ISpatialReference aSpatRef)
		{
			try
			{
				ESRI.ArcGIS.Geodatabase.IFeature aFeat = null;
				aFeat = aFCur.NextFeature();

				ESRI.ArcGIS.Geometry.IGeometryCollection geomCollection = null;
				geomCollection = new ESRI.ArcGIS.Geometry.GeometryBagClass();

				ESRI.ArcGIS.Geometry.IGeometry feas = null;
				ESRI.ArcGIS.Geometry.ITopologicalOperator2 aTopOp2;

				ESRI.ArcGIS.Geometry.IGeometry returnVal;
				while(aFeat!=null)
				{
					// don't want any failures because of antoher feature that has union issues
					feas = SimplifyGeometry(aFeat.ShapeCopy);
					object Missing1, Missing2;

					Missing1 = System.Reflection.Missing.Value;
					Missing2 = System.Reflection.Missing.Value;
	
					geomCollection.AddGeometry(feas, ref Missing1, ref Missing2);


					aFeat = aFCur.NextFeature();
				}

				switch (geomCollection.GeometryCount)
				{
					case 0:
						returnVal = null;
						break;
					case 1:
						returnVal = geomCollection.get_Geometry(0);
						break;
					default:
						// The union target gets the constraint layer's reference and is snapped to
						// it before ConstructUnion. The caller projects the result only when
						// references differ.
						returnVal = new ESRI.ArcGIS.Geometry.PolygonClass();
						returnVal.SpatialReference = aSpatRef;
						returnVal.SnapToSpatialReference();
						aTopOp2 = (ESRI.ArcGIS.Geometry.ITopologicalOperator2)returnVal;
						aTopOp2.ConstructUnion((ESRI.ArcGIS.Geometry.IEnumGeometry)geomCollection);

						if (!aTopOp2.IsKnownSimple)
						{
							aTopOp2.Simplify();
						}
						break;
				}
				return returnVal;
			}
			catch (Exception e)
			{
				throw new Exception("Error creating union geometry", e);
			}
			finally
			{
				// A full garbage collection, waiting for pending finalizers, runs after every
				// call, including when an exception is thrown.
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
			}
		}

		/// <summary>
		/// Subtracts each cursor feature from a copy of aInputGeom, so the caller's geometry is not
		/// changed. A null aSpatRef means features are used in their own reference without
		/// projecting.
		/// </summary>
		static public ESRI.ArcGIS.Geometry.IGeometry DifferenceGeometries(ESRI.ArcGIS.Geodatabase.IFeatureCursor aFCur, ESRI.ArcGIS.Geometry.IGeometry aInputGeom, ESRI.ArcGIS.Geometry.ISpatialReference aSpatRef)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.IObjectCopy oCopy;
				oCopy = new ESRI.ArcGIS.esriSystem.ObjectCopyClass();
				object o = oCopy.Copy(aInputGeom);

				ESRI.ArcGIS.Geometry.IGeometry returnVal;
				returnVal = (ESRI.ArcGIS.Geometry.IGeometry)o;

				ESRI.ArcGIS.Geodatabase.IFeature aFeat = null;
				ESRI.ArcGIS.Geometry.IGeometry aFeatGeom = null;

				aFeat = aFCur.NextFeature();

				while(aFeat!=null)
				{
					aFeatGeom = SimplifyGeometry(aFeat.ShapeCopy);
					
					if (aSpatRef != null)
					{
						aFeatGeom.Project(aSpatRef);
					}

					// The result is simplified after each subtraction, so the next Difference
					// always receives a simplified operand.
					returnVal = (ESRI.ArcGIS.Geometry.IGeometry) ((ESRI.ArcGIS.Geometry.ITopologicalOperator2) returnVal).Difference(aFeatGeom);

					returnVal = SimplifyGeometry(returnVal);
					
					aFeat = aFCur.NextFeature();
				}
				return returnVal;
			}
			catch (Exception e)
			{
				throw new Exception("Error creating difference geometry", e);
			}
			finally
			{
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
			}
		}

		/// <summary>
		/// Works on a copy and returns it simplified. If simplifying throws or empties a non-empty
		/// shape, the original unsimplified input is returned instead. An empty input comes back as
		/// an empty copy.
		/// </summary>
		static public ESRI.ArcGIS.Geometry.IGeometry SimplifyGeometry(ESRI.ArcGIS.Geometry.IGeometry aGeom)
		{
			// The try-catch is a band-aid for a bug in the code that was not fully
			// understood.  There might still be a problem here where we are not
			// accounting for the empty geometry: we don't know what the behavior is
			// if it is passed an empty geometry, yet some calls to this method
			// receive empty geometries.


			ESRI.ArcGIS.Geometry.IGeometry returnVal;

			ESRI.ArcGIS.esriSystem.IObjectCopy oCopy = new ESRI.ArcGIS.esriSystem.ObjectCopyClass();
			returnVal = (ESRI.ArcGIS.Geometry.IGeometry)oCopy.Copy(aGeom);

			if (returnVal.IsEmpty)
			{
				return returnVal;
			}
			else
			{
				ESRI.ArcGIS.Geometry.ITopologicalOperator2 aTopOp2 = (ESRI.ArcGIS.Geometry.ITopologicalOperator2)returnVal;
				try
				{
					if (!aTopOp2.IsKnownSimple)
					{
						aTopOp2.Simplify();
					}
					if (returnVal.IsEmpty)
					{
						return aGeom;
					}
					else
					{
						return returnVal;
					}
				}
				catch (Exception)
				{
					return aGeom;
				}
			}
		}

		/// <summary>
		/// Builds an index query for every building layer over the land-use layer's full extent in
		/// the build-out workspace. ExistingBuildings then runs per feature against these queries,
		/// and ClearIndexQueries must be called afterwards to release the caches.
		/// </summary>
		static public void InitializeExistingBuildingIndexQueries(ESRI.ArcGIS.Geodatabase.IFeatureClass landUseDataset, BuildingLayersCollection buildingLayers, IBuildOutAnalysisEnvironment analysisEnv)
		{
			ESRI.ArcGIS.Geodatabase.IFeatureWorkspace aFWS = (ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)analysisEnv.BuildOutWorkspace.Workspace;
			ESRI.ArcGIS.Geodatabase.IGeoDataset landUseGeo = (ESRI.ArcGIS.Geodatabase.IGeoDataset)landUseDataset;

			foreach (BuildingLayerParameter aBLE in buildingLayers)
			{
				aBLE.CreateIndexQuery(landUseGeo.Extent, aFWS);
			}
		}
		/// <summary>
		/// Empties the cache that CreateIndexQuery set up on each building layer.
		/// </summary>
		static public void ClearIndexQueries(BuildingLayersCollection buildingLyrs)
		{
			foreach (BuildingLayerParameter aBle in buildingLyrs)
			{
				aBle.EmptyCacheForIndexQuery();
			}
		}
		#endregion public static functions

	}
}
