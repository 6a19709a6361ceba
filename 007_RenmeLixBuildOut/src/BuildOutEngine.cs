using System;
using System.Collections;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

using RenmeLix.Analysis;
using RenmeLix.ProgressMonitor;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	/// <summary>
	/// BuildOutEngine is the main build-out processor
	/// </summary>
	public class BuildOutEngine : IDisposable
	{
		#region Member Data
		private bool _bDisposed = false;

		/// <summary>
		/// Shared single instance, so progress changes here show in the same form the rest of the
		/// application uses.
		/// </summary>
		ProgressMonitorForm _progressMonitorForm = ProgressMonitorForm.Instance;

		IFeatureClass _fclsArea  = null;
		IFeatureClass _fclsBldgs = null;
		IFeatureClass _fclsFoots = null;

		int _featureCount = 0;
		string _boMapName = "";

		ArrayList _lstErrors = null;

		ICVAnalysis _analysis;
		#endregion Member Data
		#region Constructors...
		/// <summary>
		/// Opens the three output feature classes and rejects any that lacks a projected coordinate
		/// system.
		/// </summary>
		public BuildOutEngine(BuildOutWorkspace BOWksp)
		{
			try
			{
				_fclsArea =	BOWksp.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA)	as IFeatureClass;
				_fclsBldgs = BOWksp.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS)		as IFeatureClass;
				_fclsFoots = BOWksp.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS)	as IFeatureClass;

				// make sure data is projected...
				IGeoDataset geoDataset = _fclsArea as IGeoDataset;
				if (geoDataset.SpatialReference == null || !(geoDataset.SpatialReference is IProjectedCoordinateSystem)) 
				{
					throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
				}

				IGeoDataset geoDataset2 = _fclsBldgs as IGeoDataset;
				if (geoDataset2.SpatialReference == null || !(geoDataset2.SpatialReference is IProjectedCoordinateSystem)) 
				{
					throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
				}

				IGeoDataset geoDataset3 = _fclsFoots as IGeoDataset;
				if (geoDataset3.SpatialReference == null || !(geoDataset3.SpatialReference is IProjectedCoordinateSystem)) 
				{
					throw new InvalidCoordinateSystemException(InvalidCoordinateSystemException.ProjectedSystemOnlyMessage());
				}

				// the buffers are used to ensure that the fclass structure hasn't changed since the last use of this workspace
				using(BuildableAreaBuffer aBABuffer = new BuildableAreaBuffer(_fclsArea.CreateFeatureBuffer())) {}
				using(BuildingBuffer aBldgBuffer = new BuildingBuffer(_fclsBldgs.CreateFeatureBuffer())) {}
				using(BuildingBuffer aFootBuffer = new BuildingBuffer(_fclsFoots.CreateFeatureBuffer())) {}
			} 
			catch (Exception e)
			{
				// Every construction failure, including the projection checks, reaches callers as
				// one exception type with the cause kept as the inner exception.
				throw new BuildoutException("Build-Out Engine initialization error...", e, ecv_ErrorLevel.Critical);
			}
		}
		#endregion Constructors...
		#region IDisposable Members and Destructor
		/// <summary>
		/// Dispose releases resources
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Dispose is called by both Dispose and the destructor
		/// </summary>
		private void Dispose(bool disposing) 
		{
			// Repeated Dispose calls do nothing after the first.
			if (!_bDisposed)
			{
				if (_fclsArea != null)
				{
					try 
					{
						// Release errors are ignored. The field is nulled in finally, so a later
						// pass never releases the same object again.
						Marshal.ReleaseComObject(_fclsArea);
					}
					catch(Exception) {}
					finally {_fclsArea = null;}
				}
				if (_fclsBldgs != null)
				{
					try 
					{
						Marshal.ReleaseComObject(_fclsBldgs);
					}
					catch(Exception) {}
					finally {_fclsBldgs = null;}
				}
				if (_fclsFoots != null)
				{
					try 
					{
						Marshal.ReleaseComObject(_fclsFoots);
					}
					catch(Exception) {}
					finally {_fclsFoots = null;}
				}
				_bDisposed = true;
			}
		}

		/// <summary>
		/// destructor isn't called if Dispose is used but included just in case
		/// </summary>
		~BuildOutEngine()
		{			
			// Finalizer path. It only runs when Dispose was never called, because Dispose
			// suppresses finalization.
			Dispose(false);
		}
		#endregion IDisposable Members and Destructor
		#region Execution...
		/// <summary>
		/// Runs the selected model and returns the engine's own timing plus the model's errors.
		/// </summary>
		public ModelStatistics Execute(IBuildOutAnalysisEnvironment boaEnv)
		{
			ModelStatistics tModelStatistics = null;
			ModelStatistics boStats = new ModelStatistics();
			NumericBuildOutModel  numericModel  = null;
			SpatialBuildOutModel  spatialModel  = null;
			VisualBuildOutModel   visualModel   = null;

			// start the timer...
			boStats.StartTimer();
			// Captured before the try so the finally block can restore the caller's event mask
			// even when validation or a model throws.
			ecv_EditEvents eventFlags = boaEnv.Analysis.Application.EditorEvents.EditEvents;
			try
			{
				Exception ex = null;
				if (!ValidateAnalysisEnvironment(ref boaEnv, ref ex))
				{
					throw new BuildoutException("error executing build-out model", 
						ex, ecv_ErrorLevel.Critical);
				}

				// cache the feature count for the progress bar
				_featureCount = QueryHelper.CountRows(boaEnv.InputLayer.FeatureLayer);

				// save the analysis environment
				_analysis = boaEnv.Analysis;
				// The map name is passed along with every record event this engine raises.
				_boMapName = boaEnv.BuildOutMap.Map.Name;

				// disable remove event since any event within the editor might
				// be intended for a numeric field... (the editor's per-row deletes; the deleted
				// set is reported once, RaiseRecordSetDeleted below)
				_analysis.Application.EditorEvents.EditEvents = 
					_analysis.Application.EditorEvents.EditEvents &
						~ecv_EditEvents.RecordDeleted;

				// Only one model runs. Numeric wins over Spatial and Spatial over Visual, so a
				// level with several flags set runs just the first one matched. The numeric path
				// clears both numeric and spatial results.
				if ((boaEnv.ExecutionLevel & ecv_BuildOutExecution.Numeric)== ecv_BuildOutExecution.Numeric)
				{
					// delete the old results
					DeleteNumericResults(boaEnv.StorageQueryFilter);
					// DeleteNumericResults already advances OverallValue by 1. With these two
					// increments, the numeric path moves the overall bar by 3 before the model
					// runs, and the spatial path by 1.
					_progressMonitorForm.OverallValue += 1;
					DeleteSpatialResults(boaEnv.StorageQueryFilter);
					_progressMonitorForm.OverallValue += 1;

					// wrap the execution in an edit session - don't nest the model edit sessions...
					_analysis.Application.EditorEvents.RaiseBeforeMultipleRecordsCreated(_fclsArea as IDataset);

					numericModel = new NumericBuildOutModel(
						_fclsArea, _fclsBldgs, _fclsFoots);

					tModelStatistics = numericModel.Execute(boaEnv, _featureCount);
				}
				else if ((boaEnv.ExecutionLevel & ecv_BuildOutExecution.Spatial)== ecv_BuildOutExecution.Spatial)
				{
					// delete the old results
					DeleteSpatialResults(boaEnv.StorageQueryFilter);
					_progressMonitorForm.OverallValue += 1;

					// wrap the execution in an edit session - don't nest the model edit sessions...
					_analysis.Application.EditorEvents.RaiseBeforeMultipleRecordsCreated(_fclsArea as IDataset);

					spatialModel = new SpatialBuildOutModel(
						_fclsArea, _fclsBldgs, _fclsFoots);

					tModelStatistics = spatialModel.Execute(boaEnv, _featureCount);
				}
				else if ((boaEnv.ExecutionLevel & ecv_BuildOutExecution.Visual)== ecv_BuildOutExecution.Visual)
				{
					// wrap the execution in an edit session - don't nest the model edit sessions...
					_analysis.Application.EditorEvents.RaiseBeforeMultipleRecordsCreated(_fclsArea as IDataset);

					// The visual model needs only the buildings class.
					visualModel = new VisualBuildOutModel(_fclsBldgs);

					tModelStatistics = visualModel.Execute(boaEnv, _featureCount);
				}
				if (tModelStatistics != null)
				{
					// Only the errors are copied from the model's statistics. The tModelStatistics
					// value stays null when no branch matched.
					boStats.AddErrors(tModelStatistics.Errors);
				}
				// The new rows are tagged with the scenario, by which the scenario's layers, the next
				// run's deletion and the later levels find them.
				foreach (IFeatureClass fcls in new IFeatureClass[] { _fclsArea, _fclsBldgs, _fclsFoots })
					AnalysisWorkspace.UpdateScenarioName((ITable)fcls, "is null", boaEnv.Name);
			} 
			catch (Exception e)
			{
				throw new BuildoutException("error executing build-out model", e, ecv_ErrorLevel.Critical);
			} 
			finally
			{
				// raise another edit event and if any listeners are monitoring the
				// editor events (and they should) they will recalculate anything it needs to
				if (_analysis != null)
				{
					// This is raised whenever _analysis was assigned, which happens only after
					// validation and the row count succeed. It is raised on failure as well, so
					// listeners can recalculate.
					_analysis.Application.EditorEvents.RaiseAfterMultipleRecordsCreated(_fclsArea as IDataset, _boMapName);
				}

				// restore the edit events
				boaEnv.Analysis.Application.EditorEvents.EditEvents = eventFlags;
				// stop the timer..
				boStats.StopTimer();
				// clean up
				try 
				{
					// Exceptions from disposing a model are swallowed so they cannot replace the
					// exception already propagating.
					if (numericModel  != null) numericModel.Dispose();
					if (spatialModel  != null) spatialModel.Dispose();
					if (visualModel   != null) visualModel.Dispose();
				} 
				catch {}
			}
			return boStats;
		}

		public void DeleteNumericResults(IQueryFilter aQueryFilter)
		{
			IFeatureCursor featureCursor = null;
			try
			{
				_progressMonitorForm.Message = "Deleting numeric records";
				_progressMonitorForm.OverallValue += 1;

				// delete any previously existing results
				_progressMonitorForm.StepValue = 0;
				// Uses the same filter as the search below, so the step bar ends at its maximum
				// once every feature is collected.
				_progressMonitorForm.MaxStepValue = _fclsArea.FeatureCount(aQueryFilter);
				ISet featureSet = new SetClass();
				// Recycling is false so each fetched feature is a separate object. The features
				// must stay valid after the cursor moves on, since they are held in the set.
				featureCursor = _fclsArea.Search(aQueryFilter, false);
				IFeature feature = featureCursor.NextFeature();
				while (feature != null)
				{
					featureSet.Add(feature);
					feature = featureCursor.NextFeature();
					_progressMonitorForm.StepValue += 1;
				}
				Marshal.ReleaseComObject(featureCursor);
				// Rewinds the set so Next returns the first feature added. Its IFeatureEdit is
				// then used to delete the whole set.
				featureSet.Reset();

				// if we have features in our set, call DeleteSet on them
				if (featureSet.Count > 0)
				{
					IFeatureEdit featureEdit = featureSet.Next() as IFeatureEdit;
					// Listeners are notified before the rows are actually deleted.
					_analysis.Application.EditorEvents.RaiseRecordSetDeleted(
						_fclsArea as IDataset, _boMapName);
					featureEdit.DeleteSet(featureSet);
				}
				return;
			}
			catch (Exception e)
			{
				throw new BuildoutException("error deleting numeric results", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				if (featureCursor != null) {try {Marshal.ReleaseComObject(featureCursor);} catch(Exception) {} finally {featureCursor = null;}}
			}
		}

		public void DeleteSpatialResults(IQueryFilter aQueryFilter)
		{
			try
			{
				DeleteBuildings(aQueryFilter);
				// Buildings are deleted first. If that throws, footprints are left untouched and
				// the error is rewrapped below.
				DeleteBuildingFootprints(aQueryFilter);
			}
			catch (Exception e)
			{
				throw new BuildoutException("error deleting spatial results", e, ecv_ErrorLevel.Critical);
			}
		}
		/// <summary>
		/// Has no catch of its own. Failures surface through the wrapper in DeleteSpatialResults.
		/// </summary>
		private void DeleteBuildings(IQueryFilter aQueryFilter)
		{
			IFeatureCursor featureCursor = null;
			try
			{
				// delete any previously existing results
				ISet featureSet = new SetClass();
				featureCursor = _fclsBldgs.Search(aQueryFilter, false);
				IFeature feature = featureCursor.NextFeature();
				while (feature != null)
				{
					featureSet.Add(feature);
					feature = featureCursor.NextFeature();
				}
				Marshal.ReleaseComObject(featureCursor);
				featureSet.Reset();
				// if we have features in our set, call DeleteSet on them
				if (featureSet.Count > 0)
				{
					IFeatureEdit featureEdit = featureSet.Next() as IFeatureEdit;
					_analysis.Application.EditorEvents.RaiseRecordSetDeleted(_fclsBldgs as IDataset, _boMapName);
					featureEdit.DeleteSet(featureSet);
				}
			}
			finally
			{
				if (featureCursor != null) {try {Marshal.ReleaseComObject(featureCursor);} catch(Exception) {} finally {featureCursor = null;}}
			}
		}

		private void DeleteBuildingFootprints(IQueryFilter aQueryFilter)
		{
			IFeatureCursor featureCursor = null;
			try
			{
				// delete any previously existing results
				ISet featureSet = new SetClass();
				featureCursor = _fclsFoots.Search(aQueryFilter, false);
				IFeature feature = featureCursor.NextFeature();
				while (feature != null)
				{
					featureSet.Add(feature);
					feature = featureCursor.NextFeature();
				}
				Marshal.ReleaseComObject(featureCursor);
				featureSet.Reset();
				// if we have features in our set, call DeleteSet on them
				if (featureSet.Count > 0)
				{
					IFeatureEdit featureEdit = featureSet.Next() as IFeatureEdit;
					_analysis.Application.EditorEvents.RaiseRecordSetDeleted(_fclsFoots as IDataset, _boMapName);
					featureEdit.DeleteSet(featureSet);
				}
			}
			finally
			{
				if (featureCursor != null) {try {Marshal.ReleaseComObject(featureCursor);} catch(Exception) {} finally {featureCursor = null;}}
			}
		}
		#endregion Execution...
		#region Validations...
		/// <summary>
		/// Returns false with ex set to the reason on the first hard failure. Otherwise it returns
		/// true.
		/// </summary>
		public bool ValidateAnalysisEnvironment(ref IBuildOutAnalysisEnvironment aBOAEnv, ref Exception ex)
		{
			bool _okay = true;

			// the landuse layer must be valid and the index for the designation code
			// attribute must be found...
			if (aBOAEnv.InputLayer == null || aBOAEnv.InputLayer.FeatureLayer == null)
			{
				// The message carries the designation attribute name, or nothing when InputLayer
				// itself is null.
				ex = new System.Exception("invalid input landuse layer: " +
					(aBOAEnv.InputLayer == null ? "" : aBOAEnv.InputLayer.DesignationAttribute));
				return false;
			}
			if (aBOAEnv.InputLayer.DesignationAttributeIndex < 0)
			{
				ex = new System.Exception("Can't find input landuse code field: " + aBOAEnv.InputLayer.DesignationAttribute);
				return false;
			}
			// found?  need it for numeric fields
			if (aBOAEnv.InputLayer.IDAttributeIndex == -1) 
			{
				ex =  new System.Exception("Can't find input landuse id field: " + aBOAEnv.InputLayer.IDAttribute);
			}
			// the area units must be valid...
			if (aBOAEnv.OutputFloorAreaUnits == null)
			{
				ex =  new System.Exception("invalid output floor area units ");
				return false;
			}
			// Rejects no level at all and the exact Numeric|Visual pair. Any other combination
			// passes and is resolved by the branch order in Execute.
			if ((aBOAEnv.ExecutionLevel == ecv_BuildOutExecution.None) ||
				(aBOAEnv.ExecutionLevel == (ecv_BuildOutExecution.Numeric | ecv_BuildOutExecution.Visual)))
			{
				ex =  new System.Exception("invalid execution level");
				return false;
			}
			return _okay;
		}
		#endregion Validations...
	}
}
