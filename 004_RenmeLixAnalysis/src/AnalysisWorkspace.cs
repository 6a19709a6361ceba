/*
 * Ties an analysis to an ArcObjects geodatabase workspace and manages the scenario data kept in
 * it. Static helpers build names and connection properties for a CVAnalysis.gdb or CVAnalysis.mdb
 * in the analysis folder, create those geodatabases, and add or remove the class extension
 * identified by CV_CLSID on the classes behind the analysis layers. Instance methods wrap edit
 * sessions on the held workspace, create feature classes and tables, and copy outside classes into
 * it with FeatureDataConverter; MakeDynamicDataset then adds a SCENARIO string field and the
 * extension. Each scenario is the set of rows carrying its name in SCENARIO: adding a scenario
 * copies a template scenario's rows, renaming rewrites the value with SQL UPDATE, and deleting
 * removes the matching rows. For remote database tables, BeforeLayerUpdate and AfterLayerUpdate
 * must be called as a pair around each change, because they share _LayerWksp, _OldEvents and
 * _StopEditAfterUpdate.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesGDB;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Editor;

using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using Path = System.IO.Path;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Manages relationship between ECV analysis and ESRI workspace
	/// </summary>
	
	public partial class AnalysisWorkspace : IDisposable
	{
		#region Member Variables
		/// <summary>
		/// Geodatabase workspace that every instance method reads and edits; Dispose releases its
		/// COM reference only when _ReleaseWksp is true.
		/// </summary>
		private IWorkspace _Wksp;
		private string _AnalysisFolder;
		private ICVAnalysis _Analysis;

		/// <summary>
		/// Set by BeforeLayerUpdate to true only when it had to open the edit session itself, so
		/// AfterLayerUpdate stops and saves that session but leaves a session the user already had
		/// open.
		/// </summary>
		private bool		 _StopEditAfterUpdate = false;
		private bool		 _ReleaseWksp = false;

		/// <summary>
		/// Converter of the running transfer and its progress events; both transfer methods clear
		/// _FDC in their finally blocks. FDC_Step reads the three counters below.
		/// </summary>
		FeatureDataConverter _FDC = null;
		IFeatureProgress_Event _FProg = null;
		int _intFeaturesLoaded, _intMaxFeatures, _intStep;

		/// <summary>
		/// Progress objects created together by InitProgressDialog and set back to null by
		/// TerminateProgressDialog; code that updates the description checks _ProgressDialog for
		/// null because silent transfers never create it.
		/// </summary>
		private IProgressDialog2 _ProgressDialog = null;
		private IStepProgressor _StepProgressor = null;
		private ITrackCancel _CancelTracker = null;

		/// <summary>
		/// Non-null only between BeforeLayerUpdate on a remote database table and the matching
		/// AfterLayerUpdate, which does nothing while it is null.
		/// </summary>
		private IWorkspace _LayerWksp = null;
		/// <summary>
		/// Analysis edit events saved by BeforeLayerUpdate and put back by AfterLayerUpdate, or by
		/// BeforeLayerUpdate itself when it fails.
		/// </summary>
		private ecv_EditEvents _OldEvents;

		#endregion // Member Variables

		#region Static/Constant Variables

		private const string SCENARIO_FLD					= "SCENARIO";
		/// <summary>
		/// Class extension id given to every class this code creates or makes dynamic;
		/// AddObjectClassExtensions and RemoveObjectClassExtensions compare against it.
		/// </summary>
		public const string CV_CLSID						= "{DA1DCB47-485C-48cd-A6B0-B6A6C115031C}";

		#endregion // Static/Constant Variables

		#region Constructors and Destructor

		/// <summary>
		/// Any error from the COM release is ignored. _Wksp is set to null in every case, so the
		/// finalizer, which checks it, does not run Dispose a second time.
		/// </summary>
		public void Dispose()
		{
			if (_ReleaseWksp)
			{
				try
				{
					Marshal.ReleaseComObject(_Wksp);
				}
				catch (Exception)
				{
				}
			}
			_Wksp = null;
		}

		~AnalysisWorkspace()
		{
			if (_Wksp != null)
				Dispose();
		}
		#endregion // Constructors and Destructor

		#region Static Methods

		/// <summary>
		/// Gets a SQL expression identifying a scenario from the scenario's name
		/// </summary>
		/// <param name="sScenarioName"></param>
		/// <returns></returns>
		static public string GetScenarioDefinition(string sScenarioName)
		{
			// An empty name gives an empty expression. Otherwise quotes are doubled, e.g. "Base"
			// gives SCENARIO='Base' and "O'Hara" gives SCENARIO='O''Hara'. A null name is not
			// equal to "" and concatenates as empty, giving SCENARIO=''.
			if (sScenarioName == "")
				return "";
			else
				return "SCENARIO='" + EscapeSqlLiteral(sScenarioName) + "'";
		}

		static public string ScenarioFieldName
		{
			get
			{
				return SCENARIO_FLD;
			}
		}
		static public IWorkspaceName GetWorkspaceName(IWorkspace workspace)
		{
			// The cast to IDataset throws InvalidCastException for a workspace object that does
			// not implement it.
			return (IWorkspaceName)((IDataset)workspace).FullName;
		}

		/// <summary>
		/// Returns null when GetAOConnectionProperties returns null (empty folder); any other
		/// failure is rethrown as a critical ArcException.
		/// </summary>
		static public IWorkspaceName GetAOWorkspaceName(string sFolder, bool fileGDB)
		{
			try
			{
				IWorkspaceName    wkspName = null;
				IPropertySet      propSet  = GetAOConnectionProperties(sFolder, fileGDB);

				if (propSet == null)
					return null;

				wkspName = new WorkspaceNameClass();
				if (fileGDB)
					wkspName.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory";
				else
					wkspName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory";
				
				wkspName.ConnectionProperties = propSet;
				// PathName is read back from the database path that GetAOConnectionProperties just
				// stored.
				wkspName.PathName = Convert.ToString(propSet.GetProperty("DATABASE"));
			
				return wkspName;

			}
			catch (Exception e)
			{
				throw new ArcException("Error creating analysis workspacename", e, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// The geodatabase file name is fixed, e.g. folder C:\work with fileGDB true gives
		/// C:\work\CVAnalysis.gdb, otherwise C:\work\CVAnalysis.mdb. An empty folder gives null.
		/// </summary>
		static public IPropertySet GetAOConnectionProperties(string sFolder, bool fileGDB)
		{
			if (sFolder == "")
				return null;

			IPropertySet   propSet      = new PropertySetClass();

			if (fileGDB)
				propSet.SetProperty("Database", Path.Combine(sFolder, "CVAnalysis.gdb"));
			else propSet.SetProperty("Database", Path.Combine(sFolder, "CVAnalysis.mdb"));

			return propSet;
		}

		/// <summary>
		/// Creates the personal geodatabase without checking for an existing one, unlike
		/// CreateFileGeodatabase; any failure becomes a critical ArcException.
		/// </summary>
		static public void CreateAccessGeodatabase(string sPath, string sFileNameNoExt)
		{
			PropertySetClass             propSet    = null;
			AccessWorkspaceFactoryClass  accessFact = null;

			propSet = new PropertySetClass();
			propSet.SetProperty("Database", sPath);

			accessFact = new AccessWorkspaceFactoryClass();
			try
			{
				accessFact.Create(sPath, sFileNameNoExt, propSet, 0);
			}
			catch (Exception e)
			{
				throw new ArcException("Cannot create the specified personal geodatabase", e, ecv_ErrorLevel.Critical);
			}
		}

		static public void CreateFileGeodatabase(string sPath, string sFileNameNoExt)
		{
			PropertySetClass			propSet    = null;
			FileGDBWorkspaceFactory		fgdbFact   = null;

			propSet = new PropertySetClass();
			fgdbFact = new FileGDBWorkspaceFactoryClass();
			// If the .gdb opens, it is reused and nothing is created; failing to open it is
			// ignored so that creation goes ahead.
			try
			{
				// First see if it exists already.
				if (fgdbFact.OpenFromFile(Path.Combine(sPath, sFileNameNoExt + ".gdb"), 0) != null)
					return;
			}
			catch (Exception) { }
			try
			{
				fgdbFact.Create(sPath, sFileNameNoExt, propSet, 0);
			}
			catch (Exception e)
			{
				throw new ArcException("Cannot create the specified file geodatabase", e, ecv_ErrorLevel.Critical);
			}
		}

		static public IWorkspaceName GetWorkspaceName(ICVAnalysis analysis)
		{
			return GetWorkspaceName(analysis, false);
		}

		/// <summary>
		/// The Access workspace is chosen only when the analysis uses Access and forceFileGDB is
		/// false; every other case gives the file geodatabase name.
		/// </summary>
		static public IWorkspaceName GetWorkspaceName(ICVAnalysis analysis, bool forceFileGDB)
		{
			IWorkspaceName  wkspName = null;

			if (analysis.UsesAccessGDB && !forceFileGDB)
				wkspName = GetAOWorkspaceName(analysis.Path, false);
			else wkspName = GetAOWorkspaceName(analysis.Path, true);

			return wkspName;
		}
		static public int RemoveObjectClassExtensions(ICVAnalysis analysis)
		{
			return RemoveObjectClassExtensions(analysis, false);
		}
		/// <summary>
		/// Detaches the extension from the class of each analysis layer whose extension matches
		/// CV_CLSID and returns how many were detached. A class that cannot be locked or altered is
		/// skipped silently and not counted.
		/// </summary>
		static public int RemoveObjectClassExtensions(ICVAnalysis analysis, bool incrementProgress)
		{
			int                 retVal = 0;
			ProgressBar         progbar = null;
			bool				showProgBar = false;

			// The bar is advanced once per layer, whether or not that layer's class was changed,
			// and only when asked for and visible.
			if (incrementProgress)
			{
				progbar = ProgressBar.Instance;
				showProgBar = (progbar != null) && progbar.Visible;
			}

			ecv_DocumentEvents   oldEvents  = analysis.ActiveDocumentEvents;
			// Document events are switched off during the schema changes and the previous setting
			// is restored after the loop.
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			UID         uidExt      = new UIDClass();
			uidExt.Value            = CV_CLSID;

			foreach (ICVLayer dlyr in analysis.Layers)
			{
				IObjectClass objCls = ArcHelper.GetArcClassFromLayer(dlyr) as IObjectClass;
				if (objCls != null
					&& objCls.EXTCLSID != null
					&& objCls.EXTCLSID.Compare(uidExt))
				{
					ISchemaLock isl = objCls as ISchemaLock;
					try
					{
						// An exclusive schema lock is needed to alter the extension; the finally
						// block drops back to a shared lock whether or not the change succeeded.
						if (isl != null)
							isl.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
						((IClassSchemaEdit)objCls).AlterClassExtensionCLSID(null, null);
						retVal++;
					}
					catch (Exception)
					{
					}
					finally
					{
						if (isl != null)
							isl.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
						objCls = null;
						isl = null;
					}
				}
				if (showProgBar)
					progbar.Increment();
			}
			analysis.ActiveDocumentEvents = oldEvents;
			return retVal;
		}
		/// <summary>
		/// Attaches the CV_CLSID extension to the class of each dynamic layer, whatever its current
		/// extension, and returns the number of classes changed. A layer without an object class
		/// reaches the catch through the null cast and is skipped.
		/// </summary>
		static public int AddObjectClassExtensions(ICVAnalysis analysis)
		{
			int                 retVal      = 0;
			ecv_DocumentEvents   oldEvents  = analysis.ActiveDocumentEvents;
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			UID         uidExt      = new UIDClass();
			uidExt.Value            = CV_CLSID;

			foreach (ICVLayer dlyr in analysis.Layers.DynamicLayers)
			{
				IObjectClass objCls = ArcHelper.GetArcClassFromLayer(dlyr) as IObjectClass;
				ISchemaLock isl = (ISchemaLock)objCls;
				try
				{
					// Some cases, like adding a layer with a replaced scenario, need this thread to sleep
					// so that the lock can be acquired. The first attempt is still needed, because for
					// newly-created feature layers, the thread sleep alone is not sufficient.
					try
					{
						if (isl != null)
							isl.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
					}
					catch
					{
						// Second attempt after a one-second pause; if it fails as well, the outer
						// catch skips this layer.
						System.Threading.Thread.Sleep(1000);
						isl.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
					}
					((IClassSchemaEdit)objCls).AlterClassExtensionCLSID(uidExt, null);
					retVal++;
					// The continue inside try still runs the finally block, so the lock is always
					// returned to shared.
					continue;
				}
				catch (Exception)
				{
					continue;
				}
				finally
				{
					if (isl != null)
						isl.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
					objCls = null;
					isl = null;
				}
			}
			analysis.ActiveDocumentEvents = oldEvents;
			return retVal;
		}

		#endregion // Static Methods

		#region Workspace Edit Methods

		public bool IsBeingEdited
		{
			get
			{
				// The cast throws if the held workspace does not support editing.
				return ((IWorkspaceEdit)_Wksp).IsBeingEdited();
			}
		}
		public bool HasPendingEdits
		{
			get
			{
				IWorkspaceEdit wkspEdit = (IWorkspaceEdit)_Wksp;
				bool hasEdits = false;
				// HasEdits reports its result through the ref argument rather than a return value.
				wkspEdit.HasEdits(ref hasEdits);
				return hasEdits;
			}
		}
		public bool IsInEditOperation
		{
			get
			{
				return ((IWorkspaceEdit2)_Wksp).IsInEditOperation;
			}
		}
		/// <summary>
		/// Must be called before StartOperation; bWithUndoRedo is passed straight to the workspace.
		/// Failures are rethrown as critical ArcException, as in the other edit wrappers below.
		/// </summary>
		public void StartEditing(bool bWithUndoRedo)
		{
			try
			{
				((IWorkspaceEdit)_Wksp).StartEditing(bWithUndoRedo);
			}
			catch (Exception e)
			{
				throw new ArcException("Error starting edit session on CVA workspace.", e, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// StartOperation must be closed by StopOperation to keep the changes or by AbortOperation
		/// to drop them, both inside an open edit session.
		/// </summary>
		public void StartOperation()
		{
			try
			{
				((IWorkspaceEdit)_Wksp).StartEditOperation();
			}
			catch (Exception e)
			{
				throw new ArcException("Error starting edit operation on CVA workspace.", e, ecv_ErrorLevel.Critical);
			}
		}
		public void StopOperation()
		{
			try
			{
				((IWorkspaceEdit)_Wksp).StopEditOperation();
			}
			catch (Exception e)
			{
				throw new ArcException("Error stopping edit operation on CVA workspace.", e, ecv_ErrorLevel.Critical);
			}
		}
		public void AbortOperation()
		{
			try
			{
				((IWorkspaceEdit)_Wksp).AbortEditOperation();
			}
			catch (Exception e)
			{
				throw new ArcException("Error aborting edit operation on CVA workspace.", e, ecv_ErrorLevel.Critical);
			}
		}
		public void StopEditing(bool bSaveEdits)
		{
			try
			{
				((IWorkspaceEdit)_Wksp).StopEditing(bSaveEdits);
			}
			catch (Exception e)
			{
				throw new ArcException("Error stopping edit session on CVA workspace.", e, ecv_ErrorLevel.Critical);
			}
		}
		/// <summary>
		/// Compacts only when the workspace reports it can; every error, including a workspace that
		/// does not support compacting, is ignored.
		/// </summary>
		public void Compact()
		{
			try
			{
				if (_Wksp != null)
				{
					IDatabaseCompact dbComp = (IDatabaseCompact)_Wksp;
					if (dbComp.CanCompact())
						dbComp.Compact();
				}
			}
			catch { }
		}

		#endregion // Workspace Edit Methods

		#region Public instance methods

		public IWorkspace AOWorkspace
		{
			get
			{
				return this._Wksp;
			}
		}

		/// <summary>
		/// Layers whose source is a dataset name are matched by comparing workspace names; others
		/// are asked whether they lie in _Wksp. A null layer or one that throws
		/// NotImplementedException counts as outside.
		/// </summary>
		public bool InCVWorkspace(IDataLayer2 dlyr)
		{
			try
			{
				if (dlyr == null) return false;
				if (dlyr.DataSourceName is IDatasetName)
					return ArcHelper.WorkspacesEqual(((IDatasetName)dlyr.DataSourceName).WorkspaceName,
                        (IWorkspaceName)((IDataset)_Wksp).FullName);
				else return dlyr.InWorkspace(_Wksp);
			}
			catch (NotImplementedException)
			{
				return false;
			}
			catch (Exception e)
			{
				throw new ArcException("Error checking if CVA workspace contains data layer source.", e, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// A layer counts as dynamic only when its source is in this workspace and its table has a
		/// SCENARIO field; layers that are neither feature layers nor standalone tables keep -1 and
		/// return false.
		/// </summary>
		public bool IsLayerDynamic(IDataLayer dlyr)
		{
			try
			{
				bool bInAnalysis = false;

				if (InCVWorkspace((IDataLayer2)dlyr))
				{
					int intFieldCol = -1;

					if (dlyr is IFeatureLayer)
						intFieldCol = ((IFeatureLayer)dlyr).FeatureClass.FindField(SCENARIO_FLD);
					else if (dlyr is IStandaloneTable)
						intFieldCol = ((IStandaloneTable)dlyr).Table.FindField(SCENARIO_FLD);

					if (intFieldCol != -1)
					{
						bInAnalysis = true;
					}
				}
				return bInAnalysis;
			}
			catch (Exception e)
			{
				throw new ArcException("Error checking if layer is dynamic", e, ecv_ErrorLevel.Critical);
			}
		}


		/// <summary>
		/// Creates a new feature class in the database accessed by this analysis object
		/// </summary>
		/// <param name="FClsName">name of the new feature class</param>
		/// <param name="SpatRef">the spatial reference for the shape field</param>
		/// <returns></returns>
		public IFeatureClass  NewFeatureClass(IFeatureClassName FClsName, ISpatialReference SpatRef, bool addScenarioField)
		{
			// Builds a shape field, OBJECTID and, if asked, SCENARIO, then creates the class with
			// the CV_CLSID extension. If the name had to be validated into another name, the
			// original name is applied as the alias.
			IFeatureWorkspace   aFwkspce     = (IFeatureWorkspace)_Wksp;
			IDatasetName        aDatasetName = (IDatasetName) FClsName;
			WorkspaceNamesChecker checker = null;
			
			try
			{
				checker = new WorkspaceNamesChecker(_Wksp);

				string sModifiedName = null;
				string sOriginalName = null;

				// When validation reports errors the dataset name is replaced by the suggested
				// one, and the original is kept for the alias.
				if (checker.ValidateTableName(aDatasetName.Name, ref sModifiedName).ErrorCount > 0)
				{
					sOriginalName = aDatasetName.Name;
					aDatasetName.Name = sModifiedName;
				}
				IFields aFields = new FieldsClass();
				IFieldsEdit    aFieldsEdit     = (IFieldsEdit)aFields;

				try
				{
					bool badSR = false;

					//Define the GeometryDef
					IGeometryDef    GeoDef     = new GeometryDefClass();
					IGeometryDefEdit   GeoDefEd = (IGeometryDefEdit) GeoDef;

					// Works on a clone so that changing precision and domain below does not alter
					// the caller's spatial reference.
					SpatRef = ((IClone)SpatRef).Clone() as ISpatialReference;
					IGeodatabaseRelease Gdb = (IGeodatabaseRelease)_Wksp;

					double xMin, xMax, yMin, yMax;
					xMin = yMin = xMax = yMax = 0;
					try
					{
						// A spatial reference whose domain cannot be read is flagged, and its
						// domain is then not written back.
						SpatRef.GetDomain(out xMin, out xMax, out yMin, out yMax);
					}
					catch (Exception)
					{
						// There can be a bad SR with funky supporting grids
						badSR = true;
					}

					// Only GDB's with version 2.2 and above use x- and y-min/max for the domain.
					// Earlier GDBs use it as additional precision offsets to store extra
					// significant digits in geometry.
					if (Gdb.MajorVersion > 2 || (Gdb.MajorVersion == 2 && Gdb.MinorVersion >= 2))
						((IControlPrecision2)SpatRef).IsHighPrecision = true;
					else
						((IControlPrecision2)SpatRef).IsHighPrecision = false;
					
					// Writes back the domain that was read before the precision was switched.
					if (!badSR)
						SpatRef.SetDomain(xMin, xMax, yMin, yMax);
                    GeoDefEd.GeometryType	= FClsName.ShapeType;
					// One spatial index grid level of size 0, an average of 10 points per shape,
					// and no M or Z values.
					GeoDefEd.GridCount		= 1;
					GeoDefEd.set_GridSize(0, 0);
					GeoDefEd.AvgNumPoints	= 10;
					GeoDefEd.HasM			= false;
					GeoDefEd.HasZ			= false;
					GeoDefEd.SpatialReference = SpatRef;

					//Create shape field
					IField aField			= new FieldClass();
					IFieldEdit aFieldEd		= (IFieldEdit)aField;
					aFieldEd.Name			= FClsName.ShapeFieldName;
					aFieldEd.Type			= esriFieldType.esriFieldTypeGeometry;
					aFieldEd.GeometryDef	= GeoDef;
                    aFieldsEdit.AddField(aField);

					// Create ObjectID field
					aField					= new FieldClass();
					aFieldEd				= (IFieldEdit)aField;
					aFieldEd.Name			= "OBJECTID";
					aFieldEd.Type			= esriFieldType.esriFieldTypeOID;
					aFieldsEdit.AddField(aField);

					if (addScenarioField)
						aFieldsEdit.AddField(CreateScenarioField());
				}
				catch (Exception e)
				{
					throw new ArcException("Error creating fields", e, ecv_ErrorLevel.Critical);
				} 	

				UID         clsid       = new UIDClass();
				clsid.Value             = CV_CLSID;
					
				// Create the featureclass
				IFeatureClass retval	=  null;

				// Created with no instance CLSID, the CV_CLSID extension and an empty
				// configuration keyword.
				retval = aFwkspce.CreateFeatureClass(aDatasetName.Name, aFields, null,  clsid, FClsName.FeatureType, FClsName.ShapeFieldName, "");

				if (sOriginalName != "")
					AlertAliasName(retval, sOriginalName);

				return retval;
			}
			catch (Exception e)
			{
				throw new ArcException("Can't Create Feature Class", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				// The name checker is disposed however the method ends.
				checker.Dispose();

				checker  = null;
				aFwkspce = null;
			}

		}

		/// <summary>
		/// Create the new table class in the database accessed
		/// by this analysis object
		/// </summary>
		/// <param name="TblName">name of the table in that database</param>
		/// <returns></returns>
		public ITable NewTableClass (ITableName TblName, bool addScenarioField)
		{
			// Same flow as NewFeatureClass without geometry: OBJECTID, an optional SCENARIO,
			// instance class esriGeoDatabase.Object and the CV_CLSID extension.
			IFeatureWorkspace     aFwkspce;
			IDatasetName		  aDatasetName;
			ITable				  aTbl;
			WorkspaceNamesChecker checker = null;

			aFwkspce     = (IFeatureWorkspace)_Wksp;
			aDatasetName = (IDatasetName)TblName;

			try
			{
				checker = new WorkspaceNamesChecker(_Wksp);

				string sModifiedName = null;
				string sOriginalName = null;

				if (checker.ValidateTableName(aDatasetName.Name, ref sModifiedName).ErrorCount > 0)
				{
					sOriginalName = aDatasetName.Name;
					aDatasetName.Name = sModifiedName;
				}
				IFields aFields = new FieldsClass();
				IFieldsEdit aFieldsEdit = (IFieldsEdit)aFields;
				try
				{
					// Create ObjectID field
					IField aField			= new FieldClass();
					IFieldEdit aFieldEd		= (IFieldEdit)aField;
					aFieldEd.Name			= "OBJECTID";
					aFieldEd.Type			= esriFieldType.esriFieldTypeOID;
					aFieldsEdit.AddField(aField);

					if (addScenarioField)
						aFieldsEdit.AddField(CreateScenarioField());
				} 
				catch (Exception e)
				{
					throw new ArcException("Error creating fields", e, ecv_ErrorLevel.Critical);
				}

				UID clsid			= new UIDClass();
					clsid.Value     = CV_CLSID;

				UID intGUID			= new UIDClass();
					intGUID.Value   = "esriGeoDatabase.Object";
				
				// Create the table
				aTbl = aFwkspce.CreateTable(aDatasetName.Name, aFields, intGUID, clsid, "");

				if (sOriginalName != "")
					AlertAliasName(aTbl as IObjectClass, sOriginalName);

				return aTbl;
			}
			catch (Exception e)
			{
				throw new ArcException("Can't Create Table Class", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				checker.Dispose();

				checker       = null;
				aFwkspce      = null;
			}

		}

		/// <summary>
		/// copy the featureclass to a new feature class in our database
		/// </summary>
		/// <param name="FCls">original featureclass</param>
		/// <returns></returns>
		public IFeatureClass TransferFeatureClass(IFeatureClass FCls, ICollection lstScenarios, ref NameValidationErrors NameErrs, IEnvelope aEnvMax)
		{
			return TransferFeatureClass(FCls, lstScenarios, ref NameErrs, aEnvMax, false);
		}

		/// <summary>
		/// A class already in _Wksp is made dynamic in place. Any other class is copied into _Wksp
		/// under a validated name and the copy is made dynamic. Null is returned on cancel or on
		/// one specific converter error. When silent is true no progress dialog is shown.
		/// </summary>
		public IFeatureClass TransferFeatureClass(IFeatureClass FCls,
			ICollection lstScenarios, ref NameValidationErrors NameErrs, IEnvelope aEnvMax, bool silent)
		{
			IDataset						aDataSet			= null;
			IDatasetName					aFeatClassName		= null;
			WorkspaceNamesChecker			checker				= null;

			try
			{
				if (!silent)
				{
					InitProgressDialog("Creating Dynamic Dataset...");
					_ProgressDialog.Description = "Validating Table Name...";
				}
	
				aDataSet = (IDataset)FCls;
				// Compares COM object references to decide whether a copy is needed.
				if (aDataSet.Workspace != _Wksp)
				{
					checker = new WorkspaceNamesChecker(_Wksp);

					string newName = null;
					// Only the validated name is used here; NameErrs reports the field changes
					// below to the caller.
					checker.ValidateTableName(aDataSet.Name, ref newName);

					aFeatClassName = new FeatureClassNameClass();
					aFeatClassName.WorkspaceName = GetWorkspaceName(_Wksp);
					aFeatClassName.Name = newName;

				    if (_ProgressDialog != null) 
						_ProgressDialog.Description = "Validating Fields...";
			    
					// Validate Fields which validates the field (which also validates field alias
					// names
					IFields sourceFields = FCls.Fields;
					IFields flds2 = null;

					NameErrs = checker.ValidateFields(sourceFields, ref flds2);

					// Look for geometry field
					if (_ProgressDialog != null) 
						_ProgressDialog.Description = "Defining Geometry...";
		    
					int i = 0;
					IField geoField = null;
					// Takes the first geometry field of the validated fields as the one to
					// configure.
					for (i=0; i<flds2.FieldCount; i++)
					{
						if (flds2.get_Field(i).Type == esriFieldType.esriFieldTypeGeometry)
						{
							geoField = flds2.get_Field(i);
							break;
						}
					}

					// We need to reset gridsize because of a bug that the toolbox was having
					// with featureclasses with a short extent.
					IGeometryDef geoDef = geoField.GeometryDef;
					IGeometryDefEdit geoDefEdit = (IGeometryDefEdit) geoDef;
					// A single grid level sized from a sample of the source features by
					// DefaultIndexGrid.
					geoDefEdit.GridCount = 1;
					geoDefEdit.set_GridSize(0, DefaultIndexGrid(FCls));

					// We need to reset the domain of the SR, otherwise the toolbox
					// won't use the extent of the original featureclass
					IGeometryDef clsGeoDef = geoField.GeometryDef;
					ISpatialReference clsSpatRef = (ISpatialReference) clsGeoDef.SpatialReference;
					// With no aEnvMax the source spatial reference keeps its own domain.
					if (aEnvMax != null)
						clsSpatRef.SetDomain(aEnvMax.XMin, aEnvMax.XMax, aEnvMax.YMin, aEnvMax.YMax);
					geoDefEdit.SpatialReference = clsSpatRef;

					// Transfer records
					if (_ProgressDialog != null) 
						_ProgressDialog.Description = "Transferring records...";

					IFeatureDataConverter pFDC	= new FeatureDataConverterClass();
						_FDC					=  (FeatureDataConverter)pFDC;
					
					_FProg						=  (IFeatureProgress_Event)pFDC;
            
					IEnumInvalidObject LoadErrs = null;
					
					try
					{
						// Converts with no query filter and no target feature dataset, flushing
						// every 1000 rows.
						LoadErrs = pFDC.ConvertFeatureClass((IFeatureClassName)aDataSet.FullName, null, null, (IFeatureClassName)aFeatClassName, geoDef, flds2, "", 1000, 0);
					}
					catch (COMException e)
					{
						// This one COM error code makes the method return null instead of
						// throwing; any other COM error is rethrown as critical.
						if (e.ErrorCode == -2147220979)
							return null;
						else throw new ArcException("Records Transfer Error", e, ecv_ErrorLevel.Critical);
					}

					// With no cancel tracker (silent mode) the transfer is treated as not
					// cancelled.
					if (_CancelTracker == null || _CancelTracker.Continue())
					{
						string sErrs;
						// Any rejected row fails the whole transfer: the ArcException thrown here
						// reaches the outer catch, which deletes the new class and rethrows as a
						// critical "Dataset Transfer Error".
						if (( sErrs = GetLoadErrors(LoadErrs)) != "")
							throw new ArcException(sErrs, ecv_ErrorLevel.Information);
						else
						{
							// retrieve created feature class and do some manipulation on it
							IFeatureClass pOutFile = ((IFeatureWorkspace)_Wksp).OpenFeatureClass(aFeatClassName.Name);

							if (_ProgressDialog != null) 
								_ProgressDialog.Description = "Adding CV functionality...";
					
							MakeDynamicDataset((ITable)pOutFile, lstScenarios);

							return pOutFile;
						}
					}
					else// The process was canceled
					{
						// On cancel the partly loaded class is deleted before returning null.
						CleanupAborted(aFeatClassName);

						return null;
					}
				}//if created the featureclass
				else
				{// the feature class is already in appropriate workspace

					MakeDynamicDataset((ITable)FCls, lstScenarios);
					return (FCls);
				}
			}
			catch (Exception e)
			{
				// When no target name exists yet, as on the in-place path, CleanupAborted's own
				// catch absorbs the null name.
				CleanupAborted(aFeatClassName);
				throw new ArcException("Dataset Transfer Error", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				if (checker != null)
				{
					checker.Dispose();
					checker = null;
				}

				// Runs on every path; hiding a dialog that was never created is ignored inside
				// TerminateProgressDialog.
				TerminateProgressDialog();

				// release com objects
				_FDC				= null;
			}

		}

		/// <summary>
		/// copy the table to a new table in our database without geometry (for faster load)
		/// </summary>
		/// <param name="aTbl">original table in source workspace</param>
		/// <returns></returns>
		public ITable TransferTableClass(ITable aTbl, ICollection lstScenarios, ref NameValidationErrors aNameErrs)
		{
			return TransferTableClass(aTbl, lstScenarios, ref aNameErrs, false);
		}
		/// <summary>
		/// Table version of TransferFeatureClass: same in-place or copy choice, cancel handling and
		/// cleanup, with no geometry setup.
		/// </summary>
		public ITable TransferTableClass(ITable aTbl, ICollection lstScenarios, ref NameValidationErrors aNameErrs, bool silent)
		{
			IDataset						aDataSet			= null;
			IDatasetName					aTblName			= null;
            WorkspaceNamesChecker			checker				= null;

			try
			{
				if (!silent)
				{
					InitProgressDialog("Creating Dynamic Dataset...");
					_ProgressDialog.Description = "Validating Table Name...";
				}

				aDataSet = (IDataset)aTbl;
				if (aDataSet.Workspace != this._Wksp)
				{
					checker = new WorkspaceNamesChecker(_Wksp);

					string newName = null;
					aNameErrs = checker.ValidateTableName(aDataSet.Name, ref newName);

					aTblName = new TableNameClass();
					aTblName.WorkspaceName = GetWorkspaceName(_Wksp);
					aTblName.Name = newName;

					if (_ProgressDialog != null) 
						_ProgressDialog.Description = "Validating Fields...";
			    
					// Validate Fields which validates the field (which also validates field alias names)
					IFields sourceFields = aTbl.Fields;
					IFields dwFields = null;

					aNameErrs = checker.ValidateFields(sourceFields, ref dwFields);
					// Renamed attributes are reported in a message box, which is shown even when
					// silent is true.
					if (aNameErrs.ErrorCount > 0)
					{
						string slngErrs = aNameErrs.ErrorReport;
						MessageBox.Show(null, "Attribute names will have to be modified.", "Transer Table",
							MessageBoxButtons.OK, MessageBoxIcon.Information,
							MessageBoxDefaultButton.Button1, "Attribute Modifications:" + Environment.NewLine + Environment.NewLine + slngErrs);
					}

					// TransferFeatures
					if (_ProgressDialog != null) 
						_ProgressDialog.Description = "Transferring records...";

					IFeatureDataConverter aFDC		= new FeatureDataConverterClass();
						this._FDC					= (FeatureDataConverter)aFDC;

					IEnumInvalidObject aLoadErrs	= null;

					try
					{
						// Convert data from one folder to other folder
						aLoadErrs = aFDC.ConvertTable((IDatasetName)aDataSet.FullName, null, aTblName, dwFields, "", 1000, 0);
					}					
					catch (COMException e)
					{
						if (e.ErrorCode == -2147220979)
							return null;
						else throw new ArcException("Records Transfer Error", e, ecv_ErrorLevel.Critical);
					}

					// As in the feature class path, no cancel tracker means the transfer
					// continues.
					if ((_CancelTracker == null) || _CancelTracker.Continue())
					{
						string sErrs;
						
						if ((sErrs = GetLoadErrors(aLoadErrs)) != "")
						{
							throw new ArcException(sErrs, ecv_ErrorLevel.Information);
						}
						else
						{
							// retrieve created table
							ITable pOutFile = ((IFeatureWorkspace)_Wksp).OpenTable(aTblName.Name);

							if (_ProgressDialog != null) 
								_ProgressDialog.Description = "Adding CV functionality...";
					
							MakeDynamicDataset(pOutFile, lstScenarios);

							return(pOutFile);
						}
					}
					else // the process was canceled
					{
						CleanupAborted(aTblName);

						return null;
					}
				}
				else
				{// the input table is already in appropriate workspace
					MakeDynamicDataset(aTbl, lstScenarios);
					return (aTbl);
				}
			}
			catch (Exception e)
			{
				CleanupAborted(aTblName);
				throw new ArcException("Data Transfer Error", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				if (checker != null)
				{
					checker.Dispose();
					checker = null;
				}

				TerminateProgressDialog();

				// release com objects
				_FDC = null;
			}
		}

		/// <summary>
		/// Turn a normal featureclass/table into a dynamic dataset for CVA;
		/// must be in workspace of class; creates default record carrying the reference scenario name of all fields values
		/// </summary>
		/// <param name="aTbl">the featureclass/table to be made dynamic</param>
		/// <param name="lstScenarios"></param>
		/// <returns></returns>
		public bool  MakeDynamicDataset (ITable aTbl, ICollection lstScenarios)
		{
			ISchemaLock		 aSchemaLock;

			try
			{
				// Opens the edit session and operation for remote database tables; for other
				// tables it only resets _LayerWksp.
				if (!BeforeLayerUpdate(aTbl))
					return false;
				
				aSchemaLock = aTbl as ISchemaLock;
				if (aSchemaLock != null)
					aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);

				int		intOrigCol	= aTbl.FindField(SCENARIO_FLD);
				// Dropping the field discards any scenario values the table already held.
				if (intOrigCol != -1)
					// delete the scenario field becasue we're going to recreate it
					aTbl.DeleteField(aTbl.Fields.get_Field(intOrigCol));

				aTbl.AddField(CreateScenarioField());

				if (aSchemaLock != null)
					aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);

				// if we have a list of scenarios to add
				if (lstScenarios != null && lstScenarios.Count > 0)
				{
					ICVScenario referenceScenario = null;
					// The reference is whichever scenario the collection enumerates first.
					foreach(ICVScenario scen in lstScenarios)
					{
							referenceScenario = (ICVScenario)scen;
							break;//reference is the first one
					}
					
					//rename the existing reference
                    UpdateScenarioName(aTbl, "is null", referenceScenario.Name);

					// add the new scenarios and base their populations on the reference scenario
					// AddScenario opens its own layer update, so the current one is closed first
					// and opened again afterwards.
					AfterLayerUpdate(aTbl);
					foreach(ICVScenario tempscenario in lstScenarios)
					{
                        // Compared by reference, so only the very object chosen as reference is
                        // skipped.
                        if (tempscenario != referenceScenario)
                            AddScenario(aTbl, tempscenario.Name, referenceScenario.Name);
					}
					if (!BeforeLayerUpdate(aTbl))
						return false;
				}

				// create the CV class extension
				UID uidExt;
				uidExt       = new UIDClass();
				uidExt.Value = CV_CLSID;

				if (aTbl is IClassSchemaEdit)
				{
					IObjectClass objCls = aTbl as IObjectClass;
					// The extension is changed, under an exclusive lock, only when it is absent or
					// differs from CV_CLSID.
					if (objCls.EXTCLSID == null || objCls.EXTCLSID.Value != uidExt.Value)
					{
						if (aSchemaLock != null)
							aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
						((IClassSchemaEdit)aTbl).AlterClassExtensionCLSID(uidExt, null);
						if (aSchemaLock != null)
							aSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
					}
					objCls = null;
				}

				aSchemaLock = null;
				
				AfterLayerUpdate(aTbl);
				System.GC.Collect();
				return true;
			}
			catch (Exception e)
			{
				throw new ArcException("Error: Adding Custom CV functionality to table", e, ecv_ErrorLevel.Critical);
			}
		}
		/// <summary>
		/// Keeps only the rows of scenarioName by deleting every row whose SCENARIO differs.
		/// Returns false for layers that are neither feature layers nor standalone tables, or when
		/// the edit session cannot open; a table without SCENARIO returns true unchanged.
		/// </summary>
		public bool MakeLinkedDataset(IDataLayer dataLyr, string scenarioName)
		{
			int intOrigCol	= -1;

			// Are we working on a class where the scenario name is even recorded?
			ITable aTbl = null;

			if (dataLyr is IFeatureLayer)
				aTbl = ((IFeatureLayer)dataLyr).FeatureClass as ITable;
			else if (dataLyr is IStandaloneTable)
				aTbl = ((IStandaloneTable)dataLyr).Table;

			if (aTbl == null)
				return false;

			try
			{
				intOrigCol = aTbl.FindField(SCENARIO_FLD);
			}
			catch (Exception)
			{
				// A lookup failure is treated like a missing field, so the table is left as it is.
				intOrigCol = -1;
			}

			if (intOrigCol != -1)
			{
				if (!BeforeLayerUpdate(aTbl))
					return false;

				IQueryFilter queryFilter = new QueryFilterClass();
				
				// identifier is different in PGDB/SDE then FGDB. Accomodate.
				string fieldName = SCENARIO_FLD;
				// Wraps the field name in the workspace's identifier delimiters, e.g. a prefix and
				// suffix of " give "SCENARIO".
				ISQLSyntax sqlSyntax = ((IDataset)aTbl).Workspace as ISQLSyntax;
				if (sqlSyntax != null)
				{
					string part = sqlSyntax.GetSpecialCharacter(esriSQLSpecialCharacters.esriSQL_DelimitedIdentifierPrefix);
					if (!string.IsNullOrEmpty(part))
						fieldName = part + fieldName;
					part = sqlSyntax.GetSpecialCharacter(esriSQLSpecialCharacters.esriSQL_DelimitedIdentifierSuffix);
					if (!string.IsNullOrEmpty(part))
						fieldName += part;
				}

				// Under SQL's three-valued logic, rows whose SCENARIO is null do not match <> and
				// are kept.
				queryFilter.WhereClause = fieldName + " <> '" + EscapeSqlLiteral(scenarioName) + "'";
				
				aTbl.DeleteSearchedRows(queryFilter);

				AfterLayerUpdate(aTbl);
				queryFilter = null;				
				return true;
			}
			return true;
		}
		#endregion // Public instance methods

		#region Public static methods

		/// <summary>
		/// Updates the Scenario name in all dynamic classes in this workspace.
		/// </summary>
		/// <param name="sOldName"></param>
		/// <param name="sNewName"></param>
		public void UpdateScenarioName(string sOldName, string sNewName)
		{
			// Renames the scenario in every registered class of the workspace, including classes
			// inside feature datasets; classes without a SCENARIO field are skipped by the
			// per-table method.
			IDataset			wksDataSet			= null;
			ISet				rdcSet				= null;
			ITable				aTbl;
			
			try
			{
				InitProgressDialog("Updating Scenario Name...");

				wksDataSet = (IDataset) this.AOWorkspace;
                ESRI.ArcGIS.esriSystem.ISet rdc = new SetClass();
                ListRegDataClasses(wksDataSet, ref rdc);

				rdcSet = (ISet) rdc;
				rdcSet.Reset();
				if (rdcSet.Count > 0)
				{
					aTbl = (ITable)rdcSet.Next();
					while (aTbl != null)
					{
						UpdateScenarioName(aTbl, sOldName, sNewName);
						aTbl = (ITable)rdcSet.Next();
					}
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Error updating scenario name in all classes.", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				TerminateProgressDialog();
				wksDataSet = null;
			}
		}
		/// <summary>
		/// Copies the template scenario's rows only in layers that are valid, dynamic and not
		/// linked; a layer object for the template that is not an ITable is skipped.
		/// </summary>
		public void AddScenario(ICVAnalysis analysis, string sNewScenarioName, string sTemplateScenarioName)
		{
			object obj = null;
			try
			{
				InitProgressDialog("Adding Scenario...");

				foreach(ICVLayer lyr in analysis.Layers)
				{
					if (lyr.IsValid && lyr.IsDynamic && !lyr.IsLinked)
					{
						obj = lyr.GetArcLayer(sTemplateScenarioName);
						if (obj is ITable)
							AddScenario((ITable)obj, sNewScenarioName, sTemplateScenarioName);
					}
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Error adding scenario to all classes.", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				TerminateProgressDialog();
			}
		}
		/// <summary>
		/// Removes the scenario's rows from every registered class in the workspace, walking it the
		/// same way as UpdateScenarioName.
		/// </summary>
		public void DeleteScenario(string sScenarioName)
		{
			IDataset			wksDataSet			= null;
			ISet				rdcSet				= null;
			ITable				aTbl;
			
			try
			{
				InitProgressDialog("Deleting Scenario...");

				wksDataSet = (IDataset) this.AOWorkspace;
                ESRI.ArcGIS.esriSystem.ISet rdc = new SetClass();
                ListRegDataClasses(wksDataSet, ref rdc);

				rdcSet = (ISet) rdc;
				rdcSet.Reset();
				if (rdcSet.Count > 0)
				{
					aTbl = (ITable)rdcSet.Next();
					while (aTbl != null)
					{
						DeleteScenario(aTbl, sScenarioName);
						aTbl = (ITable)rdcSet.Next();
					}
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Error deleting scenario from all classes.", e, ecv_ErrorLevel.Critical);
			}
			finally
			{
				TerminateProgressDialog();
				wksDataSet = null;
			}
		}
		#endregion // Public static methods
		
		#region Private methods
		/// <summary>
		/// Only remote database tables are prepared. Analysis edit events are switched off, an edit
		/// session without undo is opened if none is running, and an edit operation is started. If
		/// the session cannot open, a message is shown, the events are restored and false is
		/// returned.
		/// </summary>
		private bool BeforeLayerUpdate(ITable table)
		{
			// Cleared first so that a later AfterLayerUpdate does nothing for local tables.
			_LayerWksp = null;
			
			if (IsSDELayer(table))
			{
				IDataset aDataSet				= null;
				IWorkspaceEdit aWkspEdit		= null;

				aDataSet = (IDataset)table;
				_LayerWksp = aDataSet.Workspace;

				_OldEvents = _Analysis.ActiveEditEvents;
				_Analysis.ActiveEditEvents = ecv_EditEvents.None;

				aWkspEdit = (IWorkspaceEdit)_LayerWksp;
				if (aWkspEdit.IsBeingEdited())
					_StopEditAfterUpdate = false;
				else
				{
					
					try
					{
						aWkspEdit.StartEditing(false);
					}
					catch(Exception)
					{
						MessageBox.ShowRes(null, "msg_EditSDELayerError", "title_MakeLayerDynamic",
							MessageBoxButtons.OK, MessageBoxIcon.Error,
							MessageBoxDefaultButton.Button1, null, 400, true);
						_Analysis.ActiveEditEvents = _OldEvents;
						return false;
					}
					_StopEditAfterUpdate = true;
				}
				aWkspEdit.StartEditOperation();
				return true;
			}
			return true;
		}
		
		/// <summary>
		/// Stops the operation and, only if BeforeLayerUpdate opened the session, stops it with
		/// saving. The finally block restores edit events and clears _LayerWksp even when stopping
		/// fails.
		/// </summary>
		private void AfterLayerUpdate(ITable table)
		{
			if (_LayerWksp != null)
			{	
				try
				{
					IWorkspaceEdit aWkspEdit = (IWorkspaceEdit)_LayerWksp;
					aWkspEdit.StopEditOperation();
					if (_StopEditAfterUpdate)
						aWkspEdit.StopEditing(true);
				}
				catch (Exception e)
				{
					throw e;
				}
				finally
				{
					_Analysis.ActiveEditEvents = _OldEvents;
					_LayerWksp = null;
				}
			}
		}

		private IEditor GetEditorExtension()
		{
			UID      aUID = null;

			aUID = new UIDClass();
			aUID.Value = "esriEditor.Editor";
			// Looks up the Editor extension through the application that owns the analysis
			// document.
			return (IEditor)((IApplication)_Analysis.Document.Document.Parent).FindExtensionByCLSID(aUID);
		}

		private bool IsSDELayer(ITable table)
		{
			// Tables in remote database workspaces are the ones treated as SDE layers.
			return ((IDataset)table).Workspace.Type == esriWorkspaceType.esriRemoteDatabaseWorkspace;
		}

		/// <summary>
		/// Recurses into feature datasets and adds object classes with an ObjectClassID other than
		/// -1 to setDS.
		/// </summary>
		public void ListRegDataClasses(IDataset ds, ref ISet setDS)
		{
			try
			{
				IEnumDataset		EnumDs				= null;

				EnumDs = ds.Subsets;
				EnumDs.Reset();

				IDataset aDataSet = null;

				aDataSet = EnumDs.Next();
				while (aDataSet != null)
				{
					if (aDataSet is IFeatureDataset)
					{
						ListRegDataClasses(aDataSet, ref setDS);
					}
					else if (aDataSet is IObjectClass && ((IObjectClass)aDataSet).ObjectClassID != -1)
					{					
						// don't add versioned views or versioned tables
						setDS.Add(aDataSet);
					}
					aDataSet = EnumDs.Next();
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error listing registerd data classes.", e, ecv_ErrorLevel.Critical);
			}
		}

		/// <summary>
		/// Rewrites SCENARIO with a SQL UPDATE, e.g. old "A", new "B" gives UPDATE &lt;table&gt;
		/// SET SCENARIO='B' WHERE SCENARIO='A'. An old name equal to "is null" in any letter case
		/// is placed unquoted, giving WHERE SCENARIO is null. Tables without the field are left
		/// alone.
		/// </summary>
		public static void UpdateScenarioName(ITable aTbl, string sOldName, string sNewName)
		{
			int intFldCol = -1;
			try
			{
				intFldCol = aTbl.FindField(SCENARIO_FLD);
			}
			catch (Exception e)
			{
				throw new ArcException("Can't find Scenario Field", e, ecv_ErrorLevel.Critical);
			}

			if (intFldCol != -1)
			{
				try
				{
					string sWhereClause;
					string sSQL;
					IWorkspace wksp;

					wksp = ((IDataset)aTbl).Workspace;

					if (sOldName.ToLower() == "is null")
						sWhereClause = SCENARIO_FLD + " " + sOldName;
					else
						sWhereClause = SCENARIO_FLD + "='" + EscapeSqlLiteral(sOldName) + "'";

					sSQL = "UPDATE " + ((IDataset)aTbl).BrowseName + " SET " + SCENARIO_FLD + "='" + EscapeSqlLiteral(sNewName) + "' WHERE " + sWhereClause;
					// The statement is tried with the browse name first and retried with the
					// dataset name if that fails; a second failure is rethrown as critical.
					try
					{
						wksp.ExecuteSQL(sSQL);
					}
					catch (Exception)
					{
						sSQL = "UPDATE " + ((IDataset)aTbl).Name + " SET " + SCENARIO_FLD + "='" + EscapeSqlLiteral(sNewName) + "' WHERE " + sWhereClause;
						wksp.ExecuteSQL(sSQL);
					}

				}
				catch (Exception e)
				{
					throw new ArcException("Error updating scenario name for class: " + ArcHelper.GetObjName(aTbl) + ".", e, ecv_ErrorLevel.Critical);
				}
			}
		}

		/// <summary>
		/// Inserts a copy of each row of the template scenario with SCENARIO set to the new name.
		/// Returns false when the table has no SCENARIO field or the remote edit session cannot
		/// open.
		/// </summary>
		private bool AddScenario(ITable aTbl, string sScenarioName, string sTemplateScenarioName)
		{
			int intFldCol = -1;
			try
			{
				intFldCol = aTbl.FindField(SCENARIO_FLD);
			}
			catch (Exception e)
			{
				throw new ArcException("Can't find Scenario Field", e, ecv_ErrorLevel.Critical);
			}

			if (intFldCol != -1)
			{
				ICursor aDest		= null;
				ICursor aOrigin		= null;
				int intRow			= 0;

				try
				{
					if (!BeforeLayerUpdate(aTbl))
						return false;

					GetEditorExtension();
					
					// A buffered insert cursor; Flush below writes the remaining rows before the
					// edit operation is closed.
					aDest = aTbl.Insert(true);
					IQueryFilter aQryFltr		= new QueryFilterClass();
					aQryFltr.WhereClause		= SCENARIO_FLD + "='" + EscapeSqlLiteral(sTemplateScenarioName) + "'";
					aOrigin						= aTbl.Search(aQryFltr, false);
					IRow aFrmRow				= aOrigin.NextRow();
					
					while (aFrmRow != null)
					{
						IRowBuffer aRowBuf			= aTbl .CreateRowBuffer ();
						for (int i = 0; i<aFrmRow.Fields.FieldCount; i++)
						{
							IField aField				= null;
							aField						= aFrmRow.Fields.get_Field(i);
							
							// OID and non-editable fields are left for the geodatabase to fill.
							if (aField.Type != esriFieldType.esriFieldTypeOID && aField.Editable == true)
							{
								aRowBuf.set_Value(i, aFrmRow.get_Value(i));
							}
						}
						// Set after the copy so it replaces the template's scenario name.
						aRowBuf.set_Value(intFldCol, sScenarioName);
						aDest.InsertRow(aRowBuf);
						intRow++;

						try
						{
							// An error while fetching the next row ends the copy quietly instead
							// of failing it.
							aFrmRow = aOrigin.NextRow();
						}
						catch (Exception)
						{
							aFrmRow = null;
						}
					}
					aDest.Flush();
					AfterLayerUpdate(aTbl);
					return true;
				}
				catch (Exception e)
				{
					// Closes any open edit operation, ignoring errors, before rethrowing.
					try {AfterLayerUpdate(aTbl);} catch {}
					throw new ArcException("Error adding new scenario records to class: " + ArcHelper.GetObjName(aTbl) + ".", e, ecv_ErrorLevel.Critical);
				}
				finally
				{
					if (aDest != null)
					{
						Marshal.ReleaseComObject(aDest);
						aDest = null;
					}
					if (aOrigin != null)
					{
						Marshal.ReleaseComObject(aOrigin);
						aDest = null;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Collects every row of the scenario into a set and deletes them all in one DeleteSet call
		/// made through the first row.
		/// </summary>
		private void DeleteScenario(ITable aTbl, string sScenarioName)
		{
			int intFldCol = -1;
			try
			{
				intFldCol = aTbl.FindField(SCENARIO_FLD);
			}
			catch (Exception e)
			{
				throw new ArcException("Can't find Scenario Field", e, ecv_ErrorLevel.Critical);
			}

			if (intFldCol != -1)
			{
				ICursor aDest		= null;

				try
				{
					IQueryFilter	aQryFltr		= new QueryFilterClass();
					aQryFltr.WhereClause			= SCENARIO_FLD + "='" + EscapeSqlLiteral(sScenarioName) + "'";
					// A non-recycling cursor is needed so each row kept in the set stays a
					// separate object.
					aDest							= aTbl.Search(aQryFltr, false);
					IRow			aDestRow		= aDest.NextRow();
					ISet			aDestSet		= new SetClass();

					while (aDestRow != null)
					{
						aDestSet.Add(aDestRow);
						aDestRow = aDest.NextRow();
					}
					
					aDestSet.Reset();
					if (aDestSet.Count > 0)
						((IRowEdit)aDestSet.Next()).DeleteSet(aDestSet);
				}
				catch (Exception e)
				{
					throw new ArcException("Error deleting scenario records from class: " + ArcHelper.GetObjName(aTbl) + ".", e, ecv_ErrorLevel.Critical);
				}
				finally
				{
					if (aDest != null)
					{
						Marshal.ReleaseComObject(aDest);
						aDest = null;
					}
				}
			}
		} 

		/// <summary>
		/// String field named SCENARIO with no length set, so the field's default length applies.
		/// </summary>
		private static IField CreateScenarioField()
		{
			IField		aField	= null;
			IFieldEdit	aFldEd	= null;

			try
			{
				aField			= new FieldClass();
				aFldEd			= (IFieldEdit)aField;
				aFldEd.Name		= SCENARIO_FLD;
				aFldEd.Type		= esriFieldType.esriFieldTypeString;

				return(aField);
			}
			catch (Exception)
			{
				throw new ArcException("Can't create default CV field for featureclass.", ecv_ErrorLevel.Information);
			}
		}

		/// <summary>
		/// Doubles single quotes so a name can sit inside a SQL string literal, e.g. O'Hara becomes
		/// O''Hara; null stays null.
		/// </summary>
		private static string EscapeSqlLiteral(string sValue)
		{
			return sValue == null ? null : sValue.Replace("'", "''");
		}

		/// <summary>
		/// Estimates a spatial index grid size from up to 1000 sampled features. Fewer than two
		/// features give 1000, and point or multipoint classes use DefaultIndexGridPoint. Tracks
		/// the longest extent side g, the shortest side c and a running sum cmp of short/long side
		/// ratios, which starts at 1.
		/// </summary>
		private double DefaultIndexGrid(IFeatureClass InFC)
		{
			int shapeCt		= 0;
			int intIndxOrd	= 0;
			int intSub		= 0;
			int intI		= 0;
			int intMaxIter	= 0;
			string strIDs	= null;
			string sFldNm	= null;
			double g		= 0;
			double c		= 1e12;
			double cmp		= 1;
			IFeature pFeature = null;
			IFeatureCursor aFeatCrsr = null;
			IEnvelope pEnevelope = null;
			IQueryFilter pQFilter = null;

			Microsoft.VisualBasic.Collection colIDs = new Microsoft.VisualBasic.Collection();
			const int DefaultIndexes = 1000;

			shapeCt = InFC.FeatureCount(null) - 1;
			if (shapeCt <= 0)
				return DefaultIndexes;

			if (InFC.ShapeType == esriGeometryType.esriGeometryMultipoint || InFC.ShapeType == esriGeometryType.esriGeometryPoint)
				return DefaultIndexGridPoint(InFC);

			// a few n to pick
			intIndxOrd = shapeCt;
			if (intIndxOrd > DefaultIndexes)
				intIndxOrd = DefaultIndexes;

			// assemble OIDs of sample for index querying
			sFldNm = InFC.OIDFieldName;
			// Integer step through the OIDs, e.g. 2501 features give shapeCt 2500, step 2500/1000
			// = 2, and 1250 ids (1, 3, ..., 2499). OIDs that do not exist match no feature.
			for (intSub = 1; intSub <= shapeCt; intSub += System.Convert.ToInt32(shapeCt / intIndxOrd))
				colIDs.Add(intSub);

			// assemble the longest cell size
			for (intSub = 0; intSub < colIDs.Count; intSub += 250)
			{
				// Queries the sampled ids in batches of up to 250 in an IN list; the collection is
				// 1-based, hence intSub + intI with intI starting at 1.
				intMaxIter = System.Math.Min(colIDs.Count - intSub, 250);
				strIDs = sFldNm + " IN(";
				for (intI = 1; intI <= intMaxIter; intI++)
					strIDs = strIDs + System.Convert.ToString(colIDs[intSub + intI]) + ",";
				strIDs = strIDs.Substring(0, strIDs.Length - 1) + ")";

				pQFilter = new QueryFilterClass();
				pQFilter.WhereClause = strIDs;
				aFeatCrsr = InFC.Search(pQFilter, true);

				pFeature = aFeatCrsr.NextFeature();
				while (pFeature != null)
				{
					// access the feature extent directly
                    pEnevelope = pFeature.Extent;
					if (!pEnevelope.IsEmpty)
					{
						g = System.Math.Max(g, System.Math.Max(pEnevelope.Width, pEnevelope.Height)); // longest  "max"
						c = System.Math.Min(c, System.Math.Min(pEnevelope.Width, pEnevelope.Height)); // shortest "min"
						// Once a zero-length side has been seen, c stays 0, so each later feature
						// adds only 0.0001 to cmp.
						if (c != 0)
							cmp = cmp + (System.Math.Min(pEnevelope.Width, pEnevelope.Height) / System.Math.Max(pEnevelope.Width, pEnevelope.Height));
						else
							cmp = cmp + 0.0001;
					}
					pFeature = aFeatCrsr.NextFeature();
				}
			}

			// An average ratio above 0.5 picks the midpoint of the shortest and longest sides,
			// e.g. cmp 700 over 1000 samples with c = 50 and g = 200 gives 125; otherwise half the
			// longest side.
			if (cmp / intIndxOrd > 0.5)
			{
				return (c + (g - c) / 2)  * 1.0; 
			}
			else
			{
				return (g / 2.0) * 1.0;
			}
		}
		/// <summary>
		/// Uses the side of a square holding one point on average, e.g. a 1000 by 400 extent with
		/// 250 points gives sqrt(400000/250) = 40. An empty extent or no points gives 1000.
		/// </summary>
		private double DefaultIndexGridPoint(IFeatureClass InFC)
		{
			double dbGrid= 0;
			IGeoDataset geoDS = (IGeoDataset)InFC;
			IEnvelope pEnevelope = null;
			pEnevelope = geoDS.Extent;
			int intCount = 0;
			intCount = InFC.FeatureCount(null);

			if (intCount == 0 | pEnevelope.IsEmpty)
				dbGrid = 1000;
			else
				dbGrid = System.Math.Sqrt(pEnevelope.Height * pEnevelope.Width / intCount);

			pEnevelope = null;
			return dbGrid;
		}
		/// <summary>
		/// Returns "" when nothing was rejected; otherwise a "Rejected Features:" header followed
		/// by one line per object, giving its id, a tab and the error description.
		/// </summary>
		private string GetLoadErrors(IEnumInvalidObject LoadErrs)
		{
			string strErrs = "";
			LoadErrs.Reset();
			IInvalidObjectInfo anErr = LoadErrs.Next();

			if (anErr != null)
			{
				strErrs = "Rejected Features:";
				while (anErr != null)
				{
					strErrs = strErrs + Environment.NewLine + anErr.InvalidObjectID.ToString() + "\t" + anErr.ErrorDescription;
					anErr = LoadErrs.Next();
				}
			}
			return strErrs;
		}
		/// <summary>
		/// Creates a fresh cancel tracker and progress dialog with cancelling turned off and shows
		/// it; TerminateProgressDialog must follow.
		/// </summary>
		private void InitProgressDialog(string sTitle)
		{
			ProgressDialogFactory facty = null;

			try
			{
				_CancelTracker				=  new CancelTrackerClass();
				facty						=  new ProgressDialogFactoryClass();
				_StepProgressor				=  facty.Create(_CancelTracker, 0);
				_StepProgressor.Hide();

				_ProgressDialog				=  (IProgressDialog2)_StepProgressor;
				_ProgressDialog.CancelEnabled = false;
				_ProgressDialog.Title		 = sTitle;
				_ProgressDialog.ShowDialog();

			}
			catch (Exception e)
			{
				throw new ArcException("Error: setting up Progress Dialog", e, ecv_ErrorLevel.Critical);
			}
		}
		/// <summary>
		/// Errors while hiding are ignored. Clearing _CancelTracker makes later transfer checks
		/// treat the work as not cancelled.
		/// </summary>
		private void TerminateProgressDialog()
		{
			try
			{
				_ProgressDialog.HideDialog();
			}
			catch { }
			_CancelTracker = null;
			_StepProgressor = null;
			_ProgressDialog = null;
		}
		/// <summary>
		/// Deletes the target dataset if a table of that name exists and can be deleted; every
		/// error, including a null name, is ignored.
		/// </summary>
		private void CleanupAborted(IDatasetName aDatasetName)
		{
			try
			{
				IWorkspace2 aWkspace2 = (IWorkspace2)_Wksp;
				if (aWkspace2.get_NameExists(esriDatasetType.esriDTTable, aDatasetName.Name))
				{
					IDataset aDataset = (IDataset)((IName)aDatasetName).Open();
					if (aDataset.CanDelete())
						aDataset.Delete();
				}
			}
			catch (Exception )
			{
			}
		}
		/// <summary>
		/// Returns true only if the alias was applied; any failure is swallowed.
		/// </summary>
		private bool AlertAliasName(IObjectClass aCls, string sAliasName)
		{
			bool blnSuccess = false;
			try
			{
				((IClassSchemaEdit)aCls).AlterAliasName(sAliasName);
				blnSuccess = true;
			}
			catch (Exception )
			{
			}
			return blnSuccess;
		}
		/// <summary>
		/// Adds _intStep to the loaded count and, when a progressor exists, steps it and shows the
		/// count as "loaded of max".
		/// </summary>
		private void FDC_Step()
		{
			_intFeaturesLoaded = _intFeaturesLoaded + _intStep;
			if (_StepProgressor != null)
			{
				 _StepProgressor.Step();
				_StepProgressor.Message = _intFeaturesLoaded.ToString() + " of " + _intMaxFeatures.ToString();
			}
		}
		#endregion // Private methods
	}
}
