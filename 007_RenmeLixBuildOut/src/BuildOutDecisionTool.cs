/*
 * Registers a COM-visible Build-Out decision tool that, once started on an analysis, prepares a
 * scenario map with a group of buildable-area, buildings and footprint layers plus a land-uses
 * table, then adds dwelling-unit, building and floor-area indicators, charts and an alert. It
 * keeps one analysis environment per scenario, keyed by scenario Guid, in a private typed
 * dictionary. Scenario add and remove events and map-frame copies keep that dictionary in step
 * with the analysis. Start must run before SetupAnalysis, Load, LoadFromTemplate or the
 * environment methods, because it sets the analysis and creates the dictionary. Save and Load
 * round-trip the layer ids and environments through a settings dictionary, and Shutdown disposes
 * the environments and unhooks the events.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using System.IO;

using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.BasicUI;

namespace RenmeLix.BuildOut
{
	#region RenmeLix.BuildOut.BuildOutDecisionTool - BuildOutDecisionTool class
	/// <summary>
	/// Build-Out decision tool.
	/// </summary>
	[
	ComVisible(true),
	Guid("E178B3D2-5988-4EB2-BAFE-500A483D4339"),
	ProgId(ProgId)
	]
	public class BuildOutDecisionTool : ICVDecisionTool, IBuildOutDecisionTool, IBuildOutAnalysisEnvironmentManager
	{
		#region "Fields"
		/// <summary>
		/// Same Guid as the class's Guid attribute; the CLSID property parses this constant, so the
		/// two must stay equal.
		/// </summary>
		public const string ClassId = "E178B3D2-5988-4EB2-BAFE-500A483D4339";
		public const string InterfaceId = "C3EA1E73-311B-4124-8375-19FE339ECCAF";
		public const string EventsId = "FBD02831-FB6F-4850-B5A9-0C3DD0CFB4B3";
		public const string ProgId = "RenmeLix.BuildOut.BuildOutDecisionTool";

		/// <summary>
		/// Set only by Start and cleared by Shutdown; every event hook and lookup in the class goes
		/// through it.
		/// </summary>
		private ICVAnalysis _Analysis;
		/// <summary>
		/// Maps scenario Guid to environment. Start replaces it with a fresh instance, and Load
		/// creates one if it is still null.
		/// </summary>
		private AnalysisEnvironmentManager _AnalysisEnvMgr;
		/// <summary>
		/// Guid of the buildable-area layer inside the analysis. Guid.Empty means none; the
		/// matching property resets it to Empty when a lookup fails.
		/// </summary>
		private Guid _BuildableAreaLayerId;
		private Guid _BuildingsLayerId;
		private Guid _BuildingFootprintsLayerId;
		private ecv_DecisionToolStatus _Status;
		/// <summary>
		/// Set by callers and read only by CreateChart, which hides earlier chart values when it is
		/// true.
		/// </summary>
		private bool _NewScenarioCreated;

		public const string DECISIONTOOL_NAME = "Build-Out";
		#endregion
		#region "Methods"
		#region "Component Category Registration"

		/// <summary>
		/// Called by COM registration; any failure is swallowed so that registering the assembly
		/// does not abort.
		/// </summary>
		[ComRegisterFunction()]
		[ComVisible(false)]
		public static void OnRegister(String regKey)
		{
			try
			{
				CVDecisionTool.Register( regKey );
			}
			catch (System.Exception)
			{
				//	Do Nothing.
			}
		}

		/// <summary>
		/// Mirror of OnRegister for unregistration; errors are likewise ignored.
		/// </summary>
		[ComUnregisterFunction()]
		[ComVisible(false)]
		public static void OnUnregister(String regKey)
		{
			try
			{
				CVDecisionTool.Unregister( regKey );
			}
			catch (System.Exception)
			{
				//	Do Nothing.
			}
		}

		#endregion

		#region Constructors

		public BuildOutDecisionTool()
		: base()
		{
			_BuildableAreaLayerId = System.Guid.Empty;
			_BuildingsLayerId = System.Guid.Empty;
			_BuildingFootprintsLayerId = System.Guid.Empty;
			// _Analysis is still null at this point, so this call returns at once; the real hookup
			// happens in Start.
			AddAnalysisHandlers();
		}

		#endregion
		#region "Private Methods"

		/// <summary>
		/// Subscribes to scenario add/remove and map-frame events. It does nothing without an
		/// analysis, which is why Start swaps the analysis in between a remove and an add.
		/// </summary>
		private void AddAnalysisHandlers()
		{
			if (_Analysis == null)return;
			_Analysis.ComponentAdded +=
				new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentRemoved +=
				new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.MapFrameAdded +=
				new MapFrameAddedEventHandler(_Analysis_MapFrameAdded);
		}

		/// <summary>
		/// Unsubscribes the same three handlers. Delegate removal matches by target and method, so
		/// new delegate instances still detach the earlier ones.
		/// </summary>
		private void RemoveAnalysisHandlers()
		{
			if (_Analysis == null)return;
			_Analysis.ComponentAdded -=
				new ComponentAddedEventHandler(_Analysis_ComponentAdded);
			_Analysis.ComponentRemoved -=
				new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
			_Analysis.MapFrameAdded -=
				new MapFrameAddedEventHandler(_Analysis_MapFrameAdded);
		}

		#endregion

		#region "Setup Analysis Methods"

		/// <summary>
		/// Builds the Build-Out layers in the active scenario map and returns true only if that map
		/// is a scenario and every step succeeds. Missing layers are created in one group layer and
		/// registered as dynamic analysis-workspace layers, and their ids are stored. The land-uses
		/// table is added if no table of that name exists. On success, the indicators, charts and
		/// alert are created. On failure, anything this call added to the map is removed.
		/// </summary>
		public bool SetupAnalysis(
			ESRI.ArcGIS.Carto.IFeatureRenderer BuildableAreaRender)
		{
			bool b = false;

			if (_Analysis != null)
			{
				IGroupLayer iBldOutLyrGrp = null;
				IStandaloneTable iBldOutTable = null;
				bool bCreateLU = false;
				bool bCreateBA = false;
				bool bCreateBldgs = false;
				bool bCreateBldgFtprnts = false;
				bool bDoRefresh = false;
				IMap iMap = null;
				ILayer iBldgAreaLayer = null;
				ILayer iBldgLayer = null;
				ILayer iBldgFtprntsLayer = null;
				ICVLayer cvLayer = null;
				try
				{
					// A non-scenario active map skips all work, leaving b false.
					if (_Analysis.ActiveMapIsScenario)
					{
						// Set Build-Out Layers in Scenario
						iMap = (IMap)_Analysis.Document.ActiveMap;
						// Each flag is true when the stored id is empty or no longer resolves, so
						// only the missing layers are rebuilt.
						bCreateBA = (this.BuildableAreaLayer == null);
						bCreateBldgs = (this.BuildingsLayer == null);
						bCreateBldgFtprnts = (this.BuildingFootprintsLayer == null);
						bDoRefresh = false;
						// Reuses the group that already holds any surviving Build-Out layer, so
						// rebuilt layers join their siblings instead of a second group.
						if (bCreateBA || bCreateBldgs || bCreateBldgFtprnts)
						{
							if (!bCreateBA)
							{
								iBldOutLyrGrp = this.GetParentLayer(this.BuildableAreaLayer);
							}
							if ((iBldOutLyrGrp == null) && (!bCreateBldgs))
							{
								iBldOutLyrGrp = this.GetParentLayer(this.BuildingsLayer);
							}
							if (iBldOutLyrGrp == null && !bCreateBldgFtprnts)
							{
								iBldOutLyrGrp = this.GetParentLayer(this.BuildingFootprintsLayer);
							}
							// No existing parent found, so a new group is made; bDoRefresh then
							// also means that group is not yet in the map and must be added after
							// its children.
							if (iBldOutLyrGrp == null)
							{
								iBldOutLyrGrp = new GroupLayerClass();
								iBldOutLyrGrp.Name = DECISIONTOOL_NAME;
								bDoRefresh = true;
							}

							// LayerWeight 0, 1 and 2 order buildings, footprints and buildable
							// area inside the group.
							if (bCreateBldgs)
							{
								iBldgLayer = this.CreateBuildingsLayer();
								((ILayerPosition)iBldgLayer).LayerWeight = 0;
								if (iBldgLayer == null)
								{
									b = false;
									return b;
								}
								else
								{
									iBldOutLyrGrp.Add(iBldgLayer);
									// When the group is already in the map, each added child needs
									// ContentsChanged so the map contents refresh; a new group is
									// refreshed by AddLayer instead.
									if (!bDoRefresh)((IActiveView)iMap).ContentsChanged();
								}
							}
							if (bCreateBldgFtprnts)
							{
								iBldgFtprntsLayer = this.CreateBuildingFootprintsLayer();
								((ILayerPosition)iBldgFtprntsLayer).LayerWeight = 1;
								if (iBldgFtprntsLayer == null)
								{
									b = false;
									return b;
								}
								else
								{
									iBldOutLyrGrp.Add(iBldgFtprntsLayer);
									if (!bDoRefresh)((IActiveView)iMap).ContentsChanged();
								}
							}
							if (bCreateBA)
							{
								iBldgAreaLayer = this.CreateBuildableAreaLayer(BuildableAreaRender);
								((ILayerPosition)iBldgAreaLayer).LayerWeight = 2;
								if (iBldgAreaLayer == null)
								{
									b = false;
									return b;
								}
								else
								{
									iBldOutLyrGrp.Add(iBldgAreaLayer);
									if (!bDoRefresh)((IActiveView)iMap).ContentsChanged();
								}
							}
							// The new group is added once, after all its children, so the map
							// receives the finished group.
							if (bDoRefresh)
							{
								iMap.AddLayer((ILayer)iBldOutLyrGrp);
							}
							// Looked up only after the layers are in the map, so the analysis
							// layer collection can find them. The id round-trip through ToString
							// turns the analysis id into a System.Guid for storage.
							if (bCreateBldgs)
							{
								cvLayer = _Analysis.Layers[iBldgLayer];
								_Analysis.MakeAnalysisWkspLayerDynamic(cvLayer);
								_BuildingsLayerId = new Guid(cvLayer.ID.ToString());
							}
							if (bCreateBA)
							{
								cvLayer = _Analysis.Layers[iBldgAreaLayer];
								_Analysis.MakeAnalysisWkspLayerDynamic(cvLayer);
								_BuildableAreaLayerId = new Guid(cvLayer.ID.ToString());
							}
							if (bCreateBldgFtprnts)
							{
								cvLayer = _Analysis.Layers[iBldgFtprntsLayer];
								_Analysis.MakeAnalysisWkspLayerDynamic(cvLayer);
								_BuildingFootprintsLayerId = new Guid(cvLayer.ID.ToString());
							}
						}
						// Add Worksheets to Scenario and Component Manager

						iBldOutTable = CreateLandUsesStandaloneTable();
						bCreateLU = true;
						// A fresh table is built on every call, but it is added only if no
						// standalone table in the map has the same name, so repeated setup adds no
						// duplicate.
						IStandaloneTableCollection sTables = (IStandaloneTableCollection)iMap;
						for (int i = 0; i < sTables.StandaloneTableCount; i++)
						{
							if (sTables.get_StandaloneTable(i).Name == iBldOutTable.Name)
							{
								bCreateLU = false;
								// It's the Land Uses Table.
								break;
							}
						}
						// AddLayer registers the table with the analysis by name and dataset,
						// which also places it in the scenario.
						if (bCreateLU)
						{
							cvLayer = _Analysis.Layers.AddLayer(iBldOutTable.Name, (IDataset)iBldOutTable);
							_Analysis.MakeAnalysisWkspLayerDynamic(cvLayer);
						}
						// Reached only when every step above succeeded; any exception skips it and
						// runs the cleanup below.
						b = true;
					}
				}
				catch (System.Exception)
				{
					// Clean up any Map Changes created so far
					try
					{
						// Removes only what this call created, as the bCreate flags show. Each
						// layer is flagged NoDeletePrompt before deletion. Failures are ignored
						// because a layer may never have been made.
						cvLayer = _Analysis.Layers[iBldgAreaLayer];
						if ((cvLayer != null) & bCreateBA)
						{
							cvLayer.NoDeletePrompt = true;
							iMap.DeleteLayer(iBldgAreaLayer);
						}
						cvLayer = _Analysis.Layers[iBldgLayer];
						if ((cvLayer != null) & bCreateBldgs)
						{
							cvLayer.NoDeletePrompt = true;
							iMap.DeleteLayer(iBldgLayer);
						}
						cvLayer = _Analysis.Layers[iBldgFtprntsLayer];
						if ((cvLayer != null) & bCreateBldgFtprnts)
						{
							cvLayer.NoDeletePrompt = true;
							iMap.DeleteLayer(iBldgFtprntsLayer);
						}
						// The group is deleted only when this call created it; an existing group
						// keeps its earlier layers.
						if (bDoRefresh)
						{
							iMap.DeleteLayer((ILayer)iBldOutLyrGrp);
						}
					}
					catch (System.Exception)
					{
						// No need for exception handler since layers may not exist.
					}
					try
					{
						// Finds the land-uses table by reference among the map's tables and
						// removes it, again flagged NoDeletePrompt first.
						if (bCreateLU)
						{
							ITableCollection scenTables = (ITableCollection)iMap;
							ITable tbl = null;
							for (int i = 0; i < scenTables.TableCount; i++)
							{
								tbl = scenTables.get_Table(i);
								if (tbl == iBldOutTable.Table)
								{
									cvLayer = _Analysis.Layers[tbl];
									if (cvLayer != null)
									{
										cvLayer.NoDeletePrompt = true;
									}
									scenTables.RemoveTable(tbl);
								}
							}
						}
					}
					catch (System.Exception)
					{
						// No need for exception handler since table(s) may not exist.
					}

					// Set Return Value
					b = false;
				}
			}

			// Component creation runs outside the main try, so an error there leaves the layers in
			// place and the result still true.
			try
			{
				if (b)
				{
					CreateComponents(_Analysis);
				}
			}
			catch (System.Exception)
			{
				// Do nothing.  May throw an exception, but should not effect setup
			}
			return b;
		}

		#endregion
		#region "Layer/Scenario associated with Build-Out"

		/// <summary>
		/// Resolves the stored id to the analysis layer each time. It returns null for an empty id;
		/// when the lookup throws, it clears the id so later calls and SetupAnalysis treat the
		/// layer as gone.
		/// </summary>
		public ICVLayer BuildableAreaLayer
		{
			get
			{
				ICVLayer ret = null;
				if (!_BuildableAreaLayerId.Equals(System.Guid.Empty))
				{
					try
					{
						ret = _Analysis.Layers[_BuildableAreaLayerId];
					}
					catch (System.Exception)
					{
						ret = null;
						_BuildableAreaLayerId = System.Guid.Empty;
					}
				}
				return ret;
			}
		}

		/// <summary>
		/// Same lookup-and-reset rule as BuildableAreaLayer, for the buildings layer id.
		/// </summary>
		public ICVLayer BuildingsLayer
		{
			get
			{
				ICVLayer ret = null;
				if (!_BuildingsLayerId.Equals(System.Guid.Empty))
				{
					try
					{
						ret = _Analysis.Layers[_BuildingsLayerId];
					}
					catch (System.Exception)
					{
						ret = null;
						_BuildingsLayerId = System.Guid.Empty;
					}
				}
				return ret;
			}
		}

		/// <summary>
		/// Same lookup-and-reset rule, for the footprints layer id.
		/// </summary>
		public ICVLayer BuildingFootprintsLayer
		{
			get
			{
				ICVLayer ret = null;
				if (!_BuildingFootprintsLayerId.Equals(System.Guid.Empty))
				{
					try
					{
						ret = _Analysis.Layers[_BuildingFootprintsLayerId];
					}
					catch (System.Exception)
					{
						ret = null;
						_BuildingFootprintsLayerId = System.Guid.Empty;
					}
				}
				return ret;
			}
		}

		public ICVAnalysis CVAnalysis
		{
			get
			{
				return _Analysis;
			}
		}

		/// <summary>
		/// Flag read by CreateChart when a chart already exists.
		/// </summary>
		public bool NewScenarioCreated
		{
			get
			{
				return _NewScenarioCreated;
			}
			set
			{
				_NewScenarioCreated = value;
			}
		}
		#endregion
		#region "Analysis Manager Events"

		/// <summary>
		/// A newly added scenario gets its own environment. Add throws when the Guid is already a
		/// key, and that shows as a critical error dialog.
		/// </summary>
		private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				try
				{
					this.Add(e.Component.ID);
				}
				catch (System.Exception exc)
				{
					CVError.ShowError(_Analysis.Application.FormsManager.AppWindow,
						new BuildoutException("Error Adding Scenario to Build-Out Analysis Environments",
						exc, ecv_ErrorLevel.Critical));
				}
			}
		}

		/// <summary>
		/// Drops the environment of a removed scenario. The Contains check avoids removing a key
		/// that was never added.
		/// </summary>
		private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
		{
			if (e.ComponentType == ecv_ComponentType.Scenario)
			{
				try
				{
					if (this.Contains(e.Component.ID))
					{
						this.Remove(e.Component.ID);
					}
				}
				catch (System.Exception exc)
				{
					CVError.ShowError(_Analysis.Application.FormsManager.AppWindow,
						new BuildoutException("Error Removing Scenario from Build-Out Analysis Environments",
						exc, ecv_ErrorLevel.Critical));
				}
			}
		}

		/// <summary>
		/// Runs when a data frame is created from a template frame. If both frames are scenarios
		/// and the template has an environment, its settings are copied into the new scenario's
		/// environment, which is created first when missing.
		/// </summary>
		private void _Analysis_MapFrameAdded(
			string DataFrameName, string TemplateDataFrameName)
		{
			ICVScenario cvScenTarget = null;
			ICVScenario cvScenTemplate = null;
			IBuildOutAnalysisEnvironment oAEnvSource = null;
			IBuildOutAnalysisEnvironment oAEnvTarget = null;
			// Scenario lookup by frame name; a frame that is not a scenario yields null and
			// nothing is copied.
			cvScenTarget = _Analysis.Scenarios[DataFrameName];
			cvScenTemplate = _Analysis.Scenarios[TemplateDataFrameName];
			if ((cvScenTarget != null) && (cvScenTemplate != null))
			{
				oAEnvSource = GetAnalysisEnvironment(cvScenTemplate.ID);
				oAEnvTarget = GetAnalysisEnvironment(cvScenTarget.ID);
				if (oAEnvSource != null)
				{
					if (oAEnvTarget == null)
					{
						oAEnvTarget = Add(cvScenTarget.ID);
					}
					oAEnvSource.CopyTo(oAEnvTarget);
				}
			}
		}

		#endregion
		#region "ICVDecisionTool Implementation"
		// Returns Status of the Decision Tool.

		public ecv_DecisionToolStatus Status
		{
			get
			{
				return _Status;
			}
		}

		/// <summary>
		/// Restores state saved by Save. It first ensures every current scenario has an
		/// environment, then checks the version, parses the three layer ids and loads stored
		/// environments over the current ones. Any exception, including a missing or newer version,
		/// returns false.
		/// </summary>
		public bool Load(IDictionary settings)
		{
			try
			{
				// Runs before the version check, so environments made here remain even when the
				// load then fails.
				foreach (ICVScenario scen in _Analysis.Scenarios)
				{
					if (!this.Contains(scen.ID))
					{
						this.Add(scen.ID);
					}
				}

				System.Version vLoaded = null;
				if (settings["VERSION"] != null)
				{
					vLoaded = new System.Version(Convert.ToString(settings["VERSION"]));
				}
				else
				{
					throw new System.Exception("Empty Build-Out Version ");
				}
				if (Assembly.GetExecutingAssembly().GetName().Version < vLoaded)
				{
					throw new System.Exception("Invalid Build-Out Version " + vLoaded.ToString());
				}

				// An unparsable id only resets that layer to Empty; it does not fail the load.
				if (settings["BUILDABLEAREA_LAYERID"] != null)
				{
					try
					{
						_BuildableAreaLayerId = new Guid(Convert.ToString(settings["BUILDABLEAREA_LAYERID"]));
					}
					catch (System.Exception)
					{
						// May throw ArgumentNull, ArgumentException, and ArgumentOutOfRange
						_BuildableAreaLayerId = System.Guid.Empty;
					}
				}
				if (settings["BUILDINGS_LAYERID"] != null)
				{
					try
					{
						_BuildingsLayerId = new Guid(Convert.ToString(settings["BUILDINGS_LAYERID"]));
					}
					catch (System.Exception)
					{
						// May throw ArgumentNull, ArgumentException, and ArgumentOutOfRange
						_BuildingsLayerId = System.Guid.Empty;
					}
				}
				if (settings["BUILDINGFOOTPRINTS_LAYERID"] != null)
				{
					try
					{
						_BuildingFootprintsLayerId = new Guid(Convert.ToString(settings["BUILDINGFOOTPRINTS_LAYERID"]));
					}
					catch (System.Exception)
					{
						// May throw ArgumentNull, ArgumentException, and ArgumentOutOfRange
						_BuildingFootprintsLayerId = System.Guid.Empty;
					}
				}

				// Guards a Load that runs without Start having created the dictionary.
				if (_AnalysisEnvMgr == null)
				{
					this._AnalysisEnvMgr = new AnalysisEnvironmentManager();
				}
				// Stored environments update existing entries by Guid and add new ones, so a
				// scenario can end up with an environment from both steps.
				if (settings["ANALYSIS_ENVIRONMENTS"] != null)
				{
					_AnalysisEnvMgr.Load((Hashtable)settings["ANALYSIS_ENVIRONMENTS"]);
				}
				return true;
			}
			catch (System.Exception)
			{
			}
			finally
			{
			}

			return false;
		}

		public string Name
		{
			get
			{
				return DECISIONTOOL_NAME;
			}
		}

		/// <summary>
		/// Writes the version, each non-empty layer id as a string, and a nested table of non-empty
		/// environments. IDictionary.Add throws on an existing key, and any exception silently
		/// stops the remaining writes.
		/// </summary>
		public void Save(IDictionary settings)
		{
			try
			{
				// Save Version
				settings.Add("VERSION", new System.Version(3, 0, 0, 0));
				// Empty ids are left out, so Load leaves those fields at their current value.
				if (!_BuildableAreaLayerId.Equals(System.Guid.Empty))
				{
					settings.Add("BUILDABLEAREA_LAYERID", _BuildableAreaLayerId.ToString());
				}
				if (!_BuildingsLayerId.Equals(System.Guid.Empty))
				{
					settings.Add("BUILDINGS_LAYERID", _BuildingsLayerId.ToString());
				}
				if (!_BuildingFootprintsLayerId.Equals(System.Guid.Empty))
				{
					settings.Add("BUILDINGFOOTPRINTS_LAYERID", _BuildingFootprintsLayerId.ToString());
				}
				// The environments go into their own Hashtable, keyed as the dictionary's Save
				// describes.
				Hashtable tbl = new Hashtable();
				this._AnalysisEnvMgr.Save(tbl);
				settings.Add("ANALYSIS_ENVIRONMENTS", tbl);
				return;
			}
			catch (System.Exception)
			{
			}
			finally
			{
			}
		}

		// Starts analysis and interface objects for article decision tool.
		// Initialization of new objects available and startup is because
		// Start is only called when decision tool becomes active.

		public bool Start(ICVAnalysis analysis, long SecretNumber)
		{
			// Detaches from any previous analysis before switching, so its events no longer reach
			// this tool.
			this.RemoveAnalysisHandlers();
			_Analysis = analysis;
			this.AddAnalysisHandlers();
			((ICVReportCollection)_Analysis.Reports).AddReportType(
				new BuildOutReport(_Analysis));
			// Each start begins with an empty environment dictionary; Load or the scenario events
			// fill it.
			this._AnalysisEnvMgr = new AnalysisEnvironmentManager();
			_Status = ecv_DecisionToolStatus.Enabled;
			return true;
		}

		/// <summary>
		/// Forwards with a zero number; moduleEnabled is not used.
		/// </summary>
		public bool Start(ICVAnalysis analysis, bool moduleEnabled)
		{
			return Start(analysis, 0);
		}

		// Shuts down analysis and interface objects for decision tool.
		// Shutdown is guaranteed to be called at least once for each tool
		// at some time when the tool is no longer being used.
		public void Shutdown()
		{
			// Disposes environments before dropping the dictionary, then unhooks the events while
			// _Analysis is still set, since RemoveAnalysisHandlers does nothing once it is null.
			if (_AnalysisEnvMgr != null)
			{
				_AnalysisEnvMgr.Dispose();
				_AnalysisEnvMgr = null;
			}
			RemoveAnalysisHandlers();
			_Analysis = null;
			_Status = ecv_DecisionToolStatus.Disabled;
		}

		#endregion
		#region "ICVTool Implementation"

		// This property returns the CLSID that identifies this  tool.  The CLSID
		// defined must be a GUID of the form xxxxxxxx-xxxx-xxxx-xxxxxxxxxxxxxxxx.
		public Guid CLSID
		{
			get
			{
				// Parsed from ClassId, so it matches the COM Guid attribute.
				return new System.Guid(BuildOutDecisionTool.ClassId);
			}
		}

		// This property returns the CommandID that will be used to load the command
		// that will trigger the tool.  CommandID must be an existing ESRI command.
		// Since we are responsible for implementing tool in controls, and
		// since we provide our own tool, the only command provided is one to "Launch
		// Wizard", and that is predefined.

		public string CommandID
		{
			get
			{
				return "RenmeLix.Buildout.LaunchWizardCmd";
			}
		}

		// Don't need to worry about this, but this needs to be readable because
		// CVToolBaseScript is reading property.
		public string CommandCategory
		{
			get
			{
				return "CVPrediction";
			}
		}

		// VerifySecretNumber
		// Returns True/False based on result of operation.  False value causes
		// RenmeLix to shut down.  No actual check to be performed in this case.
		public bool VerifySecretNumber(long iSecret)
		{
			return true;
		}

		// RequiresLicense
		// Indicates that license required to use this object.  License cannot be
		// determined otherwise, because VerifySecretNumber operation is performed
		// first, which occurs before license determination.
		public bool RequiresLicense
		{
			get
			{
				return false;
			}
		}

		// LicenseModule
		// Indicates the license module of this object.
		public int LicenseModule
		{
			get
			{
				return 0;
			}
		}

		/// <summary>
		/// Loads tool settings saved in a template analysis into this analysis. Layer references in
		/// each stored environment are re-pointed to this analysis's layers of the same name. The
		/// first environment found is copied to the key of this analysis's base scenario, then Load
		/// runs and the base scenario workspace schema is updated.
		/// </summary>
		public bool LoadFromTemplate(ICVAnalysis templateAnalysis)
		{
			// Settings come from the template, but layer and scenario lookups below use _Analysis,
			// so Start must already have run on the target analysis.
			IDictionary settings = templateAnalysis.Tools.GetToolSettings(this.CLSID);
			bool bValid = true;
			string stBaseScenID = "";
			try
			{
				if (settings.Contains("ANALYSIS_ENVIRONMENTS"))
				{
					ICVLayer cvLayer;
					Hashtable tblBuildOutEnvs = settings["ANALYSIS_ENVIRONMENTS"] as Hashtable;
					Hashtable tblEnv;
					Hashtable tblParams;
					// Both entries hold a table of layer tables; INPUT_LAYER below is a single
					// layer table and is handled on its own.
					string[] stLayerParams = { "CONSTRAINT_LAYERS", "EXISTING_BUILDINGS_LAYERS" };
					if (tblBuildOutEnvs != null)
					{
						foreach (DictionaryEntry de in tblBuildOutEnvs)
						{
							// Keeps the first key enumerated. Hashtable enumeration order is
							// unspecified, so with several environments any one of them may become
							// the base.
							if (stBaseScenID == "")
							{
								try
								{
									stBaseScenID = de.Key.ToString();
								}
								catch (System.Exception)
								{
									stBaseScenID = "";
								}
							}
							tblEnv = de.Value as Hashtable;
							if (tblEnv != null)
							{
								foreach (string stKey in stLayerParams)
								{
									tblParams = tblEnv[stKey] as Hashtable;
									if (tblParams != null)
									{
										foreach (Hashtable tblLyr in tblParams.Values)
										{
											if (tblLyr.ContainsKey("LAYER_NAME") &&
													tblLyr.ContainsKey("LAYER_ID"))
											{
												// Matches by LAYER_NAME in this analysis and
												// overwrites LAYER_ID with the matching layer's
												// ArcLayerID; unmatched names keep the template's
												// id.
												cvLayer = _Analysis.Layers[tblLyr["LAYER_NAME"].ToString()];
												if (cvLayer != null)
												{
													tblLyr["LAYER_ID"] = cvLayer.ArcLayerID;
												}
											}
										}
									}
								}
								tblParams = tblEnv["INPUT_LAYER"] as Hashtable;
								if (tblParams != null)
								{
									if (tblParams.ContainsKey("LAYER_NAME") &&
											tblParams.ContainsKey("LAYER_ID"))
									{
										cvLayer = _Analysis.Layers[tblParams["LAYER_NAME"].ToString()];
										if (cvLayer != null)
										{
											tblParams["LAYER_ID"] = cvLayer.ArcLayerID;
										}
									}
								}
							}
						}
						if (stBaseScenID != "")
						{
							// Builds the key in the same form as the dictionary's Save, an "S" and
							// the 32 hex digits in upper case, for example
							// "S00112233445566778899AABBCCDDEEFF".
							Guid guid = _Analysis.Scenarios.BaseScenario.ID;
							string stID = "s" + guid.ToString("N");
							try
							{
								Hashtable hash = tblBuildOutEnvs[stBaseScenID] as Hashtable;
								// Puts the chosen environment under the base scenario's key, so
								// Load attaches it to this analysis's base scenario.
								tblBuildOutEnvs[stID.ToUpper()] = hash;
							}
							catch (System.Exception)
							{
								if (tblBuildOutEnvs.ContainsKey(stID))
								{
									tblBuildOutEnvs.Remove(stID);
								}
							}
						}
					}
				}
			}
			catch (System.Exception)
			{
				bValid = false;
			}

			if (bValid)
			{
				try
				{
					// Load reports failure by returning false rather than throwing, so this catch
					// sees only exceptions thrown outside Load's own handler.
					this.Load(settings);
				}
				catch (System.Exception)
				{
					bValid = false;
				}
				if (bValid)
				{
					if (stBaseScenID != "")
					{
						IBuildOutAnalysisEnvironmentManager iBoAEM = (IBuildOutAnalysisEnvironmentManager)this;
						ICVScenario scenBase = _Analysis.Scenarios.BaseScenario;
						IBuildOutAnalysisEnvironment env = iBoAEM.GetAnalysisEnvironment(scenBase.ID);
						if (env == null)
						{
							env = iBoAEM.Add(scenBase.ID);
						}
						// Makes sure the base scenario has an environment, then updates its
						// workspace schema and disposes the workspace.
						env.BuildOutWorkspace.UpdateSchema();
						env.BuildOutWorkspace.Dispose();
					}
				}
			}
			return bValid;
		}
		#endregion
		#region "IBuildOutAnalysisEnvironmentManager Implementation"

		/// <summary>
		/// Creates and stores a new environment only when the base scenario map has a projected
		/// coordinate system. Otherwise nothing is stored and null is returned. A key that is
		/// already present makes the dictionary throw.
		/// </summary>
		public IBuildOutAnalysisEnvironment Add(System.Guid key)
		{
			ISpatialReference ipSR = ArcHelper.GetDataFrameSpatRef(_Analysis.Scenarios.BaseScenario.Map);
			IBuildOutAnalysisEnvironment iAE = null;
			if (ipSR != null && ipSR is IProjectedCoordinateSystem)
			{
				iAE = new AnalysisEnvironment(_Analysis, ipSR);
				_AnalysisEnvMgr.Add(key, iAE);
			}
			return iAE;
		}

		/// <summary>
		/// Returns null for an unknown key, because the underlying Hashtable returns null for
		/// missing keys.
		/// </summary>
		public IBuildOutAnalysisEnvironment GetAnalysisEnvironment(System.Guid key)
		{
			return (IBuildOutAnalysisEnvironment)_AnalysisEnvMgr[key];
		}

		public bool Contains(System.Guid key)
		{
			return _AnalysisEnvMgr.Contains(key);
		}

		public int Count
		{
			get { return _AnalysisEnvMgr.Count; }
		}

		public void Remove(System.Guid key)
		{
			_AnalysisEnvMgr.Remove(key);
		}
		/// <summary>
		/// Hashtable-backed dictionary that accepts only Guid keys and IBuildOutAnalysisEnvironment
		/// values, raises DictionaryChanged on each change, and disposes its values when disposed.
		/// </summary>
		private class AnalysisEnvironmentManager : DictionaryBase, IDisposable
		{
			private bool _bDisposed;
			public AnalysisEnvironmentManager()
			{
				_bDisposed = false;
			}

			#region "IDisposable Methods"

			public void Dispose()
			{
				this.Dispose(true);
				System.GC.SuppressFinalize(this);
			}

			/// <summary>
			/// The _bDisposed guard makes repeated disposal a no-op. Values are disposed only on
			/// the explicit path, not from the finalizer, and both paths clear the entries.
			/// </summary>
			private void Dispose(bool bDisposing)
			{
				if (!_bDisposed)
				{
					if (bDisposing)
					{
						foreach (DictionaryEntry de in Dictionary)
						{
							if (de.Value is IDisposable)
							{
								((IDisposable)de.Value).Dispose();
							}
						}
					}
					Clear();
					_bDisposed = true;
				}
			}

			/// <summary>
			/// Finalizer path: it only clears entries and leaves the values alone.
			/// </summary>
			~AnalysisEnvironmentManager()
			{
				Dispose(false);
			}
			#endregion
			#region "Public Methods/Properties"

			#region IDictionary Implementation

			/// <summary>
			/// Raised with Reset on Clear, ItemAdded on insert or on a set that changes the value,
			/// and ItemDeleted on removal.
			/// </summary>
			public event DictionaryChangedEventHandler DictionaryChanged;
			public new int Count
			{
				[System.Diagnostics.DebuggerStepThrough()]
				get { return base.Count; }
			}
			/// <summary>
			/// Getter returns null for an absent key; the setter inserts or replaces, and the OnSet
			/// and OnValidate checks apply.
			/// </summary>
			public IBuildOutAnalysisEnvironment this[System.Guid key]
			{
				[System.Diagnostics.DebuggerStepThrough()]
				get
				{
					return ((IBuildOutAnalysisEnvironment)Dictionary[key]);
				}
				[System.Diagnostics.DebuggerStepThrough()]
				set
				{
					Dictionary[key] = value;
				}
			}
			public ICollection Keys
			{
				[System.Diagnostics.DebuggerStepThrough()]
				get { return Dictionary.Keys; }
			}
			public ICollection Values
			{
				[System.Diagnostics.DebuggerStepThrough()]
				get { return Dictionary.Values; }
			}
			[System.Diagnostics.DebuggerStepThrough()]
			public void Add(System.Guid key, IBuildOutAnalysisEnvironment value)
			{
				Dictionary.Add(key, value);
			}
			[System.Diagnostics.DebuggerStepThrough()]
			public bool Contains(System.Guid key)
			{
				return Dictionary.Contains(key);
			}
			[System.Diagnostics.DebuggerStepThrough()]
			public void Remove(System.Guid key)
			{
				Dictionary.Remove(key);
			}
			[System.Diagnostics.DebuggerStepThrough()]
			protected virtual void OnDictionaryChanged(DictionaryChangedEventArgs ev)
			{
				if (DictionaryChanged != null)
				{
					DictionaryChanged(this, ev);
				}
			}
			/// <summary>
			/// A clear, including one from Dispose, raises a single Reset with no key.
			/// </summary>
			protected override void OnClearComplete()
			{
				base.OnClearComplete();
				OnDictionaryChanged(
					new DictionaryChangedEventArgs(ListChangedType.Reset, null));

			}
			/// <summary>
			/// Rejects non-Guid keys and wrong value types before the Hashtable stores anything.
			/// </summary>
			protected override void OnInsert(object key, object value)
			{
				base.OnInsert(key, value);
				// must be object; can't be anything other than this
				if (!(key is System.Guid))
				{
					throw new System.ArgumentException(
						"key must be of type GUID.", "key");
				}
				if (!(value is IBuildOutAnalysisEnvironment))
				{
					throw new System.ArgumentException(
						"value must be of type IBuildOutAnalysisEnvironment.", "value");
				}
			}
			protected override void OnInsertComplete(object key, object value)
			{
				base.OnInsertComplete(key, value);
				OnDictionaryChanged(
					new DictionaryChangedEventArgs(ListChangedType.ItemAdded, key));

			}
			protected override void OnRemove(object key, object value)
			{
				base.OnRemove(key, value);
				if (!(key is System.Guid))
				{
					throw new System.ArgumentException(
						"key must be of type GUID", "key");
				}
			}
			protected override void OnRemoveComplete(object key, object value)
			{
				base.OnRemoveComplete(key, value);
				OnDictionaryChanged(
					new DictionaryChangedEventArgs(ListChangedType.ItemDeleted, key));

			}
			protected override void OnSet(object key, object oldValue, object newValue)
			{
				base.OnSet(key, oldValue, newValue);
				if (!(key is System.Guid))
				{
					throw new System.ArgumentException(
						"key must be of type GUID.", "key");
				}
				if (!(newValue is IBuildOutAnalysisEnvironment))
				{
					throw new System.ArgumentException(
						"newValue must be of type IBuildOutAnalysisEnvironment.", "newValue");
				}
			}
			protected override void OnSetComplete(object key, object oldValue, object newValue)
			{
				base.OnSetComplete(key, oldValue, newValue);
				// Compares by reference, so setting the same instance again raises no event; a
				// real change reports ItemAdded.
				if (oldValue != newValue)
				{
					// fire event only if something actually changed
					OnDictionaryChanged(
						new DictionaryChangedEventArgs(ListChangedType.ItemAdded, key));
				}
			}
			/// <summary>
			/// DictionaryBase calls this before insert, set and remove, so the value type is
			/// checked on every change.
			/// </summary>
			protected override void OnValidate(object key, object value)
			{
				base.OnValidate(key, value);
				if (!(key is System.Guid))
				{
					throw new System.ArgumentException(
						"key must be of type GUID.", "key");
				}
				if (!(value is IBuildOutAnalysisEnvironment))
				{
					throw new System.ArgumentException(
						"value must be of type IBuildOutAnalysisEnvironment.", "value");
				}
			}

			#endregion

			/// <summary>
			/// Reads entries written by Save: each key loses its first character, and the rest
			/// parses as a Guid. Missing environments are created empty before their data loads.
			/// Any failure is rethrown wrapped, which aborts the rest of the load.
			/// </summary>
			public void Load(IDictionary settings)
			{
				try
				{
					Guid guid = new Guid();
					IBuildOutAnalysisEnvironment env = null;
					foreach (DictionaryEntry de in settings)
					{
						// For example "S00112233445566778899AABBCCDDEEFF" becomes
						// "00112233445566778899AABBCCDDEEFF", which the Guid constructor accepts
						// as 32 hex digits.
						guid = new Guid(Convert.ToString(de.Key).Substring(1));
						env = (IBuildOutAnalysisEnvironment)this[guid];
						if (env == null)
						{
							env = new AnalysisEnvironment();
							Add(guid, env);
						}
						// Each value must be a Hashtable, or the cast throws and the whole load
						// fails.
						env.Load((Hashtable)de.Value);
					}
					return;
				}
				catch (System.Exception exc)
				{
					throw new System.Exception("BuildOut Analysis Environment Dictionary Load Error", exc);
				}
				finally
				{
				}
			}
			/// <summary>
			/// Writes each non-empty environment as its own Hashtable under an "S" plus hex key. An
			/// existing key in settings makes Add throw, and the failure is rethrown wrapped.
			/// </summary>
			public void Save(IDictionary settings)
			{
				try
				{
					IBuildOutAnalysisEnvironment env = null;
					ICollection keys = Dictionary.Keys;
					Hashtable envTable = null;
					string stKey = null;
					foreach (Guid guid in keys)
					{
						env = (IBuildOutAnalysisEnvironment)this[guid];
						// Empty environments are not saved, so after a reload they exist only if
						// Load creates them for a current scenario.
						if (!env.IsEmpty)
						{
							envTable = new Hashtable();
							env.Save(envTable);
							stKey = "s" + guid.ToString("N");
							settings.Add(stKey.ToUpper(), envTable);
						}
					}
					return;
				}
				catch (System.Exception exc)
				{
					throw new System.Exception("BuildOut Analysis Environment Dictionary Save Error", exc);
				}
				finally
				{
				}
			}
			#endregion
		}
		#endregion
		#region "Private - Build-Out Decision Tool Specific Methods"

		/// <summary>
		/// Opens the analysis Build-Out workspace and wraps its buildable-area feature class in a
		/// new feature layer named by the class alias. The display field is the use-code field, and
		/// the renderer is applied when one is given. Any failure returns null; the workspace is
		/// always disposed.
		/// </summary>
		private ILayer CreateBuildableAreaLayer(IFeatureRenderer renderer)
		{
			BuildOutWorkspace buildOutDB = null;

			ESRI.ArcGIS.Carto.IFeatureLayer iLayer = null;
			try
			{
				buildOutDB = new BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(_Analysis, false));
				ESRI.ArcGIS.Geodatabase.IFeatureClass iFC =
					buildOutDB.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA) as ESRI.ArcGIS.Geodatabase.IFeatureClass;

				iLayer = new ESRI.ArcGIS.Carto.FeatureLayerClass();
				iLayer.FeatureClass = iFC;
				iLayer.Name = iFC.AliasName;
				iLayer.DisplayField = BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_USECODE);
				if (renderer != null)
				{
					((ESRI.ArcGIS.Carto.IGeoFeatureLayer)iLayer).Renderer = renderer;
				}
			}
			catch (System.Exception)
			{
				iLayer = null;
			}
			finally
			{
				// Disposal errors are swallowed so they cannot replace the result being returned.
				if (buildOutDB != null)
				{
					try
					{
						buildOutDB.Dispose();
						buildOutDB = null;
					}
					catch (System.Exception)
					{ }
					finally
					{
						buildOutDB = null;
					}
				}
			}
			return iLayer;
		}

		/// <summary>
		/// Builds the buildings layer with a unique-value renderer on the building-use field. There
		/// is one class per code in the building-use domain, each drawn with the Build-Out style
		/// marker whose name matches the code's label. Any failure, including a style error,
		/// returns null.
		/// </summary>
		private ILayer CreateBuildingsLayer()
		{
			BuildOutWorkspace buildOutDB = null;
			ESRI.ArcGIS.Carto.IFeatureLayer iLayer = null;
			try
			{
				buildOutDB = new BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(_Analysis, false));
				ESRI.ArcGIS.Geodatabase.IFeatureClass iFC =
					buildOutDB.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS) as ESRI.ArcGIS.Geodatabase.IFeatureClass;

				iLayer = new ESRI.ArcGIS.Carto.FeatureLayerClass();
				iLayer.FeatureClass = iFC;
				iLayer.Name = iFC.AliasName;
				iLayer.DisplayField = BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGS,
					BuildOutWorkspace.cvboFields.FIELD_BLDGUSE);

				// One field only, with no default symbol, so values outside the domain codes are
				// not drawn.
				IUniqueValueRenderer iRenderer = new UniqueValueRendererClass();
				iRenderer.FieldCount = 1;
				iRenderer.set_Field(0, iLayer.DisplayField);

				iRenderer.DefaultLabel = "All Other Values";
				iRenderer.DefaultSymbol = null;
				iRenderer.UseDefaultSymbol = false;

				// Get Symbol Gallery Items
				IEnumStyleGalleryItem iEnumGItems = this.BuildOutStyleItems("Marker Symbols", "Buildings");
				// New Build-Out Begins
				ICodedValueDomain iCoded = (ICodedValueDomain)buildOutDB.OpenDomain(BuildOutWorkspace.cvboDomains.DOMAIN_BUILDING_USE_TYPES);
				string value = null;
				string label = null;
				ISymbol iSymbol = null;
				IStyleGalleryItem iStyleGItem = null;
				for (int i = 0; i < iCoded.CodeCount; i++)
				{
					value = Convert.ToString(iCoded.get_Value(i));
					label = Convert.ToString(iCoded.get_Name(i));
					iSymbol = new SimpleMarkerSymbolClass();
					// Set the symbol to the style
					iEnumGItems.Reset();
					// The shared enumerator is reset before each code, so every label scans all
					// the style items.
					iStyleGItem = iEnumGItems.Next();
					while (iStyleGItem != null)
					{
						// Match ignores case, and the item name is trimmed; for example, label
						// "Residential" matches item "residential ". With no match, the plain
						// SimpleMarkerSymbol made above is kept.
						if (iStyleGItem.Name.Trim().ToLower().Equals(label.ToLower()))
						{
							iSymbol = (ISymbol)iStyleGItem.Item;
							break;
						}
						iStyleGItem = iEnumGItems.Next();
					}
					// The code value is the class key, and the domain label is shown as its legend
					// text.
					iRenderer.AddValue(value, "Building Use Designation", iSymbol);
					iRenderer.set_Label(value, label);
				}
				((IGeoFeatureLayer)iLayer).Renderer = (IFeatureRenderer)iRenderer;
				// New Build-Out Ends
			}
			catch (System.Exception)
			{
				iLayer = null;
			}
			finally
			{
				if (buildOutDB != null)
				{
					try
					{
						buildOutDB.Dispose();
						buildOutDB = null;
					}
					catch (System.Exception)
					{ }
					finally
					{
						buildOutDB = null;
					}
				}
			}
			return iLayer;
		}

		/// <summary>
		/// Builds the footprints layer from its feature class, drawn by a simple renderer. A
		/// failure returns null, and the workspace is always disposed.
		/// </summary>
		private ILayer CreateBuildingFootprintsLayer()
		{
			BuildOutWorkspace buildOutDB = null;
			ESRI.ArcGIS.Carto.IFeatureLayer iLayer = null;
			try
			{
				buildOutDB = new BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(_Analysis, false));
				ESRI.ArcGIS.Geodatabase.IFeatureClass iFC =
					buildOutDB.OpenObjectClass(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS) as ESRI.ArcGIS.Geodatabase.IFeatureClass;

				iLayer = new ESRI.ArcGIS.Carto.FeatureLayerClass();
				iLayer.FeatureClass = iFC;
				iLayer.Name = iFC.AliasName;
				iLayer.DisplayField = BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDINGFOOTPRINTS,
					BuildOutWorkspace.cvboFields.FIELD_BLDGUSE);
				ISimpleRenderer iSRenderer = new SimpleRendererClass();
				// Add Simple Symbol for Footprints
				ISimpleFillSymbol iSFSymbol = new SimpleFillSymbolClass();
				RgbColor rcFill = new RgbColor();
				RgbColor rcOutline = new RgbColor();
				rcFill.RGB = 0x808080;
				rcOutline.RGB = 0x000000;
				iSFSymbol.Color = rcFill;
				iSFSymbol.Outline.Color = rcOutline;
				iSFSymbol.Outline.Width = 1;
				// With the hollow style only the 1-wide black outline shows, so the fill colour
				// has no visible effect.
				iSFSymbol.Style = esriSimpleFillStyle.esriSFSHollow;
				iSRenderer.Symbol = (ISymbol)iSFSymbol;
				((IGeoFeatureLayer)iLayer).Renderer = (IFeatureRenderer)iSRenderer;
			}
			catch (System.Exception)
			{
				iLayer = null;
			}
			finally
			{
				if (buildOutDB != null)
				{
					try
					{
						buildOutDB.Dispose();
						buildOutDB = null;
					}
					catch (System.Exception)
					{ }
					finally
					{
						buildOutDB = null;
					}
				}
			}
			return iLayer;
		}

		// Sets Up Build-Out Symbology for the currently active symbol style.
		private IEnumStyleGalleryItem BuildOutStyleItems(string className, string categoryName)
		{
			// Returns the style items of one class and category from the Build-Out.style file in
			// the install folder, adding that file to the document's style gallery when absent.
			// Null comes back when the document is not an ArcMap document, and any other error is
			// rethrown as a critical BuildoutException.
			IStyleGalleryStorage iSGStorage = null;
			IStyleGallery iStyleGallery = null;
			try
			{
				if (!(_Analysis.Document.Document is ESRI.ArcGIS.ArcMapUI.IMxDocument))
				{
					return null;
				}
				// Lower-cased so the comparison below matches gallery entries regardless of case.
				string stStylePath = (Path.Combine(CVInfo.InstallFolder,
					"Build-Out.style")).ToLower();
				iStyleGallery = ((ESRI.ArcGIS.ArcMapUI.IMxDocument)_Analysis.Document.Document).StyleGallery;
				iSGStorage = (IStyleGalleryStorage)iStyleGallery;
				bool bFound = false;
				for (int i = 0; i < iSGStorage.FileCount; i++)
				{
					if (iSGStorage.get_File(i).ToLower().Trim().Equals(stStylePath))
					{
						bFound = true;
						break;
					}
				}
				// Adding only when absent keeps repeated layer creation from adding the file to
				// the gallery twice.
				if (!bFound)
				{
					// Add buildout.Style Colors
					iSGStorage.AddFile(stStylePath);
				}
				return iStyleGallery.get_Items(className, stStylePath, categoryName);
			}
			catch (System.Exception exc)
			{
				throw new BuildoutException("Build-Out Style Error...", exc, ecv_ErrorLevel.Critical);
			}
			finally
			{
				iStyleGallery = null;
				iSGStorage = null;
			}

		}

		// CreateLandUsesStandaloneTable
		// This function defines and instantiates the Land Uses object that with the land uses that the introduced into the analysis
		// by the Designer.

		private IStandaloneTable CreateLandUsesStandaloneTable()
		{
			// Wraps the land-uses object class in a standalone table named by the class alias,
			// with the use-code field for display. Returns null on any failure; the workspace is
			// always disposed.
			BuildOutWorkspace buildOutDB = null;
			ESRI.ArcGIS.Carto.IStandaloneTable iSTable = null;
			try
			{
				buildOutDB = new BuildOutWorkspace(AnalysisWorkspace.GetWorkspaceName(_Analysis, false));
				IObjectClass pObjCls =
					(IObjectClass)(buildOutDB.OpenObjectClass(
					BuildOutWorkspace.cvboObjectClasses.CLASS_LANDUSES));

				iSTable = new StandaloneTableClass();
				iSTable.Table = (ITable)pObjCls;
				iSTable.DisplayField = BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_LANDUSES,
					BuildOutWorkspace.cvboFields.FIELD_USECODE);
				iSTable.Name = pObjCls.AliasName;
			}
			catch (System.Exception)
			{
				iSTable = null;
			}
			finally
			{
				if (buildOutDB != null)
				{
					try
					{
						buildOutDB.Dispose();
						buildOutDB = null;
					}
					catch (System.Exception)
					{ }
					finally
					{
						buildOutDB = null;
					}
				}
			}
			return iSTable;
		}
		#region Component Creation Functions
		// CreateComponents, CreateIndicators, CreateChart, CreateAlerts

		private void CreateComponents(ICVAnalysis an)
		{
			// Create a category within the component manager for this tool's components.
			if (!an.Categories.Contains(DECISIONTOOL_NAME))
			{
				// The category is created first, and the indicators and charts below are filed
				// under the same DECISIONTOOL_NAME.
				an.Categories.NewCategory(DECISIONTOOL_NAME);
			}
			// Create any indicators for tool in component manager
			CreateIndicators(an);
			// Create any alerts for tool in component manager
			CreateAlerts(an);
		}

		/// <summary>
		/// Creates three numeric/spatial indicator pairs on the buildable-area layer, for dwelling
		/// units, buildings and floor area, and one bar chart per pair. Indicators that already
		/// exist by name are reused, so repeated setup creates no duplicates. It needs the
		/// buildable-area layer to resolve.
		/// </summary>
		private void CreateIndicators(ICVAnalysis an)
		{
			// create control width indicators
			string stName = null;
			string stAccess = null;
			string stExpression = null;
			string stLayer = null;
			ICVIndicator iInd1 = null;
			ICVIndicator iInd2 = null;
			ICVLayer cvLayer = null;

			// Get the areas policy layer
			cvLayer = this.BuildableAreaLayer;
			// Layer and attribute names go into each expression text, for example "Sum([
			// Attribute:Buildable Area:DU ])" for a layer named Buildable Area with an attribute
			// named DU.
			stLayer = cvLayer.Name;

			// Build-Out Dwelling Units Indicator
			stName = DECISIONTOOL_NAME + " Numeric Dwelling Units";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_DWELLINGUNITS)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd1 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total number of dwelling units resulting from numeric build-out.",
					"DU", stExpression);
			}
			else
			{
				// An existing indicator is fetched so it can still be passed to the chart call
				// below.
				iInd1 = (ICVIndicator)an.Indicators[stName];
			}


			stName = DECISIONTOOL_NAME + " Spatial Dwelling Units";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_SPATIALDWELLINGUNITS)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd2 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total number of dwelling units placed by spatial build-out.",
					"DU", stExpression);
			}
			else
			{
				iInd2 = (ICVIndicator)an.Indicators[stName];
			}

			// Create a chart (bar graph)
			CreateChart(an, DECISIONTOOL_NAME + " Dwelling Units", "Dwelling Units",
				new ICVElement[] { iInd1, iInd2 });

			// Build-Out Buildings Indicator
			stName = DECISIONTOOL_NAME + " Numeric Buildings";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_BLDGS)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd1 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total number of buildings resulting from numeric build-out.",
					"Buildings", stExpression);
			}
			else
			{
				iInd1 = (ICVIndicator)an.Indicators[stName];
			}


			stName = DECISIONTOOL_NAME + " Spatial Buildings";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_SPATIALBLDGS)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd2 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total number of buildings placed by spatial build-out.",
					"Buildings", stExpression);
			}
			else
			{
				iInd2 = (ICVIndicator)an.Indicators[stName];
			}

			// Create a chart (bar graph)
			CreateChart(an, DECISIONTOOL_NAME + " Buildings", "Buildings",
				new ICVElement[] { iInd1, iInd2 });

			// Build-Out Floor Area Indicator
			stName = DECISIONTOOL_NAME + " Numeric Floor Area";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_FLOORAREA)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd1 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total floor area resulting from numeric build-out.",
					"Floor Area", stExpression);
			}
			else
			{
				iInd1 = (ICVIndicator)an.Indicators[stName];
			}


			stName = DECISIONTOOL_NAME + " Spatial Floor Area";
			if (!an.Indicators.Contains(stName))
			{
				stAccess = cvLayer.Attributes.GetByFieldName(
					BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
					BuildOutWorkspace.cvboFields.FIELD_SPATIALFLOORAREA)).Name;
				stExpression = "Sum([ Attribute:" + stLayer + ":" + stAccess + " ])";
				iInd2 = (ICVIndicator)an.Indicators.NewIndicator(stName, DECISIONTOOL_NAME,
					"Total floor area of buildings placed by spatial build-out.",
					"Floor Area", stExpression);
			}
			else
			{
				iInd2 = (ICVIndicator)an.Indicators[stName];
			}

			// Create a chart (bar graph)
			CreateChart(an, DECISIONTOOL_NAME + " Floor Area", "Floor Area",
				new ICVElement[] { iInd1, iInd2 });
		}

		/// <summary>
		/// Creates a bar chart with one item per element only when no chart of that name exists.
		/// Otherwise, it only hides previous values when a new scenario was flagged.
		/// </summary>
		private void CreateChart(ICVAnalysis an, string sName, string sYLabel, params ICVElement[] elements)
		{
			ICVChart chart = null;
			int cIndex = 0;
			// Colours come from the default scheme by index; cIndex runs 0 to 14 and then wraps,
			// so up to 15 colours cycle.
			CVColorScheme cs = CVChartDefaultSettings.DefaultColorScheme;
			if (!an.Charts.Contains(sName))
			{
				chart = (ICVChart)an.Charts.NewChart(sName, ecv_ChartType.Bar);
				chart.ShowValues = true;
				chart.YLabel = sYLabel;
				chart.Type = ecv_ChartType.Bar;
				chart.Decimals = 0;
				chart.AutoYSize = true;

				// Add the desired indicator elements to the chart.
				foreach (ICVElement element in elements)
				{
					// The item label is seven characters from position 10 of the indicator name.
					// For "Build-Out Numeric Buildings", "Build-Out " fills positions 0 to 9 and
					// the label is "Numeric"; the spatial indicator gives "Spatial".
					chart.NewItem(element, cs.GetColor(cIndex),
						element.Name.Substring(10, 7), -1);
					if (cIndex == 14)
					{
						cIndex = 0;
					}
					else
					{
						cIndex += 1;
					}
				}
			}
			else
			{
				// An existing chart gets HidePrevValues set when NewScenarioCreated is true, and
				// is otherwise left unchanged.
				if (_NewScenarioCreated)
				{
					an.Charts[sName].HidePrevValues = true;
				}
			}
		}

		/// <summary>
		/// Adds the 'Not All Buildings Placed' alert on the buildable-area buildings-difference
		/// attribute if the analysis has no alert of that name. Any error, including an unresolved
		/// layer, is swallowed.
		/// </summary>
		private void CreateAlerts(ICVAnalysis an)
		{
			ICVAttribute cvAttr = null;
			ICVAlert cvAlert = null;
			string sName = null;

			//	Alert - 'Not All Buildings Placed':  If the number of buildings that
			//	couldn't be placed (buildings that didn't fit in the Buildable Area) is > 0,
			//	an alert is displayed.

			sName = "Not All Buildings Placed";
			try
			{
				if (!an.Alerts.Contains(sName))
				{
					cvAttr = this.BuildableAreaLayer.Attributes.GetByFieldName(
						BuildOutWorkspace.FieldName(BuildOutWorkspace.cvboObjectClasses.CLASS_BUILDABLEAREA,
						BuildOutWorkspace.cvboFields.FIELD_BLDGSDIFF));
					cvAlert = (ICVAlert)an.Alerts.NewAlert(sName, ecv_RangeType.Continuous,
						(ICVElement)cvAttr, "Not all of the potential buildings could be placed by spatial build-out.");
					cvAlert.UserMessage = cvAlert.Description;
					((ICVContinuousRange)cvAlert.Range).SetRange(0, 0, 0, true, true, true, true);
					// The range is set to zero with AlertInRange false, so the alert applies to
					// values outside that range, such as a count of 2 unplaced buildings.
					cvAlert.AlertInRange = false;
					// Notifies the analysis that the new alert changed, as with other component
					// changes.
					an.RaiseComponentChanged(new ComponentEventArgs(cvAlert));

				}
			}
			catch (System.Exception)
			{ }
		}

		/// <summary>
		/// Returns the first top-level group layer in the base scenario map that contains the given
		/// layer at any depth, or null.
		/// </summary>
		private ESRI.ArcGIS.Carto.IGroupLayer GetParentLayer(ICVLayer layer)
		{
			ESRI.ArcGIS.Carto.ILayer aLayer = null;
			ESRI.ArcGIS.Carto.ILayer iBOLayer = null;
			ESRI.ArcGIS.Carto.IBasicMap iBasicMap = null;
			int i = 0;
			iBOLayer = (ESRI.ArcGIS.Carto.ILayer)layer.GetArcLayer("");
			// Searches the base scenario map, not the active map passed to SetupAnalysis.
			iBasicMap = _Analysis.Scenarios.BaseScenario.Map;
			for (i = 0; i < iBasicMap.LayerCount; i++)
			{
				aLayer = iBasicMap.get_Layer(i);
				if ((aLayer is ESRI.ArcGIS.Carto.IGroupLayer) && IsChild(aLayer, iBOLayer))
				{
					return (ESRI.ArcGIS.Carto.IGroupLayer)aLayer;
				}
			}
			return null;
		}

		/// <summary>
		/// Depth-first search through composite layers. It compares layer references, and returns
		/// false for a parent that is not composite or has no match.
		/// </summary>
		private bool IsChild(ESRI.ArcGIS.Carto.ILayer parent, ESRI.ArcGIS.Carto.ILayer layer)
		{
			if (parent is ESRI.ArcGIS.Carto.ICompositeLayer)
			{
				int i = 0;
				ESRI.ArcGIS.Carto.ILayer aLayer = null;
				ESRI.ArcGIS.Carto.ICompositeLayer iComp = (ESRI.ArcGIS.Carto.ICompositeLayer)parent;
				for (i = 0; i < iComp.Count; i++)
				{
					aLayer = iComp.get_Layer(i);
					// A direct child matches at once; otherwise each child is searched recursively
					// before the next sibling.
					if (aLayer == layer)
					{
						return true;
					}
					if (IsChild(aLayer, layer))
					{
						return true;
					}
				}
			}
			else
			{
				return false;
			}
			return false;
		}
		#endregion Component Creation Functions


		#endregion "Private - Build-Out Decision Tool Specific Methods"

		#endregion
	}

	#endregion
}
