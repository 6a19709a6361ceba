using System;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using RenmeLix.Utility;
using RenmeLix.ProgressMonitor;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// The analysis model that will place building 3D features within a study area input feature class to visualize
	/// buildings.
	/// </summary>
	public class VisualBuildOutModel : IDisposable
	{
		// Data Members
		#region Data Members
		private System.Random					_Rnd;							// a random number variable
		private bool							_bDisposed;						// boolean flagging whether this object has been disposed of.
		private IFeatureClass					_fclsBldgs;						// a buildings feature class
		private ProgressMonitorForm _progressMonitorForm = ProgressMonitorForm.Instance;
		#endregion

		// Construction/Destruction
		#region Construction and Destruction
		/// <summary>
		/// The public constructor of the VisualBuildOut model.
		/// </summary>
		/// <param name="buildings">The buildings feature class to receive 3D models</param>
		public VisualBuildOutModel(IFeatureClass buildings)
		{
			// A single generator per model instance, so successive picks continue one sequence
			// instead of reseeding on every call.
			_Rnd = new Random();
			_fclsBldgs = buildings;
		}
		
		/// <summary>
		/// This is the dispose method of implements the IDisposable interface.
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
				// The generator is dropped only on an explicit Dispose. The feature class
				// reference is dropped either way.
				if (bDisposing)
				{
					_Rnd = null;
				}
				_fclsBldgs = null;
				
				// flag that the dtor has run
				_bDisposed = true;
			}
		}
		
		/// <summary>
		/// Implements the unmanaged Finalize method.
		/// </summary>
		~VisualBuildOutModel()
		{
			// Call dispose method passing false for the managed code.
			Dispose(false);
		}
		#endregion

		// Methods
		#region Methods

		/// <summary>
		/// Excutes the Visual Build-Out Model.
		/// </summary>
		/// <param name="analysisEnv">The build-out analysis parameters as set by the user.</param>
		/// <param name="featureCount">The number of buildings.</param>
		/// <returns>ModelStatistics storing time of execution and error messages.</returns>
		public ModelStatistics Execute(IBuildOutAnalysisEnvironment analysisEnv, int featureCount)
		{
			// local variables
			ModelStatistics			retStats = new ModelStatistics();

			retStats.StartTimer();
			ESRI.ArcGIS.Geodatabase.IFeatureCursor pNoRecycleFeatureCursor = null;

			try 
			{
				// Non-recycling, so pFeature stays valid while the land use layer is searched and
				// can then be written back.
				pNoRecycleFeatureCursor = _fclsBldgs.Update(analysisEnv.StorageQueryFilter, false);

				// containers
				IFeature pFeature = null;
				IFeature pFeatureForMixedUse = null;
				BuildingBuffer pBuildingBuffer = null;
				DDDModelParameter aModelParam = null;
	
				String sBldgUseCode = null;
				String sParentObjectID = null;
				LandUseParameter aLUParam = null;
                LandUseParameter pLandUseParameterClone = null;
                //Hook into the progress monitor
                _progressMonitorForm.Message = "Running Visual Build-Out";
                _progressMonitorForm.OverallValue = _progressMonitorForm.OverallValue + 1;
                _progressMonitorForm.StepValue = 0;
                _progressMonitorForm.MaxStepValue = _fclsBldgs.FeatureCount(analysisEnv.StorageQueryFilter);
				
				// for each feature in the feature class
				pFeature = pNoRecycleFeatureCursor.NextFeature();
				while (pFeature != null)
				{
					// building buffer
					pBuildingBuffer = new BuildingBuffer((IFeatureBuffer)pFeature);

					// get the land use code for this building
					sBldgUseCode = pBuildingBuffer.LandUseCode;

					// look in land use rules analysis parameters to get the use rule
					aLUParam = analysisEnv.LandUseRules[sBldgUseCode];
					// A missing rule is recorded and the building row is left unchanged.
					if (aLUParam == null)
					{
						// error if no land use rule set is found for this land use
						retStats.Errors.Add(new CalculationFailure(pFeature.OID, 
							new BuildoutException( "No land use rule parameter found for use code: " + sBldgUseCode, ecv_ErrorLevel.Critical)));
					}
					else
					{
						//Check to see if any of the land use values are from the LU layer and if so copy the land use
						//and load the new values
						if(analysisEnv.ValueSources.FromLULayerCount() > 0)
						{
							sParentObjectID = pBuildingBuffer.ParentObjectId;
							ESRI.ArcGIS.Geodatabase.IQueryFilter pQF = new QueryFilterClass();
							int IDAttributeIndex = analysisEnv.InputLayer.IDAttributeIndex;
							ESRI.ArcGIS.Geodatabase.IField pFld = analysisEnv.InputLayer.FeatureLayer.FeatureClass.Fields.get_Field(IDAttributeIndex);
							if(pFld.Type == esriFieldType.esriFieldTypeString)
							{
								// Same quoting as the spatial run: embedded single quotes are
								// doubled, and a null parent id becomes an empty string.
								pQF.WhereClause = pFld.Name + "='" + (sParentObjectID ?? String.Empty).Replace("'", "''") +"'";
							}
							else
							{
								pQF.WhereClause = pFld.Name + (String.IsNullOrEmpty(sParentObjectID) ? " IS NULL" : "=" + sParentObjectID);
							}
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
							pLandUseParameterClone = (LandUseParameter)aLUParam.Clone();
							// Cloning and loading happen outside the per-building try, so a
							// failure here reaches the outer catch and aborts the run.
							pLandUseParameterClone.LoadSourceValues(analysisEnv.ValueSources, pFeatureForMixedUse, analysisEnv.InputLayer);
						}
						else
						{
							pLandUseParameterClone = aLUParam;
						}

						// Failures here are recorded against the building's OID and the loop
						// continues.
						try
						{
							// get a random 3D model
							aModelParam = Random3DModel(pLandUseParameterClone.DDDModels);
							// With no model available, DDDModel keeps its stored value, but the
							// row is still updated.
							if (aModelParam != null)
							{
								// set that parameters DDDModel attribute
								pBuildingBuffer.DDDModel = aModelParam.ModelPath;
							}

							// update the feature
							pNoRecycleFeatureCursor.UpdateFeature(pFeature);
						}
						catch (Exception inner) 
						{
							// individual study area or record fail condition
							retStats.Errors.Add(new CalculationFailure(pFeature.OID, inner));
						}
					}

					// dispose the building buffer
					pBuildingBuffer.Dispose();

					// increment cursor
					pFeature = pNoRecycleFeatureCursor.NextFeature();
					
					//Update the progress monitor
                    _progressMonitorForm.StepValue = _progressMonitorForm.StepValue + 1;
				}
			} 
			catch (Exception outer) 
			{
				throw new BuildoutException("error executing visual build-out model", outer, ecv_ErrorLevel.Fatal);
			}
			finally
			{
				// The timer is stopped, and the cursor released, whether the run finished or
				// threw.
				retStats.StopTimer();  // stop the stopwatch
				
				//flush the cursor buffer
                if (pNoRecycleFeatureCursor != null)
                {
                    try
                    {
                        Marshal.ReleaseComObject(pNoRecycleFeatureCursor);
                    }
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        pNoRecycleFeatureCursor = null;
                    }
                }
			}

			return retStats;
		}

		/// <summary>
		/// Randomly grabs a visual model from the collection of visual models from the input land use rule.
		/// </summary>
		/// <param name="lstDDDModels">A collection of 3D Visual Models.</param>
		/// <returns>A 3D visual model (property holds a file path)..</returns>
		public DDDModelParameter Random3DModel(LandUseParameter.DDDModelsCollection lstDDDModels) 
		{
			// Returns null when the collection is empty, is null, or the pick fails, because every
			// exception is swallowed below.
			DDDModelParameter p = null;
	
			try 
			{	
				// if it has models to bring in load random
				if (lstDDDModels.Count > 0) 
				{
					// if there is only one model don't bother picking a random one
					if (lstDDDModels.Count == 1) 
					{
						// use the first model
						p = (DDDModelParameter)lstDDDModels[0];			
					} 
					else 
					{
						// get a random number and load
						p = (DDDModelParameter)lstDDDModels[_Rnd.Next(0, lstDDDModels.Count)];		
					}
				}
			} 
			catch (Exception ) 
			{
				// catch all
			}
			
			return p;
		}

		#endregion
	}
}
