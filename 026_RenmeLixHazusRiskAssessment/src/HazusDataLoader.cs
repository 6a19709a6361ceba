/*
 * Reads an embedded XML mapping that ties each analysis dataset to a geodatabase layer source, an
 * optional feature source and a list of SQL sources, then uses those maps to create analysis
 * datasets, copy source features into them and fill their rows from SQL Server queries. The
 * constructor parses the mapping once into _dsMaps and _baseSqlSrcList, and every public method
 * then finds its DatasetMap by dataset name or ID. LoadSQLData builds one query per target row and
 * SQL source through BuildSQLCommand, which may create or alter views first. Field-index maps for
 * each view are cached for the length of a call. The SQL Server connection in _hazusSQL is shared
 * by all queries and is closed by Dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Collections;
using System.Xml;
using System.Data.SqlClient;
using System.Data;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;

using RenmeLix.Analysis;
using RenmeLix.ProgressMonitor;
using RenmeLix.Utility;

using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ADF;
using System.Windows.Forms;

namespace RenmeLix.HazusRiskAssessment {
	/// <summary>
	/// Holds the parsed dataset mappings and the SQL connection for one analysis; callers should
	/// Dispose it so the shared connection is closed.
	/// </summary>
	public class HazusDataLoader: IDisposable {
		/// <summary>
		/// Resource name passed to RAResourceLoader.GetStream when the mapping is read.
		/// </summary>
		internal const string DATA_MAPPING_FILENAME = @"resources.RiskAssessmentDataMapping.xml";
		
		private RenmeLix.Analysis.ICVAnalysis _analysis;
		
		/// <summary>
		/// One entry per DataMapping element, in document order; name and ID lookups return the
		/// first match.
		/// </summary>
		private List<DatasetMap> _dsMaps;
		/// <summary>
		/// Named SQL views that other sources list as ChildViews; GeneratePrecedentViews looks them
		/// up here by name.
		/// </summary>
		private DatasetMap.SQLSourceCollection _baseSqlSrcList;
		private HazusSQLServer _hazusSQL;
		
		/// <summary>
		/// Candidate return-period column names, tried in this order by BuildSQLCommand; the first
		/// one found in the query text, and not used as an alias, gets a filter added.
		/// </summary>
		internal string[] SQL_RETURN_PERIOD_FIELDS = new string[] {"ReturnPeriod", "Return_Period", 
							"ReturnPeriodId", "fl_ReturnPeriod"};

		/// <summary>
		/// _analysis must be assigned before ReadDSMapInfo runs, because ReadGDBSource reads
		/// _analysis.UsesAccessGDB while the mapping is parsed.
		/// </summary>
		public HazusDataLoader(RenmeLix.Analysis.ICVAnalysis analysis, HazusSQLServer hazusSQL) {
			_hazusSQL = hazusSQL;
			_analysis = analysis;
			ReadDSMapInfo();
		}
		
		#region Dataset/Data store mapping file functions
		
		/// <summary>
		/// Parses the first DataMappings element into DatasetMap objects and the first BaseSQLViews
		/// element into the base view list. Any exception is swallowed. _dsMaps then keeps the maps
		/// added before the failure, and _baseSqlSrcList stays null if the failure comes before it
		/// is created.
		/// </summary>
		private void ReadDSMapInfo() {
			Stream infoStream = RAResourceLoader.GetStream(DATA_MAPPING_FILENAME);
			System.Xml.XmlDocument xDoc = new XmlDocument();
			xDoc.Load(infoStream);
			infoStream.Close();
		
			_dsMaps = new List<DatasetMap>();
			
			string haz;

			XmlNodeList dataMappingNodes = xDoc.GetElementsByTagName("DataMappings");
			try {
				DatasetMap dsTypeMap;
				string id = "";
				XmlNode srcNode;
				DatasetMap.GDBSource gdbSrc;
				DatasetMap.SQLSource sqlSrcItem;
	
				foreach (XmlNode dsTypeNode in dataMappingNodes.Item(0).ChildNodes) {
					if (dsTypeNode.Name == "DataMapping") {
						dsTypeMap = new DatasetMap();

						// cvDatasetId, cvDatasetName, HazardType and HazusSources are required: if
						// one is missing, a NullReferenceException ends parsing for this and every
						// later mapping.
						id = dsTypeNode.Attributes["cvDatasetId"].Value;
						dsTypeMap.SetDatasetID(id);
						dsTypeMap.Name = dsTypeNode.Attributes["cvDatasetName"].Value;

						haz = dsTypeNode.SelectSingleNode("HazardType").InnerText;
						dsTypeMap.SetHazardType(haz);

						srcNode = dsTypeNode.SelectSingleNode("LayerSource");
						gdbSrc = ReadGDBSource(srcNode);
						if (gdbSrc != null) {
							dsTypeMap.SetLayerGDBSource(gdbSrc);
						}

						// The field maps are read only when a FeatureSource exists, so srcNode is
						// known to be non-null here.
						srcNode = dsTypeNode.SelectSingleNode("FeatureSource");
						gdbSrc = ReadGDBSource(srcNode);
						if (gdbSrc != null) {
							dsTypeMap.SetFeatureGDBSource(gdbSrc);
							// add mapping for predefined source fields
							List<DatasetMap.FieldMap> fieldMaps = ReadFieldMaps(srcNode.SelectSingleNode("FieldMappings"));
							dsTypeMap.FeatureGDBSource.FieldMaps.AddRange(fieldMaps);
						}

						srcNode = dsTypeNode.SelectSingleNode("HazusSources");
						foreach (XmlNode sqlSrcNode in srcNode.ChildNodes) {
							sqlSrcItem = ReadSQLSourceItem(sqlSrcNode);
							// Non-SourceInfo children, such as XML comments, come back as null and
							// are skipped.
							if (sqlSrcItem != null)
								dsTypeMap.SQLSourceList.Add(sqlSrcItem);
						}
						_dsMaps.Add(dsTypeMap);
					}
				}
				_baseSqlSrcList = new DatasetMap.SQLSourceCollection();
				dataMappingNodes = xDoc.GetElementsByTagName("BaseSQLViews");
				DatasetMap.SQLSource sqlBaseVw;
				
				foreach (XmlNode sqlSrcNode in dataMappingNodes.Item(0).ChildNodes) {
					if (sqlSrcNode.Name == "SourceInfo") {
						// The Name check above ensures ReadSQLSourceItem returns an object rather
						// than null.
						sqlBaseVw = HazusDataLoader.ReadSQLSourceItem(sqlSrcNode);
						_baseSqlSrcList.Add(sqlBaseVw);
					}
				}
			} catch (Exception) {
			} finally {
				xDoc = null;
			}
		}
		
		/// <summary>
		/// Turns each FieldMap element into a source/target pair. A missing SourceColumn or
		/// TargetColumn leaves that side as "", and a null node yields an empty list.
		/// </summary>
		private static List<DatasetMap.FieldMap> ReadFieldMaps(XmlNode fieldMappingsNode) {
			List<DatasetMap.FieldMap> fieldMapList = new List<DatasetMap.FieldMap>();

			string sourceCol = "", targetCol = "";
			if (fieldMappingsNode != null) {
				foreach (XmlNode fieldMapNode in fieldMappingsNode.ChildNodes) {
					if (fieldMapNode.Name == "FieldMap") {
						// The values are reset for each FieldMap so one element's columns do not
						// carry into the next.
						sourceCol = ""; targetCol = "";
						foreach (XmlNode fieldNode in fieldMapNode.ChildNodes) {
							switch (fieldNode.Name) {
								case "SourceColumn":
									sourceCol = fieldNode.InnerText;
									break;
								case "TargetColumn":
									targetCol = fieldNode.InnerText;
									break;
							}
						}
						fieldMapList.Add(new DatasetMap.FieldMap(sourceCol, targetCol));
					}
				}
			}
			return fieldMapList;
		}
		
		/// <summary>
		/// Builds a GDBSource from the gdbName and table attributes, or returns null when the
		/// element is absent. The logical name "CVAnalysis" (any case) becomes CVAnalysis.mdb or
		/// CVAnalysis.gdb, depending on the analysis workspace type. Enum.Parse ignores case but
		/// throws on text that names no enum member.
		/// </summary>
		private DatasetMap.GDBSource ReadGDBSource(XmlNode srcNode) {
			if (srcNode == null) return null;
			
			string gdbName = srcNode.Attributes["gdbName"].Value;
			string tableName = srcNode.Attributes["table"].Value;
			if (string.Compare(gdbName, "CVAnalysis", true) == 0) {
				if (_analysis.UsesAccessGDB) {
					gdbName = @"CVAnalysis.mdb";
				} else {
					gdbName = @"CVAnalysis.gdb";
				}
			}
			DatasetMap.GDBSource gdbSrc = new DatasetMap.GDBSource(gdbName, tableName);
			XmlNode fldNode = srcNode.SelectSingleNode("IDField");
			if (fldNode != null) {
				gdbSrc.IDField = fldNode.Attributes["name"].Value;
				gdbSrc.IDFieldType = (ecv_RAIdFieldType)Enum.Parse(typeof(ecv_RAIdFieldType), fldNode.Attributes["type"].Value, true);
			}
			fldNode = srcNode.SelectSingleNode("BoundaryField");
			if (fldNode != null) {
				gdbSrc.BoundaryField = fldNode.Attributes["name"].Value;
				gdbSrc.BoundaryType = (ecv_RABoundaryType)Enum.Parse(typeof(ecv_RABoundaryType), fldNode.Attributes["type"].Value, true);
			} else {
				// An empty BoundaryField is what HasFeatureSourceBoundary tests for, and it makes
				// FindField return -1 in LoadFeatureData, so every row is copied.
				gdbSrc.BoundaryField = "";
			}
			return gdbSrc;
		}
		
		/// <summary>
		/// Reads one SourceInfo element into an SQLSource. The createView attribute must parse with
		/// Convert.ToBoolean ("true" or "false" in any case), or a FormatException is thrown. If a
		/// child element appears twice, the last one wins.
		/// </summary>
		private static DatasetMap.SQLSource ReadSQLSourceItem(XmlNode srcNode) {
			DatasetMap.SQLSource sqlItem;
			
			if (srcNode == null || srcNode.Name != "SourceInfo") return null;

			string name, haz, sql, fieldName, fieldType;
			const int sqlItemIndex = -1;

			name = srcNode.Attributes["name"].Value;
			bool createView = Convert.ToBoolean(srcNode.Attributes["createView"].Value);
			sql = "";
			haz = "";
			
			XmlNode childViewsNode = null;

			fieldName = "";
			fieldType = "";
			
			foreach (XmlNode node in srcNode.ChildNodes) {
				switch (node.Name) {
					case "HazardType":
						haz = node.InnerText;
						break;
					case "IDField":
						fieldName = node.Attributes["name"].Value;
						fieldType = node.Attributes["type"].Value;
						break;
					case "SQLString":
						sql = node.InnerText;
						break;
					case "ChildViews":
						childViewsNode = node;
						break;
				}
			}

			sqlItem = new DatasetMap.SQLSource(name, sqlItemIndex, sql, haz, createView);
			// IdField and IdFieldType are set only when the IDField element supplied them, so the
			// SQLSource defaults stay in place otherwise.
			if (!string.IsNullOrEmpty(fieldName))
				sqlItem.IdField = fieldName;
			if (!string.IsNullOrEmpty(fieldType))
				sqlItem.IdFieldType = (ecv_RAIdFieldType)Enum.Parse(typeof(ecv_RAIdFieldType), fieldType, true);
			if (childViewsNode != null && childViewsNode.HasChildNodes) {
				// The inner text of each child element is taken as a view name, to be resolved
				// against _baseSqlSrcList later.
				foreach (XmlNode childNode in childViewsNode.ChildNodes)
					sqlItem.ChildViews.Add(childNode.InnerText);
			}
			// add mapping for predefined source fields
			sqlItem.FieldMaps.AddRange(HazusDataLoader.ReadFieldMaps(srcNode.SelectSingleNode("FieldMappings")));

			return sqlItem;
		}
		
		#endregion
		
		#region General layer functions and Datastore->GDB functions
		
		/// <summary>
		/// An empty dataset name switches the lookup to the dataset ID. Otherwise the name is
		/// matched case-insensitively against each map's layer table name, so after
		/// GetAnalysisDataset renames a table, the new name is the one that matches.
		/// </summary>
		private DatasetMap GetDatasetMap(ICVDataset cvDataset) {
			DatasetMap dsMap = null;
			if (string.IsNullOrEmpty(cvDataset.Name)) {
				dsMap = GetDatasetMapByID(cvDataset.ID);
			} else {
				dsMap = GetDatasetMapByName(cvDataset.Name);
			}
			return dsMap;
		}
		private DatasetMap GetDatasetMapByID(Guid dsID) {
			DatasetMap rtnDSMap = null;
			foreach (DatasetMap dsMap in _dsMaps) {
				if (dsMap.DatasetID == dsID) {
					rtnDSMap = dsMap;
					break;
				}
			}
			return rtnDSMap;
		}
		private DatasetMap GetDatasetMapByName(string lyrSrcTbl) {
			DatasetMap rtnDSMap = null;
			foreach (DatasetMap dsMap in _dsMaps) {
				if (string.Compare(dsMap.LayerGDBSource.TableName, lyrSrcTbl, true) == 0) {
					rtnDSMap = dsMap;
					break;
				}
			}
			return rtnDSMap;
		}
		
		/// <summary>
		/// Returns None when no mapping exists for the dataset.
		/// </summary>
		public ecv_RAHazardEventType GetDatasetEventType(ICVDataset cvDataset) {
			DatasetMap dsMap = GetDatasetMap(cvDataset);
			if (dsMap == null) {
				return ecv_RAHazardEventType.None;
			}
			return dsMap.HazardType;
		}
		/// <summary>
		/// Opens the mapped dataset in the analysis workspace, or creates it if it is missing or
		/// has the wrong kind. A Null geometry type asks for a table; any other value asks for a
		/// feature class of that shape. Exceptions are swallowed, so the result is null whenever
		/// opening and creating both fail.
		/// </summary>
		public IDataset GetAnalysisDataset(Guid datasetID, ecv_GeometryType geomType, bool isDynamic) {
			DatasetMap dsMap = GetDatasetMapByID(datasetID);

			if (dsMap == null) {
				return null;
			}
			
			AnalysisWorkspace analWS = null;
			IDatasetName dsName;
			IDataset analDS = null;
			bool analDSIsFeature = geomType != ecv_GeometryType.Null;
			
			try {
				analWS = new AnalysisWorkspace(_analysis);

				// check to see if the dataset exists
				analDS = OpenDataset(_analysis.Path, dsMap.LayerGDBSource);
				// if it does, check to see if it is the right type (feature or table)
				if (analDS != null) {
					// The shape-type comparison here, and the cast to esriGeometryType below,
					// depend on ecv_GeometryType values matching esriGeometryType values
					// numerically.
					if ((analDSIsFeature && (!(analDS is IFeatureClass) || (int)((IFeatureClass)analDS).ShapeType != (int)geomType)) ||
						(!analDSIsFeature && analDS.Type != esriDatasetType.esriDTTable)) {
						// if not, then the LayerGDBSource name needs to change so that the name of the
						// new dataset does not match the incorrect name of the existing dataset
						IWorkspace2 ws2 = (IWorkspace2)analWS.AOWorkspace;
						esriDatasetType dsType = (analDSIsFeature) ? esriDatasetType.esriDTFeatureClass : esriDatasetType.esriDTTable;
						string tblName = dsMap.LayerGDBSource.TableName;
						// Keeps applying StringMod.AppendNumber until the workspace reports no
						// dataset of the wanted type with that name. The chosen name is written
						// back into the shared map, so later lookups by name in this loader find
						// the new dataset.
						while (ws2.get_NameExists(dsType, tblName)){
							tblName = StringMod.AppendNumber(tblName);
						}
						dsMap.LayerGDBSource.TableName = tblName;
						analDS = null;
					}
				}
				// if the ds still doesn't exist, create it
				if (analDS == null) {
					if (analDSIsFeature) {
						ISpatialReference spatialRef = _analysis.Scenarios.BaseScenario.Map.SpatialReference;
						double westLon, southLat, eastLon, northLat;
						westLon = 0.0; southLat = 0.0; eastLon = 0.0; northLat = 0.0;
						bool useMapVisibleExtents = false;
						try {
							// If the map's spatial reference has no domain that can be read, the
							// map's visible bounds are used as the domain instead. QueryCoords
							// returns xmin, ymin, xmax, ymax, which is why its order differs from
							// GetDomain's.
							spatialRef.GetDomain(out westLon, out eastLon, out southLat, out northLat);
						} catch (Exception) {
							useMapVisibleExtents = true;
						}
						if (useMapVisibleExtents) {
							IActiveView activeView = (IActiveView)_analysis.Scenarios.BaseScenario.Map;
							activeView.ScreenDisplay.DisplayTransformation.VisibleBounds.QueryCoords(out westLon, out southLat, out eastLon, out northLat);
							spatialRef.SetDomain(westLon, eastLon, southLat, northLat);
						}
						IFeatureClassName fcName = new FeatureClassNameClass();
						fcName.ShapeType = (esriGeometryType)geomType;
						fcName.ShapeFieldName = "SHAPE";
						fcName.FeatureType = esriFeatureType.esriFTSimple;
						
						dsName = (IDatasetName) fcName;
						dsName.Name = dsMap.LayerGDBSource.TableName;
						
						analDS = (IDataset) analWS.NewFeatureClass(fcName, spatialRef, isDynamic);
					} else {
						ITableName tblName = new TableNameClass();
						dsName = (IDatasetName) tblName;
						dsName.Name = dsMap.LayerGDBSource.TableName;
						
						analDS = (IDataset) analWS.NewTableClass(tblName, isDynamic); 
					}
				}
			} catch {
			} finally {
				analWS.Dispose();
				analWS = null;
			}
			return analDS;
		}


		/// <summary>
		/// The geodatabase lives at path + RelativePath + GDBName. A file geodatabase is tested as
		/// a directory and an Access one as a file. Returns null when it is missing and
		/// createIfDoesNotExist is false; otherwise it is created under gdbPath and opened.
		/// </summary>
		private static IWorkspace OpenWorkspace(string path, DatasetMap.GDBSource gdbSrcInfo, bool createIfDoesNotExist) {
			IWorkspaceFactory pWSFactory;
			
			string gdbPath = Path.Combine(path, gdbSrcInfo.RelativePath);
			IWorkspace pWSpace = null;
			bool workspaceExists;
			if (gdbSrcInfo.WorkspaceType == ecv_WorkspaceType.FileGDB) {
				Type factoryType = System.Type.GetTypeFromProgID("esriDataSourcesGDB.FileGDBWorkspaceFactory");
				object factoryObj = Activator.CreateInstance(factoryType);
				pWSFactory = factoryObj as IWorkspaceFactory;
				// Determine whether or not the file path exists or not.
				workspaceExists = Directory.Exists (Path.Combine(gdbPath, gdbSrcInfo.GDBName));
			} else {
				Type factoryType = System.Type.GetTypeFromProgID("esriDataSourcesGDB.AccessWorkspaceFactory");
				object factoryObj = Activator.CreateInstance(factoryType);
				pWSFactory = factoryObj as IWorkspaceFactory;
				// Determine whether or not the file path exists or not.
				workspaceExists = System.IO.File.Exists (Path.Combine(gdbPath, gdbSrcInfo.GDBName));
			}
			if (workspaceExists){
				pWSpace = pWSFactory.OpenFromFile(Path.Combine(gdbPath, gdbSrcInfo.GDBName), 0);
			} else if (createIfDoesNotExist) {
				IWorkspaceName workspaceName = pWSFactory.Create(gdbPath, gdbSrcInfo.GDBName, null, 0);
				pWSpace = (IWorkspace) ((IName) workspaceName).Open();
			}
			return pWSpace;
		}
		/// <summary>
		/// Enumerates the workspace's dataset names and opens the first whose name equals
		/// TableName, ignoring case. Returns null when either the workspace or the name is missing.
		/// </summary>
		private static IDataset OpenDataset(string path, DatasetMap.GDBSource gdbSrcInfo) {
			IDataset rtnDS = null;
			IWorkspace workSpace = OpenWorkspace(path, gdbSrcInfo, false);
			
			if (workSpace != null) {
				IEnumDatasetName featureDatasetNames;
				IDatasetName featureDatasetName;
				
				featureDatasetNames = workSpace.get_DatasetNames(esriDatasetType.esriDTAny);
				featureDatasetNames.Reset();
				featureDatasetName = featureDatasetNames.Next();
				while (featureDatasetName != null) {
					if (string.Compare(featureDatasetName.Name, gdbSrcInfo.TableName, true) == 0) {
						rtnDS = (IDataset) ((IName) featureDatasetName).Open();
						break;
					}
					featureDatasetName = featureDatasetNames.Next();
				}
			}
			return rtnDS;
		}
		/// <summary>
		/// Same search as OpenDataset, but returns the name object without opening the dataset.
		/// </summary>
		private static IDatasetName GetDatasetName(string path, DatasetMap.GDBSource gdbSrcInfo) {
			IDatasetName rtnDSName = null;
			IWorkspace workSpace = OpenWorkspace(path, gdbSrcInfo, false);
			
			if (workSpace != null) {
				IEnumDatasetName featureDatasetNames;
				IDatasetName featureDatasetName;
				
				featureDatasetNames = workSpace.get_DatasetNames(esriDatasetType.esriDTAny);
				featureDatasetNames.Reset();
				featureDatasetName = featureDatasetNames.Next();
				while (featureDatasetName != null) {
					if (string.Compare(featureDatasetName.Name, gdbSrcInfo.TableName, true) == 0) {
						rtnDSName = featureDatasetName;
						break;
					}
					featureDatasetName = featureDatasetNames.Next();
				}
			}
			return rtnDSName;
		}

		#endregion
		
		#region Analysis Dataset Infor

		/// <summary>
		/// If the table has a scenario field, only that scenario's rows are deleted, and errors
		/// from that delete are swallowed. Without the field, every row is deleted. Example:
		/// scenario O'Hare gives the filter &lt;scenario field&gt;='O''Hare'.
		/// </summary>
		public void DeleteScenarioFeatures(ICVDataset cvDataset, string scenario) {
			ITable dsTable = ArcHelper.GetGDBClassFromCVDataset(cvDataset) as ITable;

			if (dsTable != null) {
				int scenarioFieldIndex = dsTable.FindField(AnalysisWorkspace.ScenarioFieldName);
				if (scenarioFieldIndex != -1) {
					try {
						IQueryFilter queryFilter = new QueryFilterClass();
						queryFilter.WhereClause = AnalysisWorkspace.ScenarioFieldName + "='" + EscapeSqlValue(scenario) + "'";
						dsTable.DeleteSearchedRows(queryFilter);
					} catch (Exception) {}
				} else {
					dsTable.DeleteSearchedRows(null);
				}
			}
		}
		
		/// <summary>
		/// Inserts one row whose only assigned value is the scenario name, when the scenario field
		/// exists; every other field keeps its default.
		/// </summary>
		public void AddRecord(ICVDataset targetCVDataset, string scenarioName) {
			ITable targetTable = ArcHelper.GetGDBClassFromCVDataset(targetCVDataset) as ITable;
			if (targetTable != null) {
				ICursor insertCursor = targetTable.Insert(true);
				IRowBuffer insertRowBuffer = targetTable.CreateRowBuffer();

				int scenarioFieldIndex = targetTable.FindField(AnalysisWorkspace.ScenarioFieldName);
				if (scenarioFieldIndex != -1) {
					insertRowBuffer.set_Value(scenarioFieldIndex, scenarioName);
				}
				// Insert(true) buffers rows, so Flush is what writes this row before the cursor is
				// released.
				insertCursor.InsertRow(insertRowBuffer);
				insertCursor.Flush();
				Marshal.ReleaseComObject(insertCursor);
				insertCursor = null;
			}
		}
		
		/// <summary>
		/// Copies rows from the mapped feature source under srcDataDirectory into the target
		/// dataset, filtered by boundary codes. It copies the shape, the mapped fields and the
		/// scenario name. Returns false when the map, feature source or either table is missing.
		/// Exceptions during the copy are rethrown after both cursors and both tables are released.
		/// </summary>
		public bool LoadFeatureData(ICVDataset targetCVDataset, string scenarioName, string srcDataDirectory, List<string> tractFips, List<string> countyFips, ISpatialFilter tractFilter) {
			bool isDataLoaded = false;

			DatasetMap dsMap = GetDatasetMap(targetCVDataset);
			if (dsMap == null) {
				return isDataLoaded;
			}

			DatasetMap.GDBSource srcGDBInfo = dsMap.FeatureGDBSource;
			if (srcGDBInfo == null) return isDataLoaded;
			
			ITable inTable = OpenDataset(srcDataDirectory, srcGDBInfo) as ITable;
			ITable outTable = ArcHelper.GetGDBClassFromCVDataset(targetCVDataset) as ITable;
			
			if (inTable != null && outTable != null) {
				ProgressMonitorForm pmForm = ProgressMonitorForm.Instance;

				ICursor inCursor = null;
				ICursor insertCursor = null;

				int tractIndex = inTable.FindField(dsMap.FeatureGDBSource.BoundaryField);

				List<string> queryFipsList;
				
				string sourceBoundaryFieldName = dsMap.FeatureGDBSource.BoundaryField;
				IQueryFilter queryFilter = null;
				ecv_RABoundaryType boundType = dsMap.FeatureGDBSource.BoundaryType;
				switch (boundType) {
					// State sources match two-character state codes taken from the county codes,
					// with UniqueList dropping repeats. For example, counties 06037 and 06059 both
					// become 06.
					case ecv_RABoundaryType.State :
						queryFipsList = new UniqueList<string>();
						foreach (string countyFipsCode in countyFips) {
							queryFipsList.Add(countyFipsCode.Substring(0, 2));
						}
						// For State and County, the caller's tractFilter object is used directly,
						// and its WhereClause is overwritten below.
						queryFilter = tractFilter;
						break;
					case ecv_RABoundaryType.County :
						queryFipsList = countyFips;
						queryFilter = tractFilter;
						break;
					case ecv_RABoundaryType.Tract :
						queryFipsList = tractFips;
						break;
					case ecv_RABoundaryType.Block :
						// Block sources compare the first 11 characters of the block code with the
						// tract codes, so each block matches its tract.
						sourceBoundaryFieldName = "LEFT(" + dsMap.FeatureGDBSource.BoundaryField + ", 11)";
						queryFipsList = tractFips;
						break;
					default:
						queryFipsList = tractFips;
						break;
				};

				// With no codes, or a boundary field that the source table lacks, the whole source
				// table is read and tractFilter is not applied.
				if (queryFipsList != null && queryFipsList.Count > 0 && tractIndex != -1) {
					string tractList = Utilities.CreateQueryList(new ArrayList(queryFipsList), true);
					if (queryFilter == null) {
						queryFilter = new QueryFilterClass();
					}
					queryFilter.WhereClause = sourceBoundaryFieldName + " IN " + "(" + tractList + ")";
					inCursor = inTable.Search (queryFilter, true);
				} else {
					inCursor = inTable.Search (null, true);
				}
				
				try {
					foreach (DatasetMap.FieldMap fldMap in dsMap.FeatureGDBSource.FieldMaps) {
						// Field indexes are resolved again on every call and stored on the shared
						// FieldMap objects. FieldsExist then decides whether each pair is copied.
						fldMap.SourceFieldIndex = inTable.FindField(fldMap.SourceField);
						fldMap.TargetFieldIndex = outTable.FindField(fldMap.TargetField);
					}
					int scenarioFieldIndex = outTable.FindField(AnalysisWorkspace.ScenarioFieldName);
					int analDSShapeIndex = -1;
					IFeatureClass analDSFeatureClass = outTable as IFeatureClass;
					if (analDSFeatureClass != null) {
						analDSShapeIndex = analDSFeatureClass.Fields.FindField(analDSFeatureClass.ShapeFieldName);
					}
					insertCursor = outTable.Insert(true);
					IRow row = inCursor.NextRow();
					IRowBuffer insertRowBuffer = null;
					while (row != null) {
						if (pmForm.Cancelled) {
							// Answering Yes stops the copy but keeps the rows already inserted;
							// they are still flushed, and the method returns true. Answering No
							// clears the flag and continues.
							if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes) {
								break;
							} else {
								pmForm.Cancelled = false;
							}
						}
						insertRowBuffer = outTable.CreateRowBuffer();
						IFeature fRow = row as IFeature;
						if (analDSShapeIndex != -1 && fRow != null) {
							insertRowBuffer.set_Value(analDSShapeIndex, fRow.ShapeCopy);
						}
						foreach (DatasetMap.FieldMap fldMap in dsMap.FeatureGDBSource.FieldMaps) {
							if (fldMap.FieldsExist)
								insertRowBuffer.set_Value(fldMap.TargetFieldIndex, row.get_Value(fldMap.SourceFieldIndex));
						}
						if (scenarioFieldIndex != -1 && !string.IsNullOrEmpty(scenarioName)) {
							insertRowBuffer.set_Value(scenarioFieldIndex, scenarioName);
						}

						insertCursor.InsertRow(insertRowBuffer);
						
						try {
							Marshal.FinalReleaseComObject(row);
						} catch {}
						
						try {
							// A failure while reading the next source row ends the loop as if the
							// data had run out.
							row = inCursor.NextRow();
						} catch (Exception) {
							row = null;
						}
					}
					insertCursor.Flush();
					
					try {
						if (insertRowBuffer != null) {
							Marshal.FinalReleaseComObject(insertRowBuffer);
						}
					} catch {}
					isDataLoaded = true;
				} catch (Exception) {
					throw;
				} finally {
					try {
						if (inCursor != null) {
							Marshal.ReleaseComObject(inCursor);
						}
						if (insertCursor != null) {
							Marshal.ReleaseComObject(insertCursor);
						}
						if (inTable != null) {
							Marshal.ReleaseComObject(inTable);
						}
						if (outTable != null) {
							Marshal.ReleaseComObject(outTable);
						}
					} catch{}
				}
			}
			return isDataLoaded;
		}
		/// <summary>
		/// Returns the feature class of a feature layer or the table of a standalone table. Any
		/// other layer type gives null.
		/// </summary>
		private ITable GetTable(ICVLayer cvLyr) {
			object lyr = cvLyr.GetArcLayer();
			ITable tbl = null;
			ILayer layer = lyr as ILayer;
			if (layer != null) {
				IFeatureLayer featLayer = layer as IFeatureLayer;
				if (featLayer != null) {
					tbl = featLayer.FeatureClass as ITable;
				}
			} else {
				IStandaloneTable standTable = lyr as IStandaloneTable;
				if (standTable != null) {
					tbl = standTable.Table;
				}
			}
			return tbl;
		}

		/// <summary>
		/// Collects the ID value of every row that the first layer's display table shows for the
		/// scenario, converted to strings. Returns null when the map, either table or the ID field
		/// is missing. The field index is found on the layer's base table and then applied to the
		/// display-table rows.
		/// </summary>
		public List<string> GetLoadedIds(ICVDataset cvDataset, string scenario) {
			DatasetMap dsMap = GetDatasetMap(cvDataset);

			if (dsMap == null) {
				return null;
			}
			
			IDisplayTable dispTable = ((ICVLayer)cvDataset.Layers[0]).GetArcLayer(scenario) as IDisplayTable;
			ITable idTable = GetTable((ICVLayer)cvDataset.Layers[0]);
			
			if (idTable == null || dispTable == null) return null;
			
			int idIndex = idTable.FindField(dsMap.LayerGDBSource.IDField);
			if (idIndex == -1) return null;

			ICursor cursor;
			IRow row;
			
			List<string> retrieivedIds = new List<string>();
			
			ComReleaser comReleaser = new ComReleaser();
			try {
				cursor = dispTable.SearchDisplayTable(null, true);
				comReleaser.ManageLifetime(cursor);
				
				row = cursor.NextRow();
				while (row != null) {
					retrieivedIds.Add(row.get_Value(idIndex).ToString());
					row = cursor.NextRow();
				}
			} finally {
				comReleaser.Dispose();
			}
			return retrieivedIds;
		}
		
		#endregion

		#region Access SQL runners (views and queries)
		
		/// <summary>
		/// True only when the mapping gave the feature source a BoundaryField element.
		/// </summary>
		public bool HasFeatureSourceBoundary(ICVDataset cvDataset) {
			DatasetMap dsMap = GetDatasetMap(cvDataset);
			if (dsMap == null || dsMap.FeatureGDBSource == null) return false;
			return (dsMap.FeatureGDBSource.BoundaryField != "");
		}
		
		/// <summary>
		/// Doubles single quotes so a value can sit inside a quoted SQL literal. For example,
		/// O'Brien becomes O''Brien, and null becomes "".
		/// </summary>
		private static string EscapeSqlValue(string value) {
			return (value == null) ? "" : value.Replace("'", "''");
		}
		
		/// <summary>
		/// Looks up RPString for a return period and keeps only its last character, so a value of
		/// "abc" returns "c". Returns "1" when no row matches.
		/// </summary>
		private string GetHUWindSpeedRPIndex(string returnPeriod) {
			const string returnPeriodTableName = "dbo.huReturn_Periods";
			const string returnPeriodFieldName = "Return_Period";
			const string rpStringFieldName = "RPString";
			string retVal = "1";
			string sql;
			sql = "SELECT " + rpStringFieldName + " FROM " + returnPeriodTableName + " WHERE " + returnPeriodFieldName + " = '" + EscapeSqlValue(returnPeriod) + "'";
			SqlDataReader dr = _hazusSQL.ExecuteSqlReader(sql);
			if (dr.Read()) {
				retVal = dr[0].ToString();
				if (retVal.Length > 1) {
					retVal = retVal.Substring(retVal.Length - 1,1);
				}
			}
			return retVal;
		}

		/// <summary>
		/// Runs each applicable SQL source once, with the placeholder ID "xx", to build its field
		/// map and to mark sources that raise SqlException as Skip. The Skip flags stay on the
		/// shared SQLSource objects.
		/// </summary>
		private void TestSqlQueries(DatasetMap dsMap, HazardEvent hazardEvent, Dictionary<string, int> targetFieldLU) {
			List<DatasetMap.FieldMap> rsFieldMaps = new List<DatasetMap.FieldMap>();
			Dictionary<string, List<DatasetMap.FieldMap>> fldMapLU = new Dictionary<string, List<DatasetMap.FieldMap>>();
			string sql;
			SqlDataReader rSet = null;
			foreach (DatasetMap.SQLSource sqlSrc in dsMap.SQLSourceList) {
				try {
					if (sqlSrc.Skip) continue;
					// A source applies only when its hazard flags contain every bit of the event's
					// hazard type.
					if ((sqlSrc.ApplicableHazardType & hazardEvent.HazardType) == hazardEvent.HazardType) {
						sql = BuildSQLCommand(sqlSrc, "xx", hazardEvent.Recurrence.ToString());
						if (!fldMapLU.ContainsKey(sqlSrc.ViewName)) {
							GeneratePrecedentViews(sqlSrc);
	
							rSet = _hazusSQL.ExecuteSqlReader(sql);
							
							// keep going with retrieving schema
							string fldName = sqlSrc.IdField;
							// A qualified ID field such as a.b is cut to b so that it matches the
							// bare column name the reader reports.
							if (fldName.Contains(".")) {
								int dotIndex = fldName.LastIndexOf(".");
								fldName = fldName.Substring(dotIndex + 1);
							}
	
							rsFieldMaps = new List<DatasetMap.FieldMap>();
							for (int i = 0; i < rSet.FieldCount; i++) {
								string thisName = rSet.GetName(i).ToLower();
								// adding the ID field to the dataset as is not the right thing to do
								// because the hazard IDs and the scenario feature IDS in this app do
								// not match.
								if (string.Compare(thisName, fldName, true) != 0 && targetFieldLU.ContainsKey(thisName)) {
									// mapping from field in query result to field in dataset
									rsFieldMaps.Add(new DatasetMap.FieldMap(i, targetFieldLU[thisName]));
								}
							}
							foreach (DatasetMap.FieldMap fldMap in sqlSrc.FieldMaps) {
								if (targetFieldLU.ContainsKey(fldMap.TargetField.ToLower())) {
									int sourceIndex = rSet.GetOrdinal(fldMap.SourceField);
									if (sourceIndex != -1)
										rsFieldMaps.Add(new DatasetMap.FieldMap(sourceIndex, targetFieldLU[fldMap.TargetField.ToLower()]));
								}
							}
							fldMapLU.Add(sqlSrc.ViewName, rsFieldMaps);
						} else {
							rSet = _hazusSQL.ExecuteSqlReader(sql);
							rsFieldMaps = fldMapLU[sqlSrc.ViewName];
						}

						rSet.Close();
						
					}
				} catch (SqlException) {
					sqlSrc.Skip = true;
				}
			}				
		}

		/// <summary>
		/// For each target row, filtered to the event's scenario on dynamic layers, runs every
		/// applicable SQL source with that row's ID and the event's return period. The mapped
		/// columns of the first result row are copied into the target row, which is then stored.
		/// featureIds is used only for its count: an empty list returns true at once.
		/// </summary>
		public bool LoadSQLData(ICVDataset cvDataset, HazardEvent hazardEvent, 
		                        List<string> tractFips, List<string> featureIds) {
			if (featureIds.Count == 0)
				return true;
			
			DatasetMap dsMap = GetDatasetMap(cvDataset);

			if (dsMap == null) {
				return false;
			}
			
			string sourceDb = hazardEvent.StudyRegion;
			ecv_RAHazardEventType hazType = hazardEvent.HazardType;

			// When the dataset's hazard flags lack any bit of the event's hazard type, there is
			// nothing to load, and the call counts as success.
			if ((dsMap.HazardType & hazType) != hazType) {
				return true;
			}
			
			ITable targetTable = GetTable((ICVLayer)cvDataset.Layers[0]);
			
			if (targetTable == null)  return false;

			int targetIDIndex = targetTable.FindField(dsMap.LayerGDBSource.IDField);
			if (targetIDIndex == -1) return false;
			
			// Lower-cased target field names mapped to their indexes, used to match result columns
			// by name.
			Dictionary<string, int> targetFieldLU = new Dictionary<string, int>();
			for (int i = 0; i < targetTable.Fields.FieldCount; i++) {
				targetFieldLU.Add(targetTable.Fields.get_Field(i).Name.ToLower(), i);
			}


			List<DatasetMap.FieldMap> rsFieldMaps = new List<DatasetMap.FieldMap>();
			Dictionary<string,List<DatasetMap.FieldMap>> fldMapLU = new Dictionary<string, List<DatasetMap.FieldMap>>();
			string sql;
			SqlDataReader rSet = null;

			if (!_hazusSQL.IsConnected()) {
				_hazusSQL.CloseConnection();
				_hazusSQL.Connect();
			}
			
			rSet = null;
			string scenarioWhereClause = "";
			
			// ensure we're searching in the right database on the server
			_hazusSQL.SetDatabase(sourceDb);
			
			// if the target table has a scenario field, then limit the search to
			// only the features that haven't been computed yet
			if (((ICVLayer)cvDataset.Layers[0]).IsDynamic) {
				scenarioWhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + EscapeSqlValue(hazardEvent.ScenarioName) + "'";
			}

			IQueryFilter queryFilter = null;
			if (!string.IsNullOrEmpty(scenarioWhereClause)) {
				queryFilter = new QueryFilterClass();
				queryFilter.WhereClause = scenarioWhereClause;
			}
			
			ProgressMonitorForm pmForm = ProgressMonitorForm.Instance;
			bool userCanceled = false;
			ComReleaser comReleaser;

			comReleaser = new ComReleaser();
			try {  
				// A non-recycling cursor is used because each row is changed and stored while the
				// SQL sources are processed.
				ICursor targetCursor = targetTable.Search(queryFilter, false);
				comReleaser.ManageLifetime(targetCursor);
				
				
				IRow targetCursorRow;
				// Loop through each row in the targetTable
				while ((targetCursorRow = targetCursor.NextRow()) != null) {
					if (userCanceled) {
						break;
					}
					
					try {
						// loop through each hazusSource and perform CreateSQLView() if needed
						foreach (DatasetMap.SQLSource sqlSrc in dsMap.SQLSourceList) {
							// Cancel is checked before each SQL source. A Yes answer leaves the
							// current row unstored and ends the outer loop.
							if (pmForm.Cancelled) {
								if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes) {
									userCanceled = true;
									break;
								} else {
									pmForm.Cancelled = false;
								}
							}
							try {
								if (sqlSrc.Skip) continue;
								if ((sqlSrc.ApplicableHazardType & hazType) == hazType) {
									sql = BuildSQLCommand(sqlSrc, targetCursorRow.get_Value(targetIDIndex).ToString(), hazardEvent.Recurrence.ToString());
									// A field map is built only the first time a view name is seen
									// in this call, and precedent views are generated at that
									// point. Result columns are matched to target fields by name,
									// skipping the source's ID column, and the explicit FieldMaps
									// are appended after them. When both hit the same target
									// field, the explicit mapping is written last.
									if (!fldMapLU.ContainsKey(sqlSrc.ViewName)) {
										GeneratePrecedentViews(sqlSrc);
	
										rSet = _hazusSQL.ExecuteSqlReader(sql);
			
										// keep going with retrieving schema
										string fldName = sqlSrc.IdField;
										if (fldName.Contains(".")) {
											int dotIndex = fldName.LastIndexOf(".");
											fldName = fldName.Substring(dotIndex + 1);
										}
	
										rsFieldMaps = new List<DatasetMap.FieldMap>();
										for (int i = 0; i < rSet.FieldCount; i++) {
											string thisName = rSet.GetName(i).ToLower();
											// adding the ID field to the dataset as is not the right thing to do
											// because the hazard IDs and the scenario feature IDS in this app do
											// not match.
											if (string.Compare(thisName, fldName, true) != 0 && targetFieldLU.ContainsKey(thisName)) {
												// mapping from field in query result to field in dataset
												rsFieldMaps.Add(new DatasetMap.FieldMap(i, targetFieldLU[thisName]));
											}
										}
										foreach (DatasetMap.FieldMap fldMap in sqlSrc.FieldMaps) {
											if (targetFieldLU.ContainsKey(fldMap.TargetField.ToLower())) {
												int sourceIndex = -1;
												// GetOrdinal throws on an unknown column, so a
												// mapping to a missing result column is left out.
												try {
													sourceIndex = rSet.GetOrdinal(fldMap.SourceField);
												} catch (IndexOutOfRangeException) {
												}
												if (sourceIndex != -1)
													rsFieldMaps.Add(new DatasetMap.FieldMap(sourceIndex, targetFieldLU[fldMap.TargetField.ToLower()]));
											}
										}
										fldMapLU.Add(sqlSrc.ViewName, rsFieldMaps);
									} else {
										rSet = _hazusSQL.ExecuteSqlReader(sql);
										rsFieldMaps = fldMapLU[sqlSrc.ViewName];
									}
									try {
										// Only the first result row is used; the second Read
										// drains the reader before it is closed.
										if (rSet.Read()) {
											for (int i = 0; i < rsFieldMaps.Count; i++) {
												targetCursorRow.set_Value(rsFieldMaps[i].TargetFieldIndex, rSet[rsFieldMaps[i].SourceFieldIndex]);
											}
										}
										rSet.Read(); // This should return False, and make sure that connection will close.
									} catch (Exception ex) {
										throw ex;
									} finally {
										// since we're using a shared connection to the db, we must be sure
										// to close out the datareader here
										// to avoid keeping locks around
										rSet.Close();
									}
								}
							} catch (SqlException) {
								sqlSrc.Skip = true;
							}
						}
						if (!userCanceled) {
							try {
								// A failed Store is retried once after 5 ms. A second failure
								// reaches the outer catch, and the method returns false.
								targetCursorRow.Store();
							} catch (COMException) {
								// storing the row threw an exception, wait and retry
								System.Threading.Thread.Sleep(5);
								targetCursorRow.Store();
							}
						}
						Marshal.FinalReleaseComObject(targetCursorRow);
					} catch (Exception) {
						// Any other error returns false. Rows already stored are kept, and because
						// the reset loop below is bypassed, Skip flags stay set for later calls.
						return false;
					} finally {
						if (rSet != null && !rSet.IsClosed) {
							rSet.Close();
						}
					}
				}

				// reset the skip value for future possible runs.
				foreach (DatasetMap.SQLSource sqlSrc in dsMap.SQLSourceList) {
					sqlSrc.Skip = false;
				}
			} finally {
				comReleaser.Dispose();
			}
			return true;
		}
		
		/// <summary>
		/// Builds the query for one ID and return period. A CreateView source is first created or
		/// altered as a view and then selected from; any other source uses its statement text, with
		/// &lt;RETURNPERIOD&gt; replaced. The ID test goes into HAVING after a GROUP BY and into
		/// WHERE otherwise. These keyword checks are case-sensitive.
		/// </summary>
		private string BuildSQLCommand(DatasetMap.SQLSource sqlSrcInfo, string id, string returnPeriod) {
			string sqlBase = "";
			if (sqlSrcInfo.CreateView) {
				CreateSQLView(sqlSrcInfo);
				sqlBase = "SELECT * FROM dbo." + sqlSrcInfo.ViewName;
			} else {
				sqlBase = sqlSrcInfo.SQLSelectStatement;
			}
			
			if (sqlBase.Contains("<RETURNPERIOD>")) {
				sqlBase = sqlBase.Replace("<RETURNPERIOD>", returnPeriod);
			}
			// build the HAVING/GROUP BY
			string havingClause;
			if (sqlBase.Contains("GROUP BY")) {
				if (sqlBase.Contains("HAVING ")) {
					havingClause = " AND ";
				} else {
					havingClause = " HAVING ";
				}
			} else if (sqlBase.Contains("WHERE ")) {
				havingClause = " AND ";
			} else {
				havingClause = " WHERE ";
			}

			// Example: "SELECT * FROM dbo.V" has no WHERE, so it becomes "SELECT * FROM dbo.V
			// WHERE (<IdField> = '123')".
			havingClause = havingClause + "(" + sqlSrcInfo.IdField + " = '" + EscapeSqlValue(id) + "')";
			
			foreach (string rpString in SQL_RETURN_PERIOD_FIELDS) {
				// Matches a word, whitespace, then the column name followed by a non-word
				// character. In "SELECT Tract, Return_Period, Loss", the word before Return_Period
				// is empty, so a filter on it is added. After "AS", the name is an alias and is
				// skipped. Only the first match of each name is tested.
				Regex r = new Regex(@"(\w*)\s" + rpString + @"\W", RegexOptions.IgnoreCase);
				Match rPeriodMatch = r.Match(sqlBase);
				if (rPeriodMatch.Success) {
					string outField;
					try {
						outField = rPeriodMatch.Groups[1].Captures[0].Value;
					} catch {
						outField = "";
					}
					
					if (string.Compare(outField, "as", true) != 0) {
						havingClause = havingClause + " AND (" + rpString + " = '" + EscapeSqlValue(returnPeriod) + "')";
						break;
					}
				}
			}

			sqlBase += havingClause;
			return sqlBase;
		}

		/// <summary>
		/// Depth-first: each child view's own children are created before the child itself, so
		/// every view exists before a view that uses it. Names missing from the base view list are
		/// ignored.
		/// </summary>
		private void GeneratePrecedentViews(DatasetMap.SQLSource sqlSrc) {
			DatasetMap.SQLSource childView;
			foreach (string childViewName in sqlSrc.ChildViews) {
				childView = _baseSqlSrcList.GetSQLSource(childViewName);
				if (childView != null) {
					GeneratePrecedentViews(childView);
					CreateSQLView(childView);
				}
			}
		}
		/// <summary>
		/// Creates the view when the server reports no definition. Otherwise it compares the stored
		/// definition with SQLSelectStatement after collapsing whitespace and dropping the text
		/// before the first "SELECT". The comparison is case-sensitive: a mismatch triggers ALTER,
		/// and a match sends no command.
		/// </summary>
		private void CreateSQLView(DatasetMap.SQLSource sqlViewInfo) {
			string sqlCmd = "";

			string viewDefinition = _hazusSQL.GetViewDefinition(sqlViewInfo.ViewName);
			
			// if viewDefinition is empty, then the view does not exist, so create it
			if (viewDefinition == "") {
				sqlCmd = "CREATE ";
			} else {
				// otherwise, compare the definition to the desired SQLSelectStatement - if they don't match, then
				// an update needs to be done
				string sql = sqlViewInfo.SQLSelectStatement;
				sql = System.Text.RegularExpressions.Regex.Replace(sql, @"\s+", " ").Trim();
				viewDefinition = System.Text.RegularExpressions.Regex.Replace(viewDefinition, @"\s+", " ").Trim();
				if (viewDefinition.Contains("SELECT"))
				    viewDefinition = viewDefinition.Substring(viewDefinition.IndexOf("SELECT"));
				if (string.Compare(sql, viewDefinition) != 0) {
					sqlCmd = "ALTER ";
				}
			}
			if (sqlCmd != "") {
				sqlCmd = sqlCmd + "VIEW " + sqlViewInfo.ViewName + " AS " + sqlViewInfo.SQLSelectStatement;
				_hazusSQL.ExecuteSqlNonQuery(sqlCmd);
			}
		}
		
		/// <summary>
		/// Closes the shared connection and drops the reference, so a second call does nothing.
		/// Errors while closing are swallowed.
		/// </summary>
		public void Dispose() {
			try {
				if (_hazusSQL != null) {
					_hazusSQL.CloseConnection();
					_hazusSQL = null;
				}
			} catch { }
		}
		
		#endregion
	}
}
