using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using ESRI.ArcGIS;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.DataSourcesGDB;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.CartoUI;
using ESRI.ArcGIS.Output;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.DataSourcesOleDB;

using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using Microsoft.VisualBasic;
using RenmeLix.ExcelUtil;
using ESRI.ArcGIS.ADF;
using System.Drawing;

using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Abstract class describes collection of ArcMap/ArcGIS related functions.
	/// </summary>
	public abstract class ArcHelper
	{
		[DllImport("GDI32.dll")]
		public static extern int GetDeviceCaps(
			int hdc, // handle to DC
			int nIndex // index of capability
			);

		[DllImport("User32.dll")]
		public static extern int ReleaseDC(
			int hWnd, // handle to window
			int hDC // handle to DC
			);
		
		[DllImport("User32.dll")]
		public static extern int GetDC(
			int hWnd // handle to window
			);

		#region Private Member Variables
		const uint STREAM_SEEK_SET = 0;
		const uint STREAM_SEEK_CUR = 1;
		const uint STREAM_SEEK_END = 2;
		#endregion

		#region Public Methods
		/// <summary>
		/// Converts hashtable to property set. Do not use for property sets that contain
		/// other property sets, as their structure will not be preserved
		/// </summary>
		/// <param name="d"></param>
		/// <returns></returns>
		public static IPropertySet ToPropertySet(IDictionary d)
		{
			IPropertySet ps = null;
			object val = null;

			ps = new ESRI.ArcGIS.esriSystem.PropertySetClass();

			// Nested dictionaries become nested property sets. Keys are converted with
			// Convert.ToString, so keys 1 and "1" collide.
			foreach(object k in d.Keys)
			{
				val = d[k];
				if (val is IDictionary)
					val = ToPropertySet((IDictionary)val);
				ps.SetProperty(Convert.ToString(k), val);
			}

			return ps;
		}

		/// <summary>
		/// Converts property set into hash table. Takes into account the possibility of
		/// embedded property sets
		/// </summary>
		/// <param name="props">The source property set</param>
		/// <returns>Returns a hash table with same contents as property set</returns>
		public static IDictionary ToHashTable(IPropertySet props)
		{
			System.Collections.Hashtable ht = new Hashtable();
			
			object names = null;
			object values = null;
			System.Array aNames = null;
			System.Array aValues = null;

			int i = 0;

			string k = null;
			object v = null;


			props.GetAllProperties(out names, out values);

			aNames = (System.Array)names;
			aValues = (System.Array)values;

			//Add returns an error for duplicate keys so don't use shortcut method
			for(i=0; i < aNames.Length; i++)
			{
				k = Convert.ToString(aNames.GetValue(i));
				v = aValues.GetValue(i);

				if (v is IPropertySet)
					v = ToHashTable((IPropertySet)v);

				// The indexer is used so a repeated name overwrites the earlier value instead of
				// throwing.
				ht[k] = v;
			}

			return ht;
		}


		/// <summary>
		/// Gets the ArcMap Editor extension
		/// </summary>
		/// <param name="app"></param>
		/// <returns></returns>
		public static IEditor GetEditorExt(IApplication app)
		{
			try
			{
				IExtension pExt = ArcHelper.FindMxExtension(app, "esriEditor.Editor");
				if (pExt == null)
					throw new ArcException("Can't find ArcMap Editor extension");
				else
					return (IEditor)pExt;
			}
			catch(Exception e)
			{
				throw new ArcException("Error getting ArcMap Editor extension", e);
			}
		}
 

		public static void StartEditingScenario(ICVScenario scenario)
		{
			try
			{
				scenario.Analysis.Document.ActivateMap(scenario.Name);

				IWorkspace dynaWorkspace = null;
				IApplication app = scenario.Analysis.Document.Document.Parent as IApplication;
								
				ICVApplication s360Ext = ArcHelper.GetS360Extension(app);
				using (ComReleaser cr = new ComReleaser())
				{
					AnalysisWorkspace acvw = null;
					cr.ManageLifetime(acvw);
					try
					{
						acvw = new AnalysisWorkspace(s360Ext.ActiveAnalysis);
						dynaWorkspace = acvw.AOWorkspace;
						ArcHelper.StartArcEditing(app, dynaWorkspace);
					}
					catch (Exception)
					{
						// If the analysis workspace cannot be opened, editing starts in the
						// workspace of the first dynamic layer.
						foreach (ICVLayer layer in scenario.Analysis.Layers)
						{
							if (layer.IsDynamic)
							{
								dynaWorkspace = GetWorkspace(layer);
								break;
							}
						}

						ArcHelper.StartArcEditing(app, dynaWorkspace);

					} 
				}		
			}
			catch (WorkspaceNotAvailableException wnave)
			{
				string errMsg = "The Scenario Geodatabase for dynamic layers is not available to edit." + Environment.NewLine;
                errMsg += "Check that at least one layer is dynamic and " + Environment.NewLine;
                errMsg += "that the datasource for each layer is correct.";

				// A missing workspace is shown as a warning and does not throw.
				CVError.ShowError(null, errMsg, wnave, ecv_ErrorLevel.Warning);

			}
			catch (Exception e)
			{
                throw new ArcException("Error Starting CV Edit session...", e);
			}
		}



		public static void StartArcEditing(IApplication app, IWorkspace aWksp)
		{
			try
			{
                ArcHelper.GetEditorExt(app).StartEditing(aWksp);
			}
			catch(Exception e)
			{
				// Failure to start editing becomes WorkspaceNotAvailableException, which callers
				// treat as a warning.
				throw new WorkspaceNotAvailableException("Can't start editing", e, ecv_ErrorLevel.Warning);
			}

            try
            {
                // Show create feature window
                ShowToolbar(app, "{605F0528-1B64-4862-93B1-484A2C534EA3}", esriDockFlags.esriDockFloat);
                SetCurrentTool(app, "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}");
                ShowCreateFeatureWindow(app, true); //show it!!
            }
            catch (Exception) { }
		}

		/// <summary>
		/// Gets the editor's state. Return true if editor state is edit else false
		/// </summary>
		/// <param name="app"></param>
		/// <returns></returns>
		public static bool GetEditorEnabled(IApplication app)
		{
			if (ArcHelper.GetEditorExt(app).EditState == esriEditState.esriStateEditing)
				return true;
			else
				return false;
		}

		public static void ShowCreateFeatureWindow(IApplication app, bool makeVisible)
		{
			IDockableWindow createWindow = ArcHelper.GetDockableWindow(app, "esriEditor.CreateFeatureDockWin");
            if (createWindow != null)
            {
                createWindow.Show(makeVisible);
            }

		}

		public static void SetCurrentEditLayer(IApplication app, IFeatureLayer featLayer)
		{
			IEditor3 pEditor = ArcHelper.GetEditorExt(app) as IEditor3;
			if (pEditor == null) return;
			IEditTemplate editTemplate = null;
            // The first template whose layer is this layer becomes current; with no match the
            // current template stays.
            for (int i = 0; i < pEditor.TemplateCount; i++ )
            {
                editTemplate = pEditor.get_Template(i);
                if (editTemplate.Layer == featLayer)
                {
                    pEditor.CurrentTemplate = editTemplate;
                    break;
                }
            }

		}

		public static bool WorkspacesEqual(IWorkspaceName wsn1, IWorkspaceName wsn2)
		{
			// Paths are compared case-insensitively; type and factory must match exactly.
			if (wsn1.PathName.ToLower() == wsn2.PathName.ToLower() &&
				wsn1.Type == wsn2.Type &&
				wsn1.WorkspaceFactoryProgID == wsn2.WorkspaceFactoryProgID)
				return true;
			else
				return false;
		}
 
		
		/// <summary>
		/// Wrapper around iApplication.FindExtensionByCLSID method
		/// </summary>
		/// <param name="app">Active IApplication</param>
		/// <param name="sUID">Guid of extension to be located</param>
		/// <returns>Located extension or Nothing</returns>
		public static ESRI.ArcGIS.esriSystem.IExtension FindMxExtension(IApplication app, string sUID)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.UID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sUID;
				return  app.FindExtensionByCLSID(pUID);
			}
			catch (Exception e)
			{
				throw new ArcException("Error finding MX Extension: "+ sUID, e);
			}
		}

		public static IDockableWindow GetDockableWindow(IApplication app, string sWindowId)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.UID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sWindowId;
				return ((IDockableWindowManager)app).GetDockableWindow(pUID);
			}
			catch(Exception e)
			{
				throw new ArcException("Error Getting Dockable Window", e);
			}
		}

		/// <summary>
		/// Exceutes a ESRI command in an IApplication
		/// </summary>
		/// <param name="App">Active IApplication</param>
		/// <param name="sUID">ESRI command to execute</param>
		public static void ExecuteCommandItem(IApplication app, string sUID)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.IUID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sUID;
				app.Document.CommandBars.Find(pUID, false, false).Execute();
			}
			catch(Exception e)
			{
				throw new ArcException("Error Executing ArcMap command: "+ sUID, e);
			}
		}

		public static ICVApplication GetS360Extension(IApplication app)
		{
			return (ICVApplication)ArcHelper.FindMxExtension(app, "RenmeLix.MxExtension.MxExtension");
		}

		/// <summary>
		/// Sets the current ESRI Tool as active
		/// </summary>
		/// <param name="App">Active IApplication</param>
		/// <param name="sUID">Guid of tool to be located and activated</param>
		public static void SetCurrentTool(IApplication app, string sUID)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.IUID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sUID;
				ICommandItem pCItem = app.Document.CommandBars.Find(pUID, false, false);
				app.CurrentTool = pCItem;
			}
			catch(Exception e)
			{
				throw new ArcException("Error Executing ArcMap command: " + sUID, e);
			}
		}

		/// <summary>
		/// Converts the datasets and dataframes from a template scenario to an analysis 
		/// workspace and conformes the target dataframe to have the same layers as the template dataframe
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning transfer and conform operations</param>
		/// <param name="TemplateMap">Template dataframe</param>
		/// <param name="Map">Target dataframe</param>
		public static bool ConformDatasets(ICVAnalysis analysis, IBasicMap Map, IBasicMap TemplateMap)
		{
			return ConformDatasets(analysis,Map,TemplateMap, false);
		}

		/// <summary>
		/// Conforms the datasets
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning transfer and conform operations</param>
		/// <param name="Map">Target dataframe</param>
		/// <param name="TemplateMap">Template dataframe</param>
		/// <param name="maintainExtent">boolean flag indicating if the extent of the map sould be maintained</param>
		public static bool ConformDatasets(ICVAnalysis analysis, IBasicMap Map, IBasicMap TemplateMap, bool maintainExtent)
		{
			try
			{
				// The visible extent is saved first, because rebuilding layers can move it.
				IEnvelope visibleExtent = ((IActiveView) Map).Extent;
				ConformLayers(analysis,Map,TemplateMap);
				ConformTables(analysis,Map,TemplateMap);

				if (maintainExtent)
				{
					IActiveView av = (IActiveView) Map;

					// The saved extent is restored only when maintainExtent is set and the extent
					// changed.
					if (!av.Extent.Equals(visibleExtent))
						av.Extent = visibleExtent;
				}

				return true;
			}
			catch(Exception e)
			{
				throw new ArcException("Error conforming scenario", e);
			}
		}

		/// <summary>
		/// Rebuilds the layers of the target dataframe as copies of the template dataframe layers
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layers</param>
		/// <param name="Map">Target dataframe</param>
		/// <param name="TemplateMap">Template dataframe</param>
		public static void ConformLayers(ICVAnalysis analysis, IBasicMap Map, IBasicMap TemplateMap)
		{
			ICVLayer cvLyr = null;
			int LID = 0;

			// Turn Docevents off 
			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			// Events and drawing are held while the map is cleared and rebuilt; the finally block
			// restores both and the saved event setting.
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			// Turn off drawing as well
			((IMap)Map).DelayEvents(true);
			((IMap)Map).DelayDrawing(true);

			ILayerExtensions lyrExtsCopy;
			IEnvelope visibleExtent = ((IActiveView)Map).Extent;

			try
			{
				Map.ClearLayers();

				ILayer lyr = null;
				// Template layers are added last to first because AddLayer puts each one at the
				// top, which keeps the template order.
				for (int i = TemplateMap.LayerCount - 1; i >= 0; i--)
				{
					lyr = TemplateMap.get_Layer(i);
					LID = GetLayerId(lyr);
					if (LID >= 0)
						cvLyr = analysis.Layers[LID];
					else
						cvLyr = analysis.Layers[lyr.Name];

					if (cvLyr != null && cvLyr.IsDynamic)
					{
						// Linked dynamic layers stay unfiltered; unlinked ones are filtered to
						// this map's scenario.
						string s = cvLyr.IsLinked ? "" : Map.Name;
						ILayer lyrCopy = CopyLayer(ref lyr, s);
						lyrExtsCopy = (ILayerExtensions)lyrCopy;
						CopyLayerProperties((ILayerExtensions)lyr, ref lyrExtsCopy);
						lyr = lyrCopy;
					}
					else if (lyr is IGroupLayer)
					{
						ICompositeLayer compLyrSrc = (ICompositeLayer)lyr;
						ICompositeLayer compLyrCopy = (ICompositeLayer)CopyLayer(ref lyr, Map.Name);
						ConformGroupSubLayers(analysis, compLyrSrc, compLyrCopy, Map.Name);
						lyr = (ILayer)compLyrCopy;
					}
					else
					{
						// If the copy fails, the template layer itself is added
						try
						{
							// Static layers are copied without a filter.
							ILayer lyrCopy = CopyLayer(ref lyr, "");
							if (lyrCopy is ILayerExtensions)
							{
								lyrExtsCopy = (ILayerExtensions)lyrCopy;
								CopyLayerProperties((ILayerExtensions)lyr, ref lyrExtsCopy);
							}
							lyr = lyrCopy;
						}
						catch (Exception) { }
					}

					Map.AddLayer(lyr);
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error conforming layers", e);
			}
			finally
			{
				// The extent is put back because clearing and adding layers can move it.
				if (((IActiveView)Map).Extent != visibleExtent)
					((IActiveView)Map).Extent = visibleExtent;

				((IMap)Map).DelayEvents(false);
				((IMap)Map).DelayDrawing(false);

				analysis.Document.RefreshTOC(Map);
				analysis.ActiveDocumentEvents = docEvents; 
			}
		}

		/// <summary>
		/// Copies the off scenario layer properties and layer props to target
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="compLyrSrc">off scenario layer</param>
		/// <param name="compLyrCopy">target layer</param>
		/// <param name="mapName">target dataframe name</param>
		public static void ConformGroupSubLayers(ICVAnalysis analysis, ICompositeLayer compLyrSrc, ICompositeLayer compLyrCopy, string mapName)
		{
			for (int i = 0; i < compLyrSrc.Count; i++)
			{
				ILayer lyr = compLyrSrc.get_Layer(i);
				ILayer rlyr = compLyrCopy.get_Layer(i);
				if (lyr is ILayerExtensions)
				{
					ILayerExtensions rlyrExts = (ILayerExtensions)rlyr;
					ArcHelper.CopyLayerProperties((ILayerExtensions)lyr, ref rlyrExts);
				}

				if (lyr is IDataLayer)
				{
					int lid;
					ICVLayer cvlyr = null;
					lid = ArcHelper.GetLayerId(lyr);
					if (lid >= 0)
					{
						cvlyr = (ICVLayer)analysis.Layers[lid];
					}
					else
					{
						cvlyr = (ICVLayer)analysis.Layers[lyr.Name];
					}
					// Only dynamic, unlinked sub-layers get this map's scenario filter.
					if (cvlyr != null && cvlyr.IsDynamic && (!cvlyr.IsLinked))
					{
						ArcHelper.SetDefinitionExpression((ITableDefinition)rlyr, mapName);
					}
				}
				else if (lyr is ICompositeLayer)
				{
					ConformGroupSubLayers(analysis, (ICompositeLayer)lyr, (ICompositeLayer)rlyr, mapName);
				}

			}
		}

		public static void ConformTables(ICVAnalysis analysis, IBasicMap Map, IBasicMap TemplateMap)
		{
			ICVLayer cvtbl = null;
			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			  analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			int i= 0;
			try
			{
				IStandaloneTableCollection targetStCol;
				targetStCol = (IStandaloneTableCollection)Map;
				// Delete all tables in target.
				targetStCol.RemoveAllStandaloneTables();
				IStandaloneTableCollection templateStCol = (IStandaloneTableCollection)TemplateMap;
				IStandaloneTable copyTable = null;
				
				for (i=0; i< templateStCol.StandaloneTableCount; i ++)
				{
					copyTable = templateStCol.get_StandaloneTable((int)i);
					cvtbl = (ICVLayer)analysis.Layers[copyTable.Name];
					if (cvtbl != null && cvtbl.IsDynamic)
					{
						string s = cvtbl.IsLinked ? "" : Map.Name;
						copyTable = ArcHelper.CopyTable(copyTable, s);
					}
					else
					{
						copyTable = ArcHelper.CopyTable(copyTable, "");
					}
					targetStCol.AddStandaloneTable(copyTable);
				}

			}
			catch(Exception e)
			{
				throw new ArcException("Error confroming tables", e);
			}
			finally
			{
				  analysis.ActiveDocumentEvents = docEvents;
			}
		}

		/// <summary>
		/// Conforms layers from the template dataframe to all the other scenario dataframes
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="templateDataFrameName">name of the source dataframe</param>
		/// <param name="layerIDs">list of CV layer IDs to conform</param>
		/// <param name="refreshMap">refresh the other dataframes when done</param>
		/// <returns></returns>
		public static bool ConformLayers(ICVAnalysis analysis, string templateDataFrameName, List<int> layerIDs, bool refreshMap)
		{
			bool         ret = true;
			bool         copied = false;

			ILayer              alayer, targetLayer;
			IGroupLayer         group, rgroup;
			ILayerEffects       srcEffects, trgEffects;
			ILayerEffectDIM     trgDim, srcDim;
			IBasicMap           map;

			IBasicMap templateMap = analysis.Scenarios[templateDataFrameName].Map;
			if (templateMap == null)
				return false;

			// Turn off docevents for performance
			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

			ESRI.ArcGIS.esriSystem.UID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
			pUID.Value = "{BB6A78CA-9C28-4F75-899F-DFF65174082C}";

			IEnumLayer enumLayer = templateMap.get_Layers(pUID, true);

			try
			{
				foreach (int layerID in layerIDs)
				{
					alayer = GetLayer(enumLayer, layerID);
					group = alayer as IGroupLayer;
					if (alayer != null)
					{
						foreach (ICVScenario scen in analysis.Scenarios)
						{
							// The template map itself is skipped; names match without regard to
							// case.
							if (scen.Name.ToLower() == templateDataFrameName.ToLower())
								continue;
						
							map = scen.Map;
							copied = true;
							// Group layers that already exist in the target get the template's
							// display state copied; only layers missing there are replaced by a
							// copy.
							if (group != null)
							{
								// Group layers are shared across scenarios, so just copy their state
								rgroup = GetLayer(map.get_Layers(pUID, true), layerID) as IGroupLayer;
								if (rgroup != null)
								{
									rgroup.Expanded = group.Expanded;
									rgroup.MaximumScale = group.MaximumScale;
									rgroup.MinimumScale = group.MinimumScale;
									rgroup.Name = group.Name;
									rgroup.ShowTips = group.ShowTips;
									rgroup.Visible = group.Visible;

									srcEffects = (ILayerEffects)group;
									trgEffects = (ILayerEffects)rgroup;
									if (trgEffects.SupportsBrightnessChange)
										trgEffects.Brightness = srcEffects.Brightness;
									if (trgEffects.SupportsContrastChange)
										trgEffects.Contrast = srcEffects.Contrast;
									if (trgEffects.SupportsTransparency)
										trgEffects.Transparency = srcEffects.Transparency;

									trgDim = rgroup as ILayerEffectDIM;
									srcDim = group as ILayerEffectDIM;
									if (trgDim != null && srcDim != null)
										trgDim.DimPercentage = srcDim.DimPercentage;

									copied = false;
								}
							}
							if (copied)
							{
								ILayer layercopy = CopyLayer(ref alayer, "");

								ILayerExtensions extcopy = layercopy as ILayerExtensions;
								if (extcopy != null)
								{
									CopyLayerProperties((ILayerExtensions)alayer, ref extcopy);
								}

								ICVLayer cvlyr = analysis.Layers[layerID];
								if (cvlyr != null)
								{
									targetLayer = cvlyr.GetArcLayer(scen.Name) as ILayer;
									if (cvlyr.IsDynamic && !cvlyr.IsLinked)
									{
										ITableDefinition tableDef = layercopy as ITableDefinition;
										if (tableDef != null)
											SetDefinitionExpression(tableDef, scen.Name);
									}
								}
								else
								{
									targetLayer = GetLayer(map.get_Layers(pUID, true), layerID);
								}

								if (targetLayer != null)
								{
									int layerIndex;
									IGroupLayer parentGroup;
									// The old layer's position is saved first so the copy goes
									// back in the same slot and group.
									GetLayerPosition(map, targetLayer, out layerIndex, out parentGroup);

									map.DeleteLayer(targetLayer);

									// Insert the new copy at the same position
									if (parentGroup != null)
										((IMapLayers)map).InsertLayerInGroup(parentGroup, layercopy, false, layerIndex);
									else
										((IMapLayers)map).InsertLayer(layercopy, false, layerIndex);
								}
								else
								{
									// A missing target layer stops the whole run and returns
									// false.
									ret = false;
									break;
								}
							}
						}
					}
					else
						ret = false;

					if (!ret)
					break;
				}

				if (refreshMap && ret)
				{
					foreach (ICVScenario scen in analysis.Scenarios)
					{
						if (scen.Name.ToLower() != templateDataFrameName.ToLower())
							((IActiveView)scen.Map).Refresh();
					}
				}
			}
			catch
			{
				ret = false;
			}

			// Put docevents back
			analysis.ActiveDocumentEvents = docEvents;
			return ret;
		}

		/// <summary>
		/// Conforms layers from one dataframe to other dataframes in the scenario
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="srcMap">source dataframe</param>
		/// <param name="layerIDs">list of CV layer IDs to conform</param>
		/// <param name="targetMap">target dataframe</param>
		/// <returns></returns>
		public static bool ConformLayers(ICVAnalysis analysis, IMap srcMap, List<int> layerIDs, IMap targetMap)
		{
			bool         ret = true;
			bool         copied = false;

			ILayer              alayer, targetLayer;
			ILayerEffects       srcEffects, trgEffects;
			ILayerEffectDIM     srcDim, trgDim;

			if (srcMap == null)
				return false;

			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			  analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;

				// also need the UID of the group layer class, pieces
				// of these will be used for enumerator selects at various points
				ESRI.ArcGIS.esriSystem.UID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = "{BB6A78CA-9C28-4F75-899F-DFF65174082C}";

				IEnumLayer enumLayer;

				// The enumerator will be used to locate the template group layer within the
				// list of layers within the source dataframe
				IEnumLayer enumLayerSource = srcMap.get_Layers(pUID, true);


				IObjectCopy objCopy = new ObjectCopyClass();

				try
				{
					foreach (int layerID in layerIDs)
					{
						// Get the layer indicated by the ID in the source map
						alayer = GetLayer(enumLayerSource, layerID);

						// If a goup layer was located ..
						IGroupLayer group = alayer as IGroupLayer;
						if (alayer != null)
						{
							// Set the copied flag to true. If no group layer is found in the scenario, 
							// the layer will be copied 
							copied = true;
					
							// group is not null if alayer is a IGroupLayer
							if (group != null)
							{
								// Initialize an enumerator by selecting OD layers from the targetMap
								enumLayer = targetMap.get_Layers(pUID, true);

								// This statement will look for a layer with a matching CV layer ID in the targetmap
								IGroupLayer tgroup = GetLayer(enumLayer, layerID) as IGroupLayer;


								// This method assumes that the group layer will be in all scenario dataframes, whether it's overriden or not.
								if (tgroup != null)
								{
									tgroup.Expanded = group.Expanded;
									tgroup.MaximumScale = group.MaximumScale;
									tgroup.MinimumScale = group.MinimumScale;
									tgroup.Name = group.Name;
									tgroup.ShowTips = group.ShowTips;
									tgroup.Visible = group.Visible;

									srcEffects = (ILayerEffects)group;
									trgEffects = (ILayerEffects)tgroup;
									if (trgEffects.SupportsBrightnessChange)
										trgEffects.Brightness = srcEffects.Brightness;
									if (trgEffects.SupportsContrastChange)
										trgEffects.Contrast = srcEffects.Contrast;
									if (trgEffects.SupportsTransparency)
										trgEffects.Transparency = srcEffects.Transparency;

									trgDim = tgroup as ILayerEffectDIM;
									if (trgDim != null)
									{
										srcDim = group as ILayerEffectDIM;
										trgDim.DimPercentage = srcDim.DimPercentage;
									}

									copied = false;
								}
							}
       
							if (copied)
							{
								ILayer layercopy = CopyLayer(ref alayer, "");

								ILayerExtensions extcopy = layercopy as ILayerExtensions;
								if (extcopy != null)
								{
									CopyLayerProperties((ILayerExtensions)alayer, ref extcopy);
								}


								// Figure out which layer we need to delete
								enumLayer = targetMap.get_Layers(pUID, true);
								targetLayer = GetLayer(enumLayer, layerID);

								ICVLayer cvlyr = analysis.Layers[layerID];
								if (cvlyr != null)
								{
									targetLayer = cvlyr.GetArcLayer(targetMap.Name) as ILayer;

									if (cvlyr.IsDynamic && !cvlyr.IsLinked)
									{
										ITableDefinition tableDef = layercopy as ITableDefinition;
										if (tableDef != null)
											SetDefinitionExpression(tableDef, targetMap.Name);
									}

								}
								else
								{
									enumLayer = targetMap.get_Layers(pUID, true);
									targetLayer = GetLayer(enumLayer, layerID);
								}

								// If it was a valid layer, lets delete it and insert the copied layer
								// at the same location
								if (targetLayer != null)
								{
									int layerIndex;
									IGroupLayer parentGroup;
									GetLayerPosition((IBasicMap)targetMap, targetLayer, out layerIndex, out parentGroup);

									targetMap.DeleteLayer(targetLayer);

									// Insert the new copy at the same position
									if (parentGroup != null)
										((IMapLayers)targetMap).InsertLayerInGroup(parentGroup, layercopy, false, layerIndex);
									else
										((IMapLayers)targetMap).InsertLayer(layercopy, false, layerIndex);
								}
								else
								{
									ret = false;
									break;
								}

								System.Runtime.InteropServices.Marshal.ReleaseComObject(enumLayer);
							}
						}


						else
							ret = false;

						if (!ret)
						break;
					}

					// Clean up PIAs ... 
					System.Runtime.InteropServices.Marshal.ReleaseComObject(objCopy);
					System.Runtime.InteropServices.Marshal.ReleaseComObject(enumLayerSource);
				}

				catch
				{
					ret = false;
				}

			// Put docevents back
			analysis.ActiveDocumentEvents = docEvents;


		  return ret;
		}

		public static ILayer CopyLayer(ref ILayer aLyr, string mapName)
		{
			try
			{
				if (aLyr != null)
				{
					object cloneLayer;
					IObjectCopy objCopy;

					objCopy = (IObjectCopy)new ObjectCopyClass();
					cloneLayer = objCopy.Copy(aLyr);

					// An empty mapName keeps the cloned expression; a name filters the clone to
					// that scenario.
					if (aLyr is ITableDefinition &&
						mapName != "")
						 SetDefinitionExpression((ITableDefinition)cloneLayer, mapName);

					return (ILayer) cloneLayer;
				}
				// A null layer gives null, not an exception.
				return null;
			}
			catch(Exception e)
			{
				throw new ArcException("Error cloning CV layer", e);
			}
		}

		public static IStandaloneTable CopyTable(IStandaloneTable aSTbl, string mapName)
		{
			IStandaloneTable    cloneLayer;
 
			try
			{
				if (aSTbl != null)
				{
					IObjectCopy objCopy;

					objCopy = (IObjectCopy)new ObjectCopyClass();
					cloneLayer = (IStandaloneTable) objCopy.Copy(aSTbl);

					// Tables are always refiltered, so an empty mapName clears the clone's
					// expression.
					SetDefinitionExpression((ITableDefinition)cloneLayer, mapName);
					return cloneLayer;
				}
				return null;
			}
			catch (Exception e)
			{
				throw new ArcException("Error copying CV table", e);
			}
		}

		public static void CopyLayerProperties(ILayerExtensions aLyrExts, ref ILayerExtensions aLyrExtsCopy)
		{
			//
			// When copying source layer to target layer, making sure to stick property set in both instances
			//
			try
			{
				if(aLyrExts != null && aLyrExts != null)
				{
					ILayerPropertiesExtension lyrProps = GetLayerPropertyExtension(aLyrExts);
					if(lyrProps != null)
					{
						object names = null;
						object values = null;
						((IPropertySet)lyrProps).GetAllProperties(out names, out values);

						ILayerPropertiesExtension lyrPropsCopy = GetLayerPropertyExtension(aLyrExtsCopy);
						if (lyrPropsCopy == null)
						{
							// A copy without a properties extension gets a new one, so the layer
							// ID travels with the copy.
							lyrPropsCopy = new LayerPropertiesExtension();
							aLyrExtsCopy.AddExtension(lyrPropsCopy);
						}
						((IPropertySet)lyrPropsCopy).SetProperties(names, values);
					}
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Copy LayerPropertiesExtension Error...", e);
			}
		}

		public static ILayerPropertiesExtension GetLayerPropertyExtension(ILayerExtensions LyrExts)
		{
			try
			{
				int i = 0;
				object oExt = null;
	   
				// Only the first properties extension on the layer is returned.
				for(i = 0; i < LyrExts.ExtensionCount; i++)
				{
					oExt = LyrExts.get_Extension(i);
					if (oExt is ILayerPropertiesExtension)
						return  (ILayerPropertiesExtension)oExt;
				}
			}
			catch(Exception e)
			{
				throw new ArcException("error getting layerpropertiesextension", e);
			}
			return null;
		}

		public static void SetQueryDefs(ICVAnalysis analysis, object layer)
		{
			ICVLayer cvLyr = null;

			if (layer is ILayer)
			{
				int layerID = GetLayerId((ILayer)layer);
				if (layerID >= 0)
					cvLyr = analysis.Layers[layerID];
			}
			else if (layer is IStandaloneTable)
			{
				string tableName = ((IStandaloneTable)layer).Name;
				cvLyr = analysis.Layers[tableName];
			}

			// Linked layers keep their expressions. Every other layer is filtered to each
			// scenario's name.
			if (cvLyr != null && !cvLyr.IsLinked)
			{
				foreach (ICVScenario scen in analysis.Scenarios)
				{
					// The ILayer argument is reused to hold each scenario's layer.
					layer = cvLyr.GetArcLayer(scen.Name);
					if (layer is ITableDefinition)
					{
						SetDefinitionExpression((ITableDefinition)layer, scen.Name);
					}
				}
			}
		}

		public static IWorkspace GetWorkspace(ICVLayer layer)
		{
			try
			{
				// GetArcLayer("") returns the default layer; any failure, such as a non-dataset
				// layer, returns null.
				return ((IDataset)layer.GetArcLayer("")).Workspace;
			}
			catch (Exception)
			{
				return null;
			}

		}

		/// <summary>
		/// Tests whether the workspace type is IMS, AGS, WMS or WCS
		/// </summary>
		/// <param name="layer">dynamic CV layer type </param>
		/// <returns></returns>
		public static bool IsServiceLayer(ICVLayer layer)
		{
			switch (layer.SourceProps.WorkspaceProperties.Type)
			{
				case ecv_WorkspaceType.IMS:
					return true;
				case ecv_WorkspaceType.AGS:
					return true;
				case ecv_WorkspaceType.WMS:
					return true;
				case ecv_WorkspaceType.WCS:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Image service and map service layers can't be used in formulas.
		/// </summary>
		/// <param name="layer"></param>
		/// <returns></returns>
		public static bool CanUseServiceLayerInFormulas(ICVLayer layer)
		{
			if (IsServiceLayer(layer))
			{
				switch  (layer.SourceType) 
				{
					case ecv_DatasetType.ImageService:
						return false;
					case ecv_DatasetType.MapService:
						return false;
					default:
						return true;
				}
			}
			return true; 
		}

		public static bool IsSDELayer(ICVLayer layer)
		{
			try
			{
				// Layers whose dataset or workspace cannot be read count as non-SDE.
				IDataset dataset = (IDataset)layer.GetArcLayer("");

				if (dataset.Workspace.Type == esriWorkspaceType.esriRemoteDatabaseWorkspace && !IsServiceLayer(layer))
					return true;
				
			}
			catch (Exception)
			{
			}
			return false;
		}

		public static bool IsDataLayerDynamic(ICVAnalysis an, IDataLayer aDLayer)
		{
			using (ComReleaser cr = new ComReleaser())
			{
				// isdatalayer static or dynamic
				AnalysisWorkspace acvw = new AnalysisWorkspace(an);
				cr.ManageLifetime(acvw);
				if (aDLayer is IDataLayer2)
				{
					if (!acvw.InCVWorkspace((IDataLayer2)aDLayer))
						return false;
				}
				else
				{
					return false;
				}

				// A layer counts as dynamic only if it lives in the analysis workspace and has the
				// scenario field.
				if (((ITableFields)aDLayer).FindField(AnalysisWorkspace.ScenarioFieldName) < 0)
					return false;
			}

			return true;
		}

		public static System.Collections.ICollection GetOrderedLayers(IBasicMap aMap)
		{
			System.Collections.ArrayList list = new ArrayList();  // return list of CVLayerIds and STable Names in proper order
			try
			{
				ILayer lyr = null;
				int iLayerIdForLyr = 0;
				
				// add layers 
				IEnumLayer mainlayers = ArcHelper.GetLayers(aMap);
				if (mainlayers != null)
				{
					mainlayers.Reset();
					lyr = mainlayers.Next();
					while (lyr != null)
					{
						iLayerIdForLyr = GetLayerId(lyr); // Get our unique cv id
						if (iLayerIdForLyr != -1)
						{
							list.Add(iLayerIdForLyr); // store it
						}
						lyr = mainlayers.Next();
					}
				}
				//add stables
				IStandaloneTableCollection tblcol = (IStandaloneTableCollection) aMap;
				int j = 0;
				for (j=0; j< tblcol.StandaloneTableCount; j++)
				{
					// add just the name
					list.Add(tblcol.get_StandaloneTable(j).Name);
				}

				// CVLayerIds and stable names in order!
			}
			catch (Exception)
			{}
			return list;
		}

		/// <summary>
		/// Locates the scenario map that contains the layer
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the scenario extensions</param>
		/// <param name="layer"></param>
		/// <returns></returns>
		public static ICVScenario FindScenario(ICVAnalysis analysis, IDataLayer layer)
		{
			// Standalone tables are matched by reference through the table overload.
			if (layer is IStandaloneTable)
				return FindScenario(analysis, (IStandaloneTable)layer);

			foreach (ICVScenario s in analysis.Scenarios)
				foreach (ILayer lyr in ArcHelper.GetLayerArray(s.Map))
					if ((object)lyr == (object)layer) //comparing to see if this layer is one of the lsit of layers we are checking.
						return s;

			return null;
		}

		public static ICVScenario FindScenario(ICVAnalysis analysis, IStandaloneTable table)
		{
			IBasicMap aMap = null;
			IStandaloneTableCollection aCol = null;

			foreach(ICVScenario s in analysis.Scenarios)
			{
				aMap = s.Map;
				if (aMap is IStandaloneTableCollection)
				{
					aCol = (IStandaloneTableCollection)aMap;
					for(int i = 0; i < aCol.StandaloneTableCount; i++)
					{
						if(aCol.get_StandaloneTable(i) == table)
							return s;
					}
				}
			}
			return null;
		}

		public static ICVScenario FindScenarioByLayerExtension(ICVAnalysis analysis, IDataLayer layer)
		{
			ICVScenario scenario = null;

			int layerID = ArcHelper.GetLayerId((ILayer)layer);
			if (layerID != -1)
			{
				//Check the current map first
				if (analysis.ActiveMapIsScenario && ArcHelper.GetLayer(analysis.Document.ActiveMap, layerID) != null)
				{
					foreach (ICVScenario s in analysis.Scenarios)
					{
						if (s.Map == analysis.Document.ActiveMap)
						{
							scenario = s;
							break;
						}
					}
				}
				else
				{
					foreach (ICVScenario s in analysis.Scenarios)
					{
                        
						if (ArcHelper.GetLayer(s.Map, layerID) != null)
						{
							scenario = s;
							break;
						}
					}
				}
			}

			return scenario;
		}

		/// <summary>
		/// Transfers layer contents to an object class located in the analysis workspace
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning transfer</param>
		/// <param name="layer">IDataLayer reference of dataset in map</param>
		public static bool TransferLayer(ICVAnalysis analysis, IDataLayer layer)
		{
			AnalysisWorkspace analysisWorkspace = null;
			bool success = false;

			try
			{
                ITable copyTable = null;
				if(layer is IFeatureLayer)
					copyTable = (ITable)((IFeatureLayer)layer).FeatureClass;
				else if (layer is IStandaloneTable)
					copyTable = ((IStandaloneTable)layer).Table;

				if(copyTable != null)
				{
					// Create the new dataset
					try
					{
						analysisWorkspace = new AnalysisWorkspace(analysis);
						// The table becomes a dynamic dataset across all scenarios before any map
						// is changed.
						analysisWorkspace.MakeDynamicDataset(copyTable, analysis.Scenarios);
						success = true;
					}
					catch(ArcException e)
					{
						throw new ArcException("Error Making Analysis Workspace Layer Dynamic", e);
					}
					finally
					{
						analysisWorkspace.Dispose();
						analysisWorkspace = null;
					}

					IBasicMap template = null;
					IBasicMap targetMap = null;

					ICVScenario scenario = FindScenario(analysis, layer);

					if (scenario == null)
					{
						//Check the target map for a layer extension
						scenario = FindScenarioByLayerExtension(analysis, layer);

						if (scenario == null)
						{
							throw new Exception("Couldn't find the specified layer in the map document.");
						}
					}

					// Update the query def for the layer in the dataframe it came from
					SetDefinitionExpression((ITableDefinition)layer, scenario.Name);

					targetMap = scenario.Map;
					List<int> layerIDs = new List<int>();
					// Update the scenario layers for the new dataset
					if (layer is ILayer)
					{
						// Get the layer ID
						int layerID = GetLayerId((ILayer)layer);
						if (layerID != -1)
						{
							layerIDs.Add(layerID);
							foreach (ICVScenario s in analysis.Scenarios)
							{
								if (s != scenario)
								{
									template = s.Map;
									// The source map is the template; each other scenario map
									// receives copies of the layer.
									ConformLayers(analysis, (IMap)targetMap, layerIDs, (IMap)template);
								}
							}

						}
					}

					// Reset query definitions in all scenarios and the analysis workspace
					// for the new dataset
					SetQueryDefs(analysis, layer);
				}

				return success;
			}
			catch (Exception e)
			{
				throw new ArcException("Error Transfering dataset to Analysis Workspace", e);
			}
		}

		public static bool TransferLayer(ICVAnalysis analysis, IDataLayer layer, ref NameValidationErrors NameErrs, ICollection scenarios)
		{
			return TransferLayer(analysis, layer, ref NameErrs, scenarios, false);
		}

		public static bool TransferLayer(ICVAnalysis analysis, IDataLayer layer, ref NameValidationErrors NameErrs, ICollection scenarios, bool silent)
		{
			AnalysisWorkspace analysisWorkspace = null;
			bool success = false;

			try
			{
				if (layer is IFeatureLayer)
				{
					IFeatureLayer fc = (IFeatureLayer)layer;
					IFeatureClass copiedFC = null;

					try
					{

						IEnvelope extentToCopy = null;
						//Do we need to conform a feature class to the coordinate system of the destination extent?
						CVDatasetProps props = new CVDatasetProps(fc);
						// Personal and SDE geodatabases are skipped, so they are copied without an
						// extent limit.
						if (props.WorkspaceProperties.Type != ecv_WorkspaceType.PGDB &&
							props.WorkspaceProperties.Type != ecv_WorkspaceType.SDE)
						{
							//Transforms can be lossy, do so only when we have to
							IBasicMap destMap = analysis.Scenarios.BaseScenario.Map;
							IActiveView desDataFrame = (IActiveView) destMap;
							IEnvelope visible = desDataFrame.Extent;

							// use the full extent as the bounds upon which to constrain the data that we're copying
							extentToCopy = desDataFrame.FullExtent;
							extentToCopy.Union(visible);

							if (destMap.SpatialReference != null && !(destMap.SpatialReference is IUnknownCoordinateSystem))
							{
								ISpatialReference destSpatRef = destMap.SpatialReference;
								IGeoDataset geoDataset = (IGeoDataset) fc;  
								if (geoDataset.SpatialReference != null && !(geoDataset.SpatialReference is IUnknownCoordinateSystem))
								{
									ISpatialReference dataSpatRef = geoDataset.SpatialReference;
									if (!SpatialRefsEqual(destSpatRef, dataSpatRef))
									{
										// The bounding extent is projected into the data's own
										// coordinate system so it can clip the source features.
										extentToCopy.Project(dataSpatRef);
									}
								}
							}
						}

						analysisWorkspace = new AnalysisWorkspace(analysis);
						IFeatureClass newFC = analysisWorkspace.TransferFeatureClass(fc.FeatureClass, scenarios, ref NameErrs, extentToCopy, silent);
						copiedFC = newFC;
					}
					catch (ArcException e)
					{
						throw new ArcException("Error Transfering layer to Analysis Workspace", e);
					}
					finally
					{
						// The workspace is disposed on every path, before the map is updated.
						analysisWorkspace.Dispose();
						analysisWorkspace = null;
					}

					if (copiedFC != null)
					{
						success = true;

						// The layer is pointed at the copy only when the transfer produced a
						// different class.
						if (fc.FeatureClass != copiedFC)
						{
							ChangeFeatureClass(analysis, fc, copiedFC);
						}

						IBasicMap template = null;
						IBasicMap targetMap = null;

						ICVScenario scenario = FindScenario(analysis, layer);
						if (scenario == null)
							scenario = FindScenarioByLayerExtension(analysis, layer);
						if (scenario == null)
							scenario = analysis.Scenarios.BaseScenario;
						// A null scenarios collection skips the definition queries, which leaves
						// the layer unfiltered.
						if (scenarios != null)
						{
							// Update the query def for the layer in the dataframe it came from
							SetDefinitionExpression((ITableDefinition)fc, scenario.Name);
						}

						targetMap = scenario.Map;
						List<int> layerIDs = new List<int>();
						layerIDs.Add(GetLayerId((ILayer)layer));
						foreach (ICVScenario s in analysis.Scenarios)
						{
							if (s != scenario)
							{
								template = s.Map;
								// The source scenario map is the template here; each other
								// scenario map receives copies of the layer.
								ConformLayers(analysis, (IMap)targetMap, layerIDs, (IMap)template);
							}
							else
							{
								template = s.Map;
							}
						}

						if (scenarios != null)
						{
							// Reset query definitions in all scenarios and the analysis workspace
							// for the new dataset
							SetQueryDefs(analysis, fc);
						}
					}
				}
				else if (layer is IStandaloneTable)
				{
					IStandaloneTable table = (IStandaloneTable)layer;
					ITable copiedTable = null;

					try
					{
						analysisWorkspace = new AnalysisWorkspace(analysis);
						ITable newTable = analysisWorkspace.TransferTableClass(table.Table, scenarios, ref NameErrs, silent);
						copiedTable = newTable;
					}
					catch (ArcException e)
					{
						throw new ArcException("Error Transfering layer to Analysis Workspace", e);
					}
					finally
					{
						analysisWorkspace.Dispose();
						analysisWorkspace = null;
					}

					if (copiedTable != null)
					{
						success = true;
						if (table.Table != copiedTable)
						{
							ChangeTableClass(analysis, table, copiedTable);
						}

						IBasicMap template = null;
						IBasicMap targetMap = null;

						ICVScenario scenario = FindScenario(analysis, table);
						// Tables not found in any scenario map are treated as part of the base
						// scenario.
						if (scenario == null)
						{
							scenario = analysis.Scenarios.BaseScenario;
						}

						if (scenarios != null)
						{
							// Update the query def for the layer in the dataframe it came from
							SetDefinitionExpression((ITableDefinition)table, scenario.Name);
						}

						targetMap = scenario.Map;
						foreach (ICVScenario s in analysis.Scenarios)
						{
							if (s != scenario)
							{
								template = s.Map;
								// Tables are synced by a full conform of each other map against
								// the source map, keeping each map's extent.
								ConformDatasets(analysis, template, targetMap, true);
							}
							else
							{
								template = s.Map;
								analysis.Document.RefreshTOC(template);
							}
						}

						if (scenarios != null)
						{
							// Reset query definitions in all scenarios and the analysis workspace
							// for the new dataset
							SetQueryDefs(analysis, table);
						}
					}
				}

				return success;
			}
			catch (Exception e)
			{
				throw new ArcException("Error Transfering dataset to Analysis Workspace", e);
			}
		}

		public static void RenameLayer(ICVAnalysis analysis, IDataLayer lyr, string sNewName, bool bCatchEvents)
		{
			ecv_DocumentEvents DocEvents = analysis.ActiveDocumentEvents;
			// With bCatchEvents the rename is allowed to raise analysis document events; otherwise
			// events are muted. The prior setting is restored in finally.
			if (bCatchEvents)
			{
			  analysis.ActiveDocumentEvents = ecv_DocumentEvents.All;
			}
			else
			{
				analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;
			}
			
			try
			{
				if (lyr is ILayer)
				{
					((ILayer)lyr).Name = sNewName;
				}
				else if (lyr is IStandaloneTable)
				{
					((IStandaloneTable)lyr).Name = sNewName;
					//Refreshing the TOC does not set the doc to dirty, so mark that the TOC has changed
					//and that the doc should be saved.
                    analysis.Document.Dirty = true;
				}
				// The TOC is refreshed for every map after a rename.
				analysis.Document.RefreshTOC((object) 0);
			}
			catch(Exception e)
			{
				throw new ArcException("Error renaming layer", e);
			}
			finally
			{
				  analysis.ActiveDocumentEvents = DocEvents;
			}
		}

		/// <summary>
		/// Removes a layer from the analysis workspace
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="iLayerId">unique numeric Id of layer</param>
		/// <param name="sLayerName">name of layer</param>
		public static void RemoveLayer(ICVAnalysis analysis, int iLayerId, string sLayerName)
		{
			try
			{
				IBasicMap aMap = analysis.Scenarios.BaseScenario.Map;

				// Layer IDs above 0 identify layers; anything else means a standalone table looked
				// up by name.
				if (iLayerId > 0)
				{
					ILayer anArcLayer = GetLayer(aMap, iLayerId);
					if (anArcLayer == null)
						throw new Exception("The layer '" + sLayerName + "' with id " + iLayerId + " was not found in the map");

					aMap.DeleteLayer(anArcLayer);
					ContentsChanged(analysis.Document.Document);
				}
				else
				{
					IStandaloneTable anArcTable = GetSTable(aMap, sLayerName);
					if (anArcTable == null)
						throw new Exception("The table'" + sLayerName + "' was not found in the map");

					((IStandaloneTableCollection)aMap).RemoveStandaloneTable(anArcTable);
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Error deleting layer", e);
			}
		}

		public static string GetObjName(object lyr)
		{
			if (lyr is ILayer)
				return ((ILayer)lyr).Name;
			else if (lyr is IStandaloneTable)
				return ((IStandaloneTable)lyr).Name;
			else
				return "Unknown Layer";
		}

		public static ICVDatasetProps GetLayerSource(IDataLayer aLyr)
		{
			if (aLyr == null)
				return null;

			if (aLyr is ILayer)
			{
				return new CVDatasetProps((ILayer) aLyr);
			}
			else if (aLyr is IStandaloneTable)
			{
				return new CVDatasetProps((IStandaloneTable) aLyr);
			}
			else
				return null;
		}

		public static ICVDatasetProps GetLayerSource(IBasicMap map, int iLayerID, string sLayerName)
		{
			try
			{
				// Layer IDs above 0 identify layers; anything else means a standalone table looked
				// up by name.
				if (iLayerID > 0)
					return new CVDatasetProps(GetLayer(map, iLayerID));
				else
					return new CVDatasetProps(GetSTable(map, sLayerName));
			}
			catch(Exception e)
			{
				throw new ArcException("Error Getting Layer Source", e);
			}
		}

		public static ILayer GetLayer(IBasicMap map, int iLayerID)
		{
			ESRI.ArcGIS.esriSystem.UIDClass GroupLayerUid = new ESRI.ArcGIS.esriSystem.UIDClass();
			GroupLayerUid.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
			return GetLayer(map.get_Layers(GroupLayerUid, true) , iLayerID);
		}

		public static ILayer GetLayer(IBasicMap map, int layerID, string enumUID)
		{
			ESRI.ArcGIS.esriSystem.UIDClass GroupLayerUid = new ESRI.ArcGIS.esriSystem.UIDClass();
			GroupLayerUid.Value = enumUID;
			return GetLayer(map.get_Layers(GroupLayerUid, true), layerID);
		}

		public static ILayer GetLayer(IEnumLayer EnumLyrs, int iLayerID)
		{
			try
			{
				ILayer Lyr = null;

				// The enumerator is reset first, so a shared enumerator can be searched again from
				// the start.
				if (EnumLyrs != null)
				{
					EnumLyrs.Reset();
					Lyr = EnumLyrs.Next();
					int i = 0;
					ILayerExtensions lyrExts = null;

					while (Lyr != null)
					{
						if (Lyr is ILayerExtensions)
						{
							lyrExts = (ILayerExtensions)Lyr;
							for (i = 0; i < lyrExts.ExtensionCount; i++)
							{
								if (lyrExts.get_Extension(i) is ILayerPropertiesExtension)
								{
									if (((ILayerPropertiesExtension)lyrExts.get_Extension(i)).LayerID == iLayerID)
										return Lyr;
								}
							}
						}

						Lyr = EnumLyrs.Next();
					}
				}
				// At this point Lyr is null, the enumerator's end marker, so no match returns
				// null.
				return Lyr;
			}
			catch(Exception e)
			{
				throw new ArcException("Error Getting ILayer", e);
			}
		}

		/// <summary>
		/// Retrieves a list of layers in a dataframe matching the specified layer id - this is
		/// based on only declarations of cv-ness in the layer metadata, rather than an analysis
		/// perspective.
		/// </summary>
		/// <param name="map">IMap to search</param>
		/// <param name="layerID">Layer ID to search for</param>
		public static List<ILayer> GetLayers(IBasicMap map, int layerID)
		{
			ESRI.ArcGIS.esriSystem.UIDClass GroupLayerUid = new ESRI.ArcGIS.esriSystem.UIDClass();
			GroupLayerUid.Value = "{BB6A78CA-9C28-4F75-899F-DFF65174082C}";
			IEnumLayer enumLyrs = map.get_Layers(GroupLayerUid, true);

			List<ILayer> layerList = new List<ILayer>();

			try
			{
				ILayer Lyr = null;

				if (enumLyrs != null)
				{
					enumLyrs.Reset();
					Lyr = enumLyrs.Next();
					int i = 0;
					ILayerExtensions lyrExts = null;

					while (Lyr != null)
					{
						if (Lyr is ILayerExtensions)
						{
							lyrExts = (ILayerExtensions)Lyr;
							for (i = 0; i < lyrExts.ExtensionCount; i++)
							{
								if (lyrExts.get_Extension(i) is ILayerPropertiesExtension)
								{
									// Unlike GetLayer, every layer carrying the ID is collected,
									// so copies of one layer in groups all come back.
									if (((ILayerPropertiesExtension)lyrExts.get_Extension(i)).LayerID == layerID)
										layerList.Add(Lyr);
								}
							}
						}

						Lyr = enumLyrs.Next();
					}
				}

				return layerList;
			}
			catch (Exception e)
			{
				throw new ArcException("Error Getting ILayer", e);
			}
		}

		public static IStandaloneTable GetSTable(IBasicMap map, string sLayerName)
		{
			return GetSTable((IStandaloneTableCollection)map, sLayerName);
		}

		public static IStandaloneTable GetSTable(IStandaloneTableCollection StblCol, string sLayerName)
		{
			for (int i = 0; i < StblCol.StandaloneTableCount; i++)
			{
				// Names are compared case-insensitively; the first match wins.
				if (sLayerName.ToLower() == StblCol.get_StandaloneTable(i).Name.ToLower())
					return StblCol.get_StandaloneTable(i);
			}
	
			return null;
		}

		public static ILayerPropertiesExtension GetCVLayerExtension(ILayer aLayer)
		{
			try
			{
				int i = 0 ;
   
				ILayerExtensions lyrExts = (ILayerExtensions)aLayer;
				object oExt = null;
   
				for (i = 0; i <  lyrExts.ExtensionCount; i++)
				{
					oExt = lyrExts.get_Extension(i);
					if (oExt is ILayerPropertiesExtension)
						return (ILayerPropertiesExtension) oExt;
				}

				return null;
			}
			catch(Exception e)
			{
				throw new ArcEventsException("error getting layerpropertiesextension", e);
			}
		}


		/// <summary>
		/// returns the IFeatureLayer object that represents a feature layer.
		/// If the layer is not a feature layer (such as a raster), it returns
		/// null.
		/// </summary>
		/// <param name="map">the map in which to find the layer</param>
		/// <param name="iLayerId">the CVLayerId of the layer</param>
		/// <returns>IFeatureLayer, possibly Nothing</returns>
		public static IFeatureLayer GetFeatureLayer(IBasicMap map, int iLayerId)
		{
			try
			{
				IFeatureLayer FLyr = null;
				ILayer Lyr = GetLayer( map,  iLayerId);
				if (Lyr != null)
				{
					if (Lyr is IFeatureLayer)
					{
						FLyr= (IFeatureLayer)Lyr;
					}
				}
				return FLyr;
			}
			catch(Exception e)
			{
				throw new ArcException("Error getting IFeatureLayer", e);
			}
		}

		public static IClass GetArcClassFromLayer(ICVLayer layer)
		{
			if (layer == null)
				return null;

			object lyr = layer.GetArcLayer();
			IFeatureLayer featLyr = lyr as IFeatureLayer;
			if (featLyr != null)
			{
				return featLyr.FeatureClass;
			}
			else if (lyr is IStandaloneTable)
			{
				return (lyr as IStandaloneTable).Table;
			}
			else
				return null;
		}

		public static IClass GetGDBClassFromCVDataset(ICVDataset dataset)
		{
			if (dataset == null)
				return null;
			IClass targetClass = null;
			try
			{
				// Any failure to open the dataset name yields null rather than an exception.
				targetClass = ((dataset.DatasetProps as CVDatasetProps).AODatasetName as IName).Open() as IClass;
			}
			catch
			{
                targetClass = null;
			}
			return targetClass;
		}

		/// <summary>
		/// Gets a particular row from a particular scenario layer.
		/// </summary>
		/// <param name="layer"></param>
		/// <param name="oid"></param>
		/// <returns></returns>
		public static IRow GetRowFromLayer(ICVLayer layer, int oid)
        {
            try
            {
                if (layer == null)
                    return null;

                object lyr = layer.GetArcLayer();
                ITable targetTable = null;
                if (lyr is IFeatureLayer)
                {
                    targetTable = ((IFeatureLayer)lyr).FeatureClass as ITable;
                }
                else if (lyr is IStandaloneTable)
                {
                    targetTable = (lyr as IStandaloneTable).Table;
                }
                else if (lyr is ITable)
                {
                    targetTable = (lyr as ITable);
                }
                if (targetTable != null)
                {
                    try
                    {
                        // A missing row or a row that cannot be read is reported as ArcException.
                        return targetTable.GetRow(oid);
                    }
                    catch (Exception e)
                    {
                        throw new ArcException("Error getting row...", e);
                    }
                }
                else
                    throw new ArgumentException("Target must implement ITable");
            }
            catch (Exception e)
            {
                throw new ArcException("Error getting row...", e);
            }
        }

        public static IField GetAOField(ICVLayer layer, string fieldName)
        {
            try
            {
                if (layer == null)
                    return null;

                // Feature layers and standalone tables are layer objects. Only targets that are
                // themselves an ITable get past this check.
                ITable targetTable = layer.GetArcLayer() as ITable;
                if(targetTable != null)
                {
                    try
                    {
                        int fieldIndex = targetTable.FindField(fieldName);
                        if (fieldIndex > -1)
                            return targetTable.Fields.get_Field(fieldIndex);
                        return null;
                    }
                    catch (Exception e)
                    {
                        throw new ArcException("Error getting field...", e);
                    }
                }
                else
                    throw new ArgumentException("Target must implement ITable");
            }
            catch (Exception e)
            {
                throw new ArcException("Error getting field...", e);
            }
        }

        public static int GetFieldIndex(ICVLayer layer, string fieldName)
        {
            try
            {
                if (layer == null)
                    return -1;

                ITable targetTable = layer.GetArcLayer() as ITable;
                if (targetTable != null)
                {
                    try
                    {
                        return targetTable.FindField(fieldName);
                    }
                    catch (Exception e)
                    {
                        throw new ArcException("Error getting field...", e);
                    }
                }
                else
                    throw new ArgumentException("Target must implement ITable");
            }
            catch (Exception e)
            {
                throw new ArcException("Error getting field...", e);
            }
        }

		/// <summary>
		/// Returns the arrayList of selected feature Ids for a feature selection layer
		/// </summary>
		/// <param name="featLyrSel">IFeatureSelection layer</param>
		/// <returns>ArrayList of selected featureIds, empty if no features selected</returns>
		public static System.Collections.ArrayList GetSelectionSetIDs(IFeatureSelection featLyrSel)
		{
			System.Collections.ArrayList featureIDs = null;
			int tmpFID = -1;

			IEnumIDs idList = featLyrSel.SelectionSet.IDs;
			idList.Reset();
			tmpFID = idList.Next();

			featureIDs = new System.Collections.ArrayList();

			// Every listed ID is collected until the enumerator returns -1.
			while (tmpFID != -1)
			{
				featureIDs.Add(tmpFID);
				tmpFID = idList.Next();
			}

			return featureIDs;
		}

        /// <summary>
        /// Filters a selectionset against a scenario name by combining
        /// the input set with a newly created set from a filtered table.
        /// The "filtered table" is determined by the value supplied by the
        /// scenarioName parameter. Does not modify the original selectionset
        /// </summary>
        /// <param name="originalSelSet">The selectionset to be combined with another</param>
        /// <param name="scenarioName">The scenario used to search the datatable that then creates the other selectionset</param>
        /// <param name="targetIsDynamic">A flag that allows ignoring the scenario filter</param>
        /// <returns>A new selectionset in the old workspace</returns>
        public static ISelectionSet2 SwitchSelectionSet(ISelectionSet2 originalSelSet, string scenarioName, bool targetIsDynamic)
        {

            IQueryFilter filter = null;
            if (targetIsDynamic == true && !string.IsNullOrEmpty(scenarioName) && (originalSelSet.Target.FindField(AnalysisWorkspace.ScenarioFieldName)) > -1)
            {
                filter = new QueryFilterClass();
                filter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(scenarioName);
            }

            // A null filter selects the whole target table.
            ISelectionSet2 newSelSet = originalSelSet.Target.Select(filter, esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.esriSelectionOptionNormal, null) as ISelectionSet2;
            ISelectionSet tmpSet;
            // The result is the set difference between the scenario rows and the original
            // selection, taken in that order.
            newSelSet.Combine(originalSelSet as ISelectionSet, esriSetOperation.esriSetDifference, out tmpSet);
            return tmpSet as ISelectionSet2;
        }


		public static ICursor QueryDataset(object lyr, IQueryFilter aQueryFilter, bool bRecycling)
		{
			ICursor aCursor = null;
			if (lyr is ITable)
			{
				try
				{
					aCursor = ((ITable)lyr).Search(aQueryFilter, bRecycling);
				}
				catch(Exception e)
				{
					throw new ArcException("Error querying dataset...", e);
				}
			}
			else
				throw new ArgumentException("Target must implement ITable");

			return aCursor;
		}

		public static ICursor QueryDataset(object lyr, bool bRecycling)
		{
			IQueryFilter    aQueryFilter;
			ICursor         aCursor;
			ITable          aTable;

			if (lyr is ITable)
			{
				try
				{
					aQueryFilter = null;
					aTable = (ITable)lyr;
					aQueryFilter = new QueryFilterClass();
					// An empty where clause selects every row.
					aQueryFilter.WhereClause = "";
					aCursor = aTable.Search(aQueryFilter, bRecycling);
				}
				catch(Exception e)
				{
					throw new ArcException("Error querying dataset...", e);
				}
			}
			else
				throw new ArgumentException("Target must implement ITable");

			return aCursor;
		}

		public static ICursor QueryDataset(object lyr, string sWhere, string sFields, bool bRecycling)
		{
			IQueryFilter    aQueryFilter;
			ICursor         aCursor;
			ITable          aTable;

			if (lyr is ITable)
			{
				try
				{
					aQueryFilter = null; 
					aTable = (ITable)lyr;
					aQueryFilter = new QueryFilterClass();
					aQueryFilter.WhereClause = sWhere;
					aQueryFilter.SubFields = sFields;
					aCursor = aTable.Search(aQueryFilter, bRecycling);
				}
				catch (Exception e)
				{
					throw new ArcException("Error querying dataset...", e);
				}
			}
			else
				throw new ArgumentException("Target must implement ITable");

			return aCursor;
		}

		public static int GetRecordCount(ICVScenario scenario, ICVLayer layer)
		{
			int count = 0;
			try
			{
				// A null scenario counts rows in the default layer; otherwise in that scenario's
				// copy.
				ITable targetTable = (scenario == null)?(layer.GetArcLayer() as ITable):layer.GetArcLayer(scenario.Name) as ITable;

				// -1 means there is no table behind the layer; -2 means counting failed.
				if (targetTable == null)
					return -1;

				try
				{
					count = targetTable.RowCount(null);
				}
				catch {
					count = -2;
				}

			}
			catch (Exception e)
			{
				throw new AnalysisException("Could not get/access data for: " + layer.Name, e);
			}
			return count;
		}

		public static ICursor UpdateDataset(object layer, string sScenario, bool bRecycling)
		{
			ITable aTable = null;
			IQueryFilter aQueryFilter = null;

			try
			{
				if (layer is IFeatureLayer)
				{
					aTable = (ITable)((IFeatureLayer)layer).FeatureClass;
				}
				else if (layer is IStandaloneTable)
				{
					aTable = ((IStandaloneTable)layer).Table;
				}
    			
				// Tables without the scenario field are updated unfiltered, with every row in
				// scope.
				if (aTable.FindField(AnalysisWorkspace.ScenarioFieldName) != -1)
				{
					aQueryFilter = new QueryFilterClass();
					aQueryFilter.WhereClause = AnalysisWorkspace.GetScenarioDefinition(sScenario);
				}
				return aTable.Update(aQueryFilter, bRecycling);
			}
			catch(Exception e)
			{
				throw new ArcException("Error querying dataset...", e);
			}
		}

		public static ICursor UpdateDataset(object layer, IQueryFilter qryFilter, string sScenario, bool bRecycling)
		{
			ITable aTable = null;
			try
			{
				if (layer is IFeatureLayer)
				{
					aTable = (ITable)((IFeatureLayer)layer).FeatureClass;
				}
				else if (layer is IStandaloneTable)
				{
					aTable = ((IStandaloneTable)layer).Table;
				}

				// The caller's filter is cloned, so adding the scenario clause never changes the
				// filter passed in.
				IQueryFilter aQueryFilter = qryFilter == null ? null : (IQueryFilter)((IClone)qryFilter).Clone();
                
				if (aTable.FindField(AnalysisWorkspace.ScenarioFieldName) != -1)
				{
					string def = AnalysisWorkspace.GetScenarioDefinition(sScenario);
					if (aQueryFilter != null)
					{
						if (String.IsNullOrEmpty(qryFilter.WhereClause))
							aQueryFilter.WhereClause = def;
						else
							aQueryFilter.WhereClause = aQueryFilter.WhereClause + " AND " + def;
					}
					else
					{
						aQueryFilter = new QueryFilterClass();
						aQueryFilter.WhereClause = def;
					}
				}

				return aTable.Update(aQueryFilter, bRecycling);
			}
			catch(Exception e)
			{
				throw new ArcException("Error querying dataset...", e);
			}
		}

		public static void UpdateLayerSourceDatabase(IDataLayer aDataLyr, string sPath, ecv_WorkspaceType workspaceType)
		{
			try
			{
				string tableName = null;

				CVDatasetProps DSProps = new CVDatasetProps();
				if (aDataLyr is ILayer)
				{
					DSProps = new CVDatasetProps(((ILayer)aDataLyr));
				}
				else if (aDataLyr is IStandaloneTable)
				{
					tableName = ((IStandaloneTable)aDataLyr).Name;
					DSProps = new CVDatasetProps((IStandaloneTable)aDataLyr);
				}

				DSProps.WorkspaceProperties.Database = sPath;
				// NotSpecified keeps the layer's existing workspace type and changes only the
				// database path.
				if (workspaceType != ecv_WorkspaceType.Unknown)
					DSProps.WorkspaceProperties.Type = workspaceType;

				IDatasetName dsName = (IDatasetName)DSProps.AODatasetName;
				aDataLyr.DataSourceName = (IName)dsName;
				// Changing the data source renames a standalone table, so its old name is put
				// back.
				if (aDataLyr is IStandaloneTable)
				{
					((IStandaloneTable)aDataLyr).Name = tableName;
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Error Updating layer Source.", e);
			}

		}

		/// <summary>
		/// Changes the underlying featureclass used by a featurelayer
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the feature layer</param>
		/// <param name="Flyr">IFeatureLayer requiring a different featureclass</param>
		/// <param name="NewFCls">IFeatureClass that replaces original featureclass</param>
		private static void ChangeFeatureClass(ICVAnalysis analysis, IFeatureLayer Flyr, IFeatureClass NewFCls)
		{
			try
			{
				IFeatureClass OldFCls = Flyr.FeatureClass;
				// The map is told about the swap, so listeners that track the old feature class
				// can follow the change.
				Flyr.FeatureClass = NewFCls; 
				((IMapAdmin2)analysis.Scenarios.BaseScenario.Map).FireChangeFeatureClass(OldFCls, NewFCls);
				analysis.Document.RefreshView(Flyr);
			}
			catch (Exception e)
			{
				throw new ArcException("Error changing featurelayer's featureclass", e);
			}
		}

		/// <summary>
		/// Changes the underlying table used by a standalonetable
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the feature layer</param>
		/// <param name="STbl">IStandaloneTable requiring a different ITable</param>
		/// <param name="NewTbl">ITable that replaces original ITable</param>
		private static void ChangeTableClass(ICVAnalysis analysis, IStandaloneTable STbl, ITable NewTbl)
		{
			
			try
			{
				string tableName = STbl.Name;
				ITable OldTbl = STbl.Table;
				// Setting Table resets the table's name, so the name is saved first and restored
				// after.
				STbl.Table = NewTbl;
				STbl.Name = tableName;
				((IMapAdmin2)analysis.Scenarios.BaseScenario.Map).FireChangeTable(OldTbl, NewTbl);
				analysis.Document.RefreshView(STbl);
			}
			catch (Exception e)
			{
				throw new ArcException("Error changing standalone table's tableclass", e);
			}
		}

		/// <summary>
		/// Updates the definition expression of all the dynamic layers in the specified dataframe to query the current scenario
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dynamic layers</param>
		/// <param name="aMap">IBasicMap instance</param>
		public static void UpdateDynamicLayerDefinitions(ICVAnalysis analysis,IBasicMap aMap)
		{
			AnalysisWorkspace acvw = null;
			try
			{
				ICVLayer cvLayer;

				acvw = new AnalysisWorkspace(analysis);

				if (aMap != null)
				{
					ITableDefinition tDef;
					IEnumLayer mapEnum = ArcHelper.GetLayers(aMap);
					if (mapEnum != null)
					{
						ILayer aLayer = mapEnum.Next();
						while (aLayer != null)
						{
							tDef = aLayer as ITableDefinition;
							if (tDef != null && (acvw.InCVWorkspace(aLayer as IDataLayer2)))
							{
								cvLayer = analysis.Layers[aLayer]; //need to pull up the layer
								if (cvLayer != null)
								{
									// Linked layers are skipped, so their definition expression is
									// kept.
									if (!cvLayer.IsLinked)
										SetDefinitionExpression(tDef, aMap.Name);
								}
								else
									SetDefinitionExpression((ITableDefinition)aLayer, aMap.Name);
							}
							aLayer = mapEnum.Next();
						}
						try
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(mapEnum);
						}
						catch { }
					}


					IStandaloneTableCollection tblColl = (IStandaloneTableCollection)aMap;
					IStandaloneTable table;
					for (int i = 0; i < tblColl.StandaloneTableCount; i++)
					{
						table = tblColl.get_StandaloneTable(i);
						if (acvw.InCVWorkspace(table as IDataLayer2))
						{
							cvLayer = analysis.Layers[table]; //need to pull up the layer
							if (cvLayer != null)
							{
								if (!cvLayer.IsLinked)
									SetDefinitionExpression((ITableDefinition)table, aMap.Name);
							}
							else
								SetDefinitionExpression((ITableDefinition)table, aMap.Name);
						}
					}
				}
			}
			catch (ArcException e)
			{
				throw new ArcException("Updating dynamic layers with new scenario.", e);
			}
			finally
			{
				// acvw is disposed on every path. Only ArcException is wrapped; other exceptions
				// pass through unchanged.
				acvw.Dispose();
				acvw = null;
			}

		}

		/// <summary>
		/// Gets cursor for all layers in a dataframe
		/// </summary>
		/// <param name="aMap">IBasicMap instance</param>
		/// <returns></returns>
		static IEnumLayer GetLayers(IBasicMap aMap)
		{
			// This UID limits the enumerator to layers, not group layers. Do not change it without
			// checking the callers.
			return GetLayers(aMap, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}"); //return only layers .. otherwise its layes and group layers and layers in groups
		}

		/// <summary>
		/// Gets cursor for set of layers based on the extension filter
		/// </summary>
		/// <param name="aMap">IBasicMap instance</param>
		/// <param name="sUID">extension filter i.e, layers, grouplayers, featurelayers etc</param>
		/// <returns></returns>
		public static IEnumLayer GetLayers(IBasicMap aMap, string sUID)
		{
			IEnumLayer pLayers = null;
			try
			{
				ESRI.ArcGIS.esriSystem.UIDClass pUID = new ESRI.ArcGIS.esriSystem.UIDClass();

				// An empty sUID falls back to the same default filter as the one-argument
				// overload.
				if (sUID == "")
				{
					pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
				}
				else
				{
					pUID.Value = sUID;
				}

				// get enumerator of layers      
				pLayers = aMap.get_Layers(pUID, true);
			}
			catch(Exception)
			{
				pLayers = null;
			}

			return pLayers;

		}

		/// <summary>
		/// Gets arraylist of layers in a dataframe
		/// </summary>
		/// <param name="aMap">IBasicMap instance</param>
		/// <returns></returns>
		public static ArrayList GetLayerArray(IBasicMap aMap)
		{
			return GetLayerArray(aMap, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}");
		}

		/// <summary>
		/// Gets arraylist of layers based on the extension filter
		/// </summary>
		/// <param name="aMap">IBasicMap instance</param>
		/// <param name="sUID">extension filter i.e, layers, grouplayers, featurelayers etc</param>
		/// <returns></returns>
		public static ArrayList GetLayerArray(IBasicMap aMap, string sUID)
		{
			ArrayList listOutput = new ArrayList();
			try
			{
				// get the cursor of layers
				ESRI.ArcGIS.esriSystem.UIDClass pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				IEnumLayer pLayers = null;
				ILayer pLYr = null;
				if (sUID == "")
				{
					pUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
				}
				else
				{
					pUID.Value = sUID;
				}

				// start cursor at beginning
				pLayers = aMap.get_Layers(pUID, true);
				pLayers.Reset();
				pLYr = pLayers.Next();

				while (pLYr != null)
				{
					listOutput.Add(pLYr);
					pLYr = pLayers.Next();
				}
			}
			catch(Exception)
			{}

			return listOutput;
		}

		public static IDictionary GetDataLayerNames(IBasicMap aMap)
		{
			Hashtable pList = new Hashtable();
			try
			{
				// get cursor of data layers
				IEnumLayer pLayers = ArcHelper.GetLayers(aMap);
				if (pLayers != null)
				{
					pLayers.Reset();
					ILayer pLyr = pLayers.Next();

					int pLID = 0;
					while (pLyr != null)
					{
						pLID = ArcHelper.GetLayerId(pLyr);
						if (pLID != -1)
						{
							// Only layers with a layer ID are listed. A repeated ID keeps the last
							// layer's name.
							pList[pLID] = pLyr.Name;
						}
						pLyr = pLayers.Next();
					}
				}


				// add standalonetables
				IStandaloneTableCollection pTblCollection = (IStandaloneTableCollection) aMap;
				int i = 0;
				for (i= 0; i< pTblCollection.StandaloneTableCount; i++)
				{
					// Tables get negative keys, numbered from -1.
					pList.Add((System.Convert.ToInt32((i + 1))) * -1, pTblCollection.get_StandaloneTable(i).Name);
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error listing dataframes", e);
			}

			return pList;
		}

		public static IDictionary GetLayerNames(IBasicMap aMap)
		{
			Hashtable pList = new Hashtable();
			try
			{
				// get cursor of any layer in dataframe
				IEnumLayer pLayers = aMap.get_Layers(null, true);
				if (pLayers != null)
				{
					pLayers.Reset();
					ILayer pLyr = pLayers.Next();

					int pLID = 0;
					while (pLyr != null)
					{
						pLID = ArcHelper.GetLayerId(pLyr);
						if (pLID != -1)
						{
							pList[pLID] = pLyr.Name;
						}
						pLyr = pLayers.Next();
					}
				}


				// add standalonetables
				IStandaloneTableCollection pTblCollection = (IStandaloneTableCollection) aMap;
				int i = 0;
				for (i= 0; i< pTblCollection.StandaloneTableCount; i++)
				{
					// Tables get negative keys, numbered from -1.
					pList.Add((System.Convert.ToInt32((i + 1))) * -1, pTblCollection.get_StandaloneTable(i).Name);
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error listing dataframes", e);
			}

			return pList;
		}

	    public static int GetLayerId(ILayer Lyr)
		{
			try
			{
				ILayerExtensions lyrExts = null;
				// -1 means the layer has no properties extension. Only the first such extension is
				// read.
				int LID = -1;
				if (Lyr is ILayerExtensions)
				{
					lyrExts = (ILayerExtensions)Lyr;
					for(int i = 0; i < lyrExts.ExtensionCount; i++)
					{
						if (lyrExts.get_Extension(i) is ILayerPropertiesExtension)
						{
							LID = ((ILayerPropertiesExtension)lyrExts.get_Extension(i)).LayerID;
							break;
						}
					}
				}
				return LID;
			}
			catch (Exception e)
			{
				throw new ArcException("Error getting CVLayerID", e);
			}
		}

		/// <summary>
		/// Gets the list of standalone tables in a dataframe
		/// </summary>
		/// <param name="map">IBasicMap instance</param>
		/// <returns></returns>
		public static List<IStandaloneTable> GetTableArray(IBasicMap map)
		{
			IStandaloneTableCollection tblColl;
			List<IStandaloneTable> tableList = new List<IStandaloneTable>();
			if (map is IStandaloneTableCollection)
			{
				tblColl = (IStandaloneTableCollection)map;
				for (int i = 0; i < tblColl.StandaloneTableCount; i++)
				{
					tableList.Add(tblColl.get_StandaloneTable(i));
				}
			}
			return tableList;
		}

        public static void DeleteScenarioFromDynamicLayers(ICVAnalysis analysis, string sScenarioName)
        {
            foreach (ICVLayer layer in analysis.Layers.DynamicLayers)
            {
                if (layer.IsLinked)
                {
                    AnalysisWorkspace.UpdateScenarioName(layer.GetArcLayer() as ITable, sScenarioName, analysis.Scenarios.BaseScenario.Name);
                }
            }


            AnalysisWorkspace acvw = null;
            try
            {
                acvw = new AnalysisWorkspace(analysis);
                acvw.DeleteScenario(sScenarioName);
            }
            catch (ArcException e)
            {
                throw new ArcException("Error deleting scenario from dynamic layers.", e);
            }
            finally
            {
                acvw.Dispose();
                acvw = null;
            }

        }


        /// <summary>
        /// Updates the specified scenario name in all the dynamic layers in the dataframe
        /// </summary>
        /// <param name="analysis">Analysis instance owning dynamic layers</param>
        /// <param name="sOldName">old scenario name</param>
        /// <param name="sNewName">new scenario name</param>
        public static void UpdateScenarioName(ICVAnalysis analysis, string sOldName, string sNewName)
        {
            AnalysisWorkspace acvw = null;
            try
            {
                acvw = new AnalysisWorkspace(analysis);
                acvw.UpdateScenarioName(sOldName, sNewName);
            }
            catch (ArcException e)
            {
                throw new ArcException("Error updating dynamic layers with new scenario.", e);
            }
            finally
            {
                acvw.Dispose();
                acvw = null;
            }
        	
            UpdateDynamicLayerDefinitions(analysis, analysis.Scenarios[sNewName].Map);
        }

        /// <summary>
        /// Copies the datasets in the template scenario to the analysis workspace
        /// </summary>
        /// <param name="analysis">Analysis instance owning the analysis workspace</param>
        /// <param name="sNewScenarioName">new scenario name</param>
        /// <param name="sTemplateScenarioName">scenario to be copied</param>
        public static void AddScenarioToDynamicLayers(ICVAnalysis analysis, string sNewScenarioName, string sTemplateScenarioName)
        {
            AnalysisWorkspace analysisWorkspace = null;
            try
            {
                analysisWorkspace = new AnalysisWorkspace(analysis);
                analysisWorkspace.AddScenario(analysis, sNewScenarioName, sTemplateScenarioName);
            }
            catch (ArcException e)
            {
                throw new ArcException("Error adding scenario to dynamic layers.", e);
            }
            finally
            {
                analysisWorkspace.Dispose();
                analysisWorkspace = null;
            }
      
        }

		/// <summary>
		/// Find the layer that references the specified feature class.  The dataframe is searched first.
		/// </summary>
		/// <param name="analysis">Analysis instance owning the layer</param>
		/// <param name="map">dataframe in which the layer should be search for</param>
		/// <param name="fc">featureclass referenced by the layer we are searching for</param>
		public static ICVLayer FindFeatureClass(ICVAnalysis analysis, IBasicMap map, IFeatureClass fc)
		{
			ILayer aLayer = null;
            IEnumLayer enumLayers = null;
			int LID = 0;
			enumLayers = GetLayers(map);
			enumLayers.Reset();
			aLayer = enumLayers.Next();

			//Look for feature class in list of layers
			while (aLayer != null)
			{
				if (aLayer is IFeatureLayer && ((IFeatureLayer)aLayer).FeatureClass == fc)
				{
					LID = GetLayerId(aLayer);
					if (LID != -1)
					{
						return (ICVLayer) analysis.Layers[LID];
					}
				}
				aLayer = enumLayers.Next(); 
			}
			return null;
		}

		/// <summary>
		/// Find the standalonetable that references the specified table. The DataFrame is searched first
		/// </summary>
		/// <param name="analysis">Analysis instance owning the standalonetable</param>
		/// <param name="table">table that needs to be located</param>
		public static ICVLayer FindStandaloneTable(ICVAnalysis analysis, IBasicMap map, ITable table)
		{
			int i = 0;
			IStandaloneTable aSTble = null;
			IStandaloneTableCollection col = null;
			col = (IStandaloneTableCollection)map;
			for (i = 0; i < col.StandaloneTableCount; i++)
			{
				aSTble = col.get_StandaloneTable(i);
				if (aSTble.Table == table)
					return (ICVLayer) analysis.Layers[aSTble.Name];
			}
			
			return null;
		}



		public static string ValidateTableNameInCVAWksp(ICVAnalysis analysis, string sName)
		{
			AnalysisWorkspace analysisWorkspace = null;
			try
			{
				analysisWorkspace = new AnalysisWorkspace(analysis);
				WorkspaceNamesChecker checker = new WorkspaceNamesChecker(analysisWorkspace.AOWorkspace);
				string ret = null;
				checker.ValidateTableName(sName, ref ret);
				return ret;
			}
			catch(Exception e)
			{
				throw new ArcException("Field Validation error", e);
			}
			finally
			{
				analysisWorkspace.Dispose();
				analysisWorkspace = null;
			}
		}

		/// <summary>
		/// Gets all the unique values in a particular table in the form of a list
		/// </summary>
		/// <param name="aTable">The table we want to query</param>
		/// <param name="sFieldName">The field in that table</param>
		/// <returns>ICollection of all unique values in that table</returns>
		public static ICollection GetUniqueValues(ITable aTable, string sFieldName)
		{
			return GetUniqueValues(aTable, sFieldName, -1);
		}

		/// <summary>
		/// Gets all the unique values in a particular table in the form of a list
		/// </summary>
		/// <param name="aTable">The table we want to query</param>
		/// <param name="sFieldName">The field in that table</param>
		/// <param name="iMaximum">A limiting number of rows to return a collection of. -1 is infinite, 0 returns nothing, a positive number is limiting</param>
		/// <returns>ICollection of all unique values in that table</returns>
		public static ICollection GetUniqueValues(ITable aTable, string sFieldName, int iMaximum)
		{
			ArrayList lstOut = new ArrayList();
			ICursor  aCursor = null;
			IRow pRow = null;
			// The cursor is recycling and reads every row; only the one field is copied into the
			// DataTable.
			aCursor = aTable.Search(null, true);
			DataTable dt = new DataTable();
			
			dt.Columns.Add(sFieldName);
			int idx = aTable.Fields.FindField(sFieldName);
			pRow = aCursor.NextRow();
			while (pRow != null)
			{
				dt.Rows.Add(new object[] { pRow.get_Value(idx) });
				pRow = aCursor.NextRow();
			}
			// DataView.ToTable with distinct set to true removes duplicate values, keeping
			// first-seen order.
			DataTable dtUnique = new DataView(dt).ToTable(true, new string[] { sFieldName });
			for (int i = 0; i < dtUnique.Rows.Count; i++)
			{
				// Values come back as strings, so a null value becomes an empty string.
				string curr = Convert.ToString(dtUnique.Rows[i][sFieldName]);
				// iMaximum of 0 returns an empty list, a positive value caps the count, and -1
				// returns every distinct value.
				if (iMaximum >= 0)
				{
					if (iMaximum > 0)
					{
						lstOut.Add(curr);
						iMaximum--;
					}
				}
				else
				{
					lstOut.Add(curr);
				}
			}
			
			return lstOut;
		}

		/// <summary>
		/// Reads the values of a field for every row. When a sort field is given, the rows are
		/// read through a TableSort so the values come back in sorted order.
		/// </summary>
		/// <param name="table">Table containing records of interest</param>
		/// <param name="fieldName">Field to pull out values for</param>
		/// <param name="sortFieldName">Field used to sort output</param>
		/// <returns>Dictionary of values</returns>
		public static Dictionary<string, ICollection> GetRowValues(ITable table, string fieldName, string sortFieldName)
		{
			// The order of arguments differs from the other overload: the sort field comes before
			// the limit and the field list.
			return GetRowValues(table, sortFieldName, -1, fieldName);
		}
	 
		/// <summary>
		/// Reads the values of the given fields for every row. When a sort field is given, the rows are
		/// read through a TableSort so the values come back in sorted order.
		/// </summary>
		/// <param name="table">Table containing records of interest</param>
		/// <param name="sortFieldName">Field used to sort output</param>
		/// <param name="maxToReturn">Limit to number of values returned. -1 signifies no limit</param>
		/// <param name="fieldNames">Variable length array of fields to look at</param>
		/// <returns>Dictionary of values for each field</returns>
		public static Dictionary<string, ICollection> GetRowValues(ITable table, string sortFieldName, int maxToReturn, params string[] fieldNames)
		{
			// Dictionary to keep track of field values
			Dictionary<string, ICollection> retDict = new Dictionary<string, ICollection>();
			ArrayList arr = new ArrayList();
			ICursor cursor = null;
			ITableSort tSorter = null;
			IRow thisRow = null;
			// List<int> will contain integers of the fields, so that way we can find the proper row in the cursor by index
			List<int> fieldIndex = new List<int>();
			// List<esriType> will contain the esriType of the fields
			List<esriFieldType> indexType = new List<esriFieldType>();
			int fieldIDX;
			bool found = false;

			try
			{
				foreach (string fieldName in fieldNames)
				{
					// Check to see if the field exists
					fieldIDX = table.FindField(fieldName);
					fieldIndex.Add(fieldIDX);
					if (fieldIDX >= 0)
					{
						found = true;
						indexType.Add(table.Fields.get_Field(fieldIDX).Type);
					}
					else
						indexType.Add(esriFieldType.esriFieldTypeString);
					// Every requested field gets a list even when it does not exist; missing
					// fields simply stay empty.
					retDict[fieldName] = new ArrayList();
				}
				// When none of the fields exist, no cursor is opened and the dictionary holds only
				// empty lists.
				if (found)
				{
					// Only sort when the sort field exists
					if (!String.IsNullOrEmpty(sortFieldName) && table.FindField(sortFieldName) >= 0)
					{
						tSorter = new TableSortClass();
						tSorter.Table = table;
						tSorter.Fields = sortFieldName;
						// Sorting reads every field of the table; the unsorted branch limits the
						// cursor to the requested fields.
						tSorter.Sort(null);
						cursor = tSorter.Rows;
					}
					else
					{
						IQueryFilter qf = new QueryFilterClass();
						qf.SubFields = String.Join(",", fieldNames);
						// Cursors here are recycling, so values are read from each row before
						// NextRow replaces it.
						cursor = table.Search(qf, true);
					}
					while ((thisRow = cursor.NextRow()) != null)
					{
						// Break variable
						if (maxToReturn == 0)
							break;
						// fieldNames is indexed by position, which assumes the names are distinct;
						// a duplicate name gives fewer dictionary keys than fieldNames.
						for (int i = 0; i < retDict.Keys.Count; i++)
						{
							object val;
							arr = retDict[fieldNames[i]] as ArrayList;
							fieldIDX = (int)fieldIndex[i];
							if (fieldIDX >= 0)
							{
								val = thisRow.get_Value((int)fieldIDX);
								// Null values are added as DBNull without conversion, so each list
								// has one entry per row.
								if (!System.Convert.IsDBNull(val))
								{
									switch (indexType[i])
									{
										case esriFieldType.esriFieldTypeDouble:
											val = System.Convert.ToDouble(val);
											break;
										case esriFieldType.esriFieldTypeInteger:
											val = System.Convert.ToInt32(val);
											break;
										case esriFieldType.esriFieldTypeSingle:
											val = System.Convert.ToSingle(val);
											break;
										case esriFieldType.esriFieldTypeSmallInteger:
											val = System.Convert.ToInt16(val);
											break;
										case esriFieldType.esriFieldTypeString:
											val = System.Convert.ToString(val);
											break;
										case esriFieldType.esriFieldTypeDate:
											val = System.Convert.ToDateTime(val);
											break;
										case esriFieldType.esriFieldTypeOID:
											val = System.Convert.ToInt32(val);
											break;
									}
								}
								arr.Add(val);
							}
						}
						maxToReturn--;
					}
				}
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				// The cursor and sorter are released here on every path, including failures.
				if (cursor != null)
					Marshal.ReleaseComObject(cursor);
				cursor = null;
				if (tSorter != null)
					Marshal.ReleaseComObject(tSorter);
				tSorter = null;
			}
			return retDict;
		}

		/// <summary>
		/// Sets the definition expression for a layer that is or contains an ITableDefinition to only display the given scenario or map
		/// </summary>
		/// <param name="tabledef">The table we want to set the definition for</param>
		/// <param name="mapName">The map name we want to use: cannot be null</param>
		public static void SetDefinitionExpression(ITableDefinition tabledef, string mapName)
		{
			// The scenario filter is applied only when the class has the scenario field, either
			// plain or qualified with the dataset's browse name. Layers without it keep their
			// current expression.
			string s;
			bool bscen = true;
			IClass arClass = (tabledef as IClass);
			IDataset arDataset = (tabledef as IDataset);
			if (arClass != null)
			{
				// When tabledef is not an IClass, bscen stays true and the expression is set
				// without checking for the field.
				bscen = !(arClass.FindField(AnalysisWorkspace.ScenarioFieldName) == -1);
				if (!bscen)
				{
					try
					{
						if(arDataset != null)
							bscen = !(arClass.FindField(arDataset.BrowseName+ "." + AnalysisWorkspace.ScenarioFieldName) == -1);
					}
					catch { }
				}
			}
			if (bscen)
			{
				// An empty mapName clears the filter, so linked or static copies show every row.
				if (mapName != "")
				{
					s = AnalysisWorkspace.GetScenarioDefinition(mapName);
					if (arDataset != null)
					{
						try
						{
							// The filter is qualified with the browse name, so a joined layer
							// still resolves the scenario field to the right table.
							s = arDataset.BrowseName + "." + s;
						}
						catch (Exception) { }
					}
				}
				else
				{
					s = "";

				}

				tabledef.DefinitionExpression = s;
			}
		}

		public static void RemoveDefinitionExpression(IDataLayer dataLayer)
		{
			ITableDefinition tableDef = dataLayer as ITableDefinition;
			if (tableDef != null)
			{
				tableDef.DefinitionExpression = "";
			}
		}

		/// <summary>
		/// Copies all the dynamic copies of this layer into persistent, so that it will be there in the FGDB even after the map is updated / scenario is deleted as part of a conform, etc.
		/// </summary>
		/// <param name="layer">The dynamic layer we want to copy</param>
		public static void CopyDynamicLayerToFGBD(ICVLayer layer)
		{
			IDataset sourceDataset = null;
			IEnumName     aENum = null;
			IName        aNameFrom = null;
			IEnumNameMapping aWkspNameMap = null;

			GeoDBDataTransferClass gd = new GeoDBDataTransferClass();
			object lyr = null;
			lyr = layer.GetArcLayer("");
			if (lyr is IFeatureLayer)
			{
				sourceDataset = (IDataset)((IFeatureLayer)lyr).FeatureClass;
			}
			else if (lyr is IStandaloneTable)
			{
				sourceDataset = (IDataset)((IStandaloneTable)lyr).Table;
			}
			else
			{
				throw new Exception("Unrecognized layer type when copying to File Geodatabase.");
			}
			aENum = new NamesEnumeratorClass();
			((IEnumNameEdit)aENum).Add(sourceDataset.FullName);

			try
			{
				aNameFrom = (IName)AnalysisWorkspace.GetWorkspaceName(layer.Analysis, true);
			}
			catch (Exception e)
			{
				throw new Exception("Couldn't open the file geodatabase: " + e.Message, e);
			}

			if (gd.GenerateNameMapping(aENum, aNameFrom, out aWkspNameMap))
			{
				throw new Exception("A dataset with that name already exists in the file geodatabase.");
			}
			else
			{
				gd.Transfer(aWkspNameMap, aNameFrom);
			}
			return;
		}

		/// <summary>
		/// Gets the shapefield name for a feature layer, returns the empty string if it's not a feature layer
		/// </summary>
		/// <param name="lyr">The layer we want to search</param>
		/// <returns>string</returns>
		public static string GetShapeFieldName(object lyr)
		{
			if (lyr is IFeatureLayer)
			{
				return ((IFeatureLayer)lyr).FeatureClass.ShapeFieldName;
			}
			return "";
		}


		/// <summary>
		/// Gets the OBJECTID for a tablelayer
		/// </summary>
		/// <param name="lyr">The layer we want to search</param>
		/// <returns>string</returns>
		public static string GetOIDFieldName(object lyr)
		{
			if (lyr is IFeatureLayer)
			{
				return ((ITable)lyr).OIDFieldName;
			}
			else if (lyr is IStandaloneTable)
			{
				return ((IStandaloneTable)lyr).Table.OIDFieldName;
			}
			return "";
		}

		/// <summary>
		/// Removes a field from a featurelayer or standalonetable
		/// </summary>
		/// <param name="lyr">The layer we want to delete a field from</param>
		/// <param name="sFieldName">Field name to be removed</param>
		public static void DeleteField(object lyr, string sFieldName)
		{
			try
			{
				IClass aClass = null;
				if (lyr is IFeatureLayer)
				{
					IFeatureLayer aFLyr = (IFeatureLayer)lyr;
					if (aFLyr == null)           
						throw new ArcException("Can't find layer or feature layer");
					else
						aClass = (IClass)aFLyr.FeatureClass;
				}
				else if (lyr is IStandaloneTable)
				{
					IStandaloneTable aSlt = (IStandaloneTable)lyr;
					if (aSlt == null)
						throw new ArcException("Can't find standalone");
					else
						aClass = (IClass)aSlt;
				}
				else
					throw new ArgumentException("Layer must be a feature layer or standalone table");

				int fldPos = -1;

				fldPos = aClass.FindField(sFieldName);
				if (fldPos != -1)
				{
					IField fld = aClass.Fields.get_Field(fldPos);
					aClass.DeleteField(fld);
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Can't delete field.", e);
			}
		}

		/// <summary>
		/// Adds a field to a featurelayer or standalontable
		/// </summary>
		/// <param name="lyr">The layer we want to add to</param>
		/// <param name="FldProps">The fieldproperties we want tio add</param>
		public static string AddField(object lyr, ICVFieldProps FldProps)
		{
			try
			{
				IClass aClass = null;
				IField fld = null;

				if (lyr is IFeatureLayer)
				{
					IFeatureLayer aFLyr = (IFeatureLayer)lyr;
					if (aFLyr == null)        
						throw new ArcException("Can't find layer or feature layer");
					else
						aClass = (IClass)aFLyr.FeatureClass;
				}
				else if (lyr is IStandaloneTable)
				{
					IStandaloneTable aSlt = (IStandaloneTable)lyr;
					if (aSlt == null)
						throw new ArcException("Can't find standalone");
					else
						aClass = (IClass)aSlt;
				}
				else
					throw new ArgumentException("Layer must be a feature layer or standalone table");
								
				fld = FldProps.ToIField();
				IDataset pDataSet =(IDataset)aClass;
				string newName = ValidateFieldName(fld.Name, pDataSet.Workspace);
				// Suffixes are appended until the name is free. Names of 10 characters or fewer go
				// through the overload that takes 10, which suggests a 10-character name limit for
				// some workspaces.
				while (aClass.FindField(newName) >= 0)
				{
					if (newName.Length > 10)
						newName = StringMod.AppendNumber(newName);
					else
						newName = StringMod.AppendNumber(newName, 10);
				}
				// When the name had to change, the requested name is kept as the alias so users
				// still see it.
				if (newName.ToLower() != fld.Name.ToLower())
				{
					IFieldEdit fldEd = (IFieldEdit)fld;
					fldEd.AliasName = fldEd.Name;
					fldEd.Name = newName;
				}

				// Adding a field needs an exclusive schema lock where the dataset supports one;
				// the finally block returns it to shared even if AddField throws.
				ISchemaLock pSchemaLock = pDataSet as ISchemaLock;
				if (pSchemaLock != null)
					pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
				try
				{
					aClass.AddField(fld);
				}
				finally
				{
					if (pSchemaLock != null)
						pSchemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
				}
				pSchemaLock = null;
				pDataSet = null;
				aClass = null;
				// The returned name can differ from FldProps' name, so callers must use the return
				// value to address the new field.
				string ret = fld.Name;
				fld = null;
				// References are cleared and a collection forced so COM wrappers holding the class
				// are freed soon after the schema change.
				System.GC.Collect();
				return ret;
			}
			catch(Exception e)
			{
				throw new ArcException("Can't add field.", e);
			}
		}

		/// <summary>
		/// Validates a fieldName and returns a valid fieldname
		/// </summary>
		/// <param name="sName">The name we want to change</param>
		/// <param name="aWksp">The workspace to validate names for</param>
		/// <returns>string</returns>
		public static string ValidateFieldName(string sName, IWorkspace aWksp)
		{
			WorkspaceNamesChecker checker = null;
			try
			{
				// The name is tested on a throw-away integer field; only the name is validated,
				// not the field type.
				ICVFieldProps tryFieldName = new CVFieldProps(sName,ecv_FieldType.Integer);
				IFields fields = new FieldsClass();
				((IFieldsEdit)fields).AddField(tryFieldName.ToIField());
				checker = new WorkspaceNamesChecker(aWksp);
				IFields retFields = null;
				checker.ValidateFields(fields, ref retFields);
				// The first field of the validated set carries the name the workspace accepts,
				// which may differ from sName.
				return retFields.get_Field(0).Name;
			}
			catch(Exception e)
			{
				throw new ArcException("Field Validation error", e);
			}
			finally
			{
				checker.Dispose();
				checker = null;
			}
		}

		/// <summary>
		/// This method is to change the FieldNames into FieldAlias any changes to the actual field name will reset it by calling  removefield and Addfield Methods 
		/// </summary>
		/// <param name="lyr">Class of layer</param>
		/// <param name="sFieldName">Name of the field to change alias </param>
		/// <param name="sNewAliasName">New name for alias</param>
		public static void ChangeFieldAlias(object lyr, string sFieldName, string sNewAliasName)
		{
			try
			{ 
				ITableFields aFldsCol = null;
				if (lyr is ILayer)
				{
					if (lyr == null)          
						throw new ArcException("Can't find layer or feature layer");
					if (lyr is ITableFields)
						aFldsCol = (ITableFields)lyr;
				}
				else if (lyr is IStandaloneTable)
				{
					IStandaloneTable aSlt = (IStandaloneTable)lyr;
					if (aSlt == null)
						throw new ArcException("Can't find standalone table");
					if (aSlt is ITableFields)
						aFldsCol = (ITableFields)aSlt;
				}
				else
					throw new ArgumentException("Layer must be a layer or standalone table");


				if (aFldsCol != null)
				{
					int pFldPos = aFldsCol.FindField(sFieldName);
					if (pFldPos != -1 && aFldsCol.get_FieldInfo(pFldPos) != null)
					{
						aFldsCol.get_FieldInfo(pFldPos).Alias = sNewAliasName;
					}
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Can't change field alias", e);
			}        
		}
		
		/// <summary>
		/// Gets a collection of fields for a layer
		/// </summary>
		/// <param name="lyr">Layer to retrieve fields from</param>
		/// <returns>Hashtable containing fields and field values</returns>
		public static IDictionary GetFields(object lyr)
		{
			try
			{
				int i = 0;
				ITableFields aFldsCol = null;
				Hashtable hshFldCol = new Hashtable();
				// Network layers report their network attributes, keyed by attribute index,
				// instead of table fields.
				if (lyr is INetworkLayer)
				{
					INetworkAttribute aAttr = null;
					INetworkDataset aND = ((INetworkLayer)lyr).NetworkDataset;
					for (i = 0; i < aND.AttributeCount; i++)
					{
						aAttr = aND.get_Attribute(i);
						hshFldCol.Add(i, new CVNetworkFieldProps(aAttr));
					}
				}
				else if (lyr is ILayer)
				{
					if (lyr == null)           
						throw new ArcException("Layer is Nothing", ecv_ErrorLevel.Warning);
					else if (lyr is IRasterLayer)
						return new System.Collections.Specialized.ListDictionary();
					else if (lyr is ILayerFields)
						aFldsCol = (ITableFields)lyr;
					else
						return new System.Collections.Specialized.ListDictionary();
				}
				else if (lyr is IStandaloneTable)
				{
					IStandaloneTable lt = (IStandaloneTable)lyr;
					if (lt == null)
						throw new ArcException("Table is Nothing", ecv_ErrorLevel.Warning);
					aFldsCol = (ITableFields)lt;
				}
				else
					throw new ArgumentException("Layer must be a layer or standalone table");


				if (aFldsCol != null)
				{
					try
					{
						CVFieldProps fldp = null;
						for (i = 0; i < aFldsCol.FieldCount; i++)
						{
							fldp = new CVFieldProps(aFldsCol.get_Field(i));
							//Remove any 'qualified' schema prefix from the front of the name
							fldp.SetName(UnqualifyFieldName(fldp.Name, lyr));

							//Check to see if an alias exists and apply it 
							try
							{
								fldp.AliasName = aFldsCol.get_FieldInfo(i).Alias;
							}
							catch (Exception) { }
							hshFldCol.Add(i, fldp);
						}
					}
					catch(Exception e)
					{
						throw new ArcException("Field Property Error", e, ecv_ErrorLevel.Warning);
					}
				}
				return hshFldCol;
			}
			catch(Exception e)
			{
				throw new ArcException("Can't get fields", e);
			}
		}

		public static void SetFieldDecimals(object lyr, string sFieldName, int iDecimals)
		{
			try
			{
				if (lyr is ITableFields)
				{
					ITableFields aTFlds = null;
					int pFldPos = 0;            

					aTFlds = (ITableFields)lyr;
					pFldPos = aTFlds.FindField(sFieldName);
					if (pFldPos >= 0)
					{
						INumericFormat pNumFmt = null;
						IFieldInfo pFInfo = aTFlds.get_FieldInfo(pFldPos);

						pNumFmt = new NumericFormatClass();
						pNumFmt.RoundingOption = esriRoundingOptionEnum.esriRoundNumberOfDecimals;
						// Negative decimal counts are raised to 0.
						if (iDecimals < 0)
							iDecimals = 0;
						pNumFmt.RoundingValue = iDecimals;
						pFInfo.NumberFormat = (INumberFormat)pNumFmt;
					}
				}
				else
					throw new ArgumentException("Layer must implement ITableFields");
			}
			catch(Exception e)
			{
				// Failures here are only logged; the caller never sees an exception.
				RenmeLix.Utility.LogFile.Log(e.ToString());
			}        
		}

		public static ICVFieldProps GetFieldProps(object lyr, string FieldName)
		{
			int pPos = 0;
			ICVFieldProps fldProps = null;
			if (lyr is INetworkLayer)
			{
				fldProps = new CVNetworkFieldProps(((INetworkLayer)lyr).NetworkDataset.get_AttributeByName(FieldName));
			}
			else if (lyr is ILayer)
			{
				ILayerFields lyrFlds = null;             
				lyrFlds = (ILayerFields)(ILayer)lyr;

				pPos = lyrFlds.FindField(FieldName);
				if (pPos >= 0)
				{
					fldProps = new CVFieldProps(lyrFlds.get_Field(pPos));
				}
			}
			else if (lyr is IStandaloneTable)
			{
				IFields tblFlds = null;
				tblFlds = ((IStandaloneTable)lyr).Table.Fields;
				
				pPos = tblFlds.FindField(FieldName);
				if (pPos >= 0)
				{
					fldProps = new CVFieldProps(tblFlds.get_Field(pPos));
				}
			}
			else
				throw new ArgumentException("Argument must be a layer or standalone table");
            
			return fldProps;
		}

        public static string UnqualifyFieldName(string fieldName, object dataset)
        {
            // Only the exact "BrowseName." prefix is removed. With browse name "parcels",
            // "parcels.AREA" becomes "AREA" and "other.AREA" is unchanged.
            string prepend = null;
            if (dataset is IDataset)
            {
                prepend = ((IDataset)dataset).BrowseName + ".";
                if(fieldName.StartsWith(prepend))
                {
                    return fieldName.Substring(prepend.Length);
                }
                return fieldName;
            }
            else 
                return fieldName;
        }


		/// <summary>
		/// A way to add an arbitrary index to a dataTable. ArcInfo tables are indexed
		/// through their own interface.
		/// </summary>
		/// <param name="table">ITable to add index to</param>
		/// <param name="indexName">A qualified name for the index</param>
		/// <param name="fieldName">The field name to create an index in</param>
		/// <returns></returns>
		public static bool AddIndexToDataTable(ITable table, ref string indexName, string fieldName)
		{
			// Returns false when the field is missing or the index could not be created. On
			// success with an ArcInfo table, indexName is changed to the field name.
			bool ret = false;
			int fieldPosition = table.FindField(fieldName);
			if (fieldPosition == -1)
				return false;

			// Handle ArcInfo dbfs slightly different
			if (table is IArcInfoTable)
			{
				// An error here is the only way to tell that the index already exists
				try
				{
					((IArcInfoTable)table).AddIndex(fieldName);
					// ArcInfo tables name the index after its field, so indexName is replaced with
					// the field name for the caller.
					indexName = fieldName; // Just assume the indexName = fieldname .. 
					ret = true;
				}
				catch
				{
					// Any failure, including an index that already exists, reports false; the
					// exception is discarded.
					ret = false;
				}
			}
			else
			{
				IField testField = table.Fields.get_Field(fieldPosition);
				IFields fields = new FieldsClass();
				
				IFieldsEdit fieldsEdit = (IFieldsEdit)fields;
				fieldsEdit.FieldCount = 1;
				fieldsEdit.set_Field(0, testField);
				IIndex index = new IndexClass();
				IIndexEdit indexEdit = (IIndexEdit)index;
				indexEdit.Fields = fields;
				// The index is declared descending and non-unique, so duplicate field values are
				// allowed.
				indexEdit.IsAscending = false;
				indexEdit.IsUnique = false;
				indexEdit.Name = indexName;

				ISchemaLock sLock = table as ISchemaLock;

				try
				{
					// The count is taken before adding, so a later unchanged count shows that
					// ITable.AddIndex did nothing.
					int oldCount = table.Indexes.IndexCount;

					if (sLock != null)
						sLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);

					// This can actually break for SDE layers, so we check the indexcount after ..
					table.AddIndex(index);

					// When the table did not record the new index, it is added through
					// IIndexesEdit as a second route.
					if (oldCount == table.Indexes.IndexCount)
						((IIndexesEdit)(table.Indexes)).AddIndex(index);
					ret = true;
				}
				catch (Exception) { }
				finally
				{
					// The exclusive lock taken above is always downgraded to shared again, even
					// when adding fails.
					if (sLock != null)
						sLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
				}
			}
			return ret;
		}

		/// <summary>
		/// Attempt to delete an index by name
		/// </summary>
		/// <param name="table">ITable to look in</param>
		/// <param name="indexPosition">Index to delete, use FindIndex</param>
		public static void DeleteIndexFromDataTable(ITable table, int indexPosition)
		{
			IIndex index = table.Indexes.get_Index(indexPosition);
			// Also, handle ArcInfo dbfs slightly different
			if (table is IArcInfoTable)
			{
				try
				{
					((IArcInfoTable)table).DeleteIndex(index.Name);
				}
				catch
				{
					throw;
				}
			}
			else
			{
				ISchemaLock sLock = table as ISchemaLock;
				try
				{
					if (sLock != null)
						sLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
					
					// The count is taken under the exclusive lock so the comparison below sees
					// only this delete.
					int oldCount = table.Indexes.IndexCount;

					table.DeleteIndex(index);

					// This can actually break for SDE layers, so if it does .. delete the other way
					if (oldCount == table.Indexes.IndexCount)
						((IIndexesEdit)(table.Indexes)).DeleteIndex(index);
				}
				catch(Exception) 
				{ 
					throw; 
				}
				finally
				{
					if (sLock != null)
						sLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
				}
			}
		}

		/// <summary>
		/// Copies the field values from one row to another, intelligently looking up fields by name.
		/// Ignores uneditable fields and fields that fromRow has, but toRow does not
		/// </summary>
		/// <param name="fromRow">The row to read values from</param>
		/// <param name="toRow">The row to write values to</param>
		public static void CopyFieldValues(IRow fromRow, IRow toRow)
		{
			int i;
			for (int j = 0; j < fromRow.Fields.FieldCount; j++)
			{
				// Fields are matched by name, so the two rows can have different layouts. Fields
				// missing from toRow are skipped.
				i = toRow.Fields.FindField(fromRow.Fields.get_Field(j).Name);
				if (i != -1)
				{
					if (toRow.Fields.get_Field(i).Editable)
					{
						try
						{
							// A value the target cannot take, such as a wrong type or length, is
							// skipped and the remaining fields are still copied.
							toRow.set_Value(i, fromRow.get_Value(j));
						}
						catch //just skip it if there's a field value error
						{ }
					}
				}
			}
		}

        public static IBasicMap GetFocusMap(ICVAnalysis analysis)
        {
            return analysis.Document.FindMap(analysis.ActiveMapName);
        }

		public static void ContentsChanged(object doc)
		{
			if (doc is IActiveView)
			{
				((IActiveView)doc).ContentsChanged();
			}
		}

		public static ArrayList GetDataFrames(ICVAnalysis analysis)
		{
			ArrayList lst = new ArrayList();
			int iFrame = 0;
			for (iFrame = 0; iFrame < analysis.Document.MapCount; iFrame++)
			{
				lst.Add(analysis.Document.GetMap(iFrame).Name);                          
			}
			return lst;
		}

		public static void ExecuteCommandItem(IDocument doc, string sUID)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.IUID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sUID;
				doc.CommandBars.Find(pUID, false, false).Execute();
			}
			catch (Exception e)
			{	
				throw new ArcException("Error Executing ArcMap command: "+ sUID, e);
			}
		}

		public static void ShowToolbar(IApplication app, string sUID, esriDockFlags aDockState)
		{
			try
			{
				ESRI.ArcGIS.esriSystem.IUID pUID = new ESRI.ArcGIS.esriSystem.UIDClass();
				pUID.Value = sUID;
				ICommandItem commandItem = app.Document.CommandBars.Find(pUID, false, false);
				if (commandItem != null && commandItem is ICommandBar)
				{
					ICommandBar commandBar = (ICommandBar)commandItem;
					// Only hidden toolbars are docked, so a visible toolbar keeps its position.
					if (!commandBar.IsVisible())
						commandBar.Dock(aDockState, null);

				}
			}
			catch (Exception e)
			{
				// Toolbar errors are shown as warnings and not thrown.
				RenmeLix.BasicUI.CVError.ShowError(new RenmeLix.BasicUI.Win32Window(app.hWnd), new ArcException("ShowToolbar error: " + sUID, e, ecv_ErrorLevel.Warning));
			}
		}

		/// <summary>
		/// Adds an arcgis dataset to analysis.activemap
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="sName">name of layer to add</param>
		/// <param name="aDS">arcdataset that needs to be turned into a layer</param>
		public static void AddLayer(ICVAnalysis analysis, string sName, IDataset aDS )
		{   
			try
			{
				if (aDS is IFeatureClass)
				{
					IFeatureLayer aFClass = new FeatureLayerClass();
					aFClass.FeatureClass = (IFeatureClass)aDS;
					aFClass.Name = sName;
					AddLayer(analysis, aFClass);
				}
				else if (aDS is IRasterDataset)
				{
					IRasterLayer aRsLayer = new RasterLayerClass();
					aRsLayer.Name = sName;
					aRsLayer.CreateFromDataset((IRasterDataset)aDS);
					AddLayer(analysis, aRsLayer);
				}
				else if (aDS is ITable)
				{
					IStandaloneTable aSTab = null;
					aSTab = new StandaloneTableClass();
					aSTab.Table = (ITable)aDS;
					aSTab.Name = sName;
					AddLayer(analysis, aSTab);
				}

			}
			catch (Exception e)
			{
				throw new ArcException("AddLayer error...", e);
			}
		}

		/// <summary>
		/// Adds a dataset to analysis.activemap
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="sName">name of layer to add</param>
		/// <param name="aDSProps">cvdatasetprops of the dataset to add</param>
		/// <param name="sAVLFile">AVL file used to set legend on the layer we are adding</param>
		public static void AddLayer(ICVAnalysis analysis, string sName, CVDatasetProps aDSProps, string sAVLFile)
		{
			AddLayer(analysis, sName, aDSProps, sAVLFile, true);
		}

		/// <summary>
		/// Adds a dataset to analysis.activemap
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="sName">name of layer to add</param>
		/// <param name="aDSProps">cvdatasetprops of the dataset to add</param>
		/// <param name="sAVLFile">AVL file used to set legend on the layer we are adding</param>
		/// <param name="bVisible">visibility of the new layer</param>
		public static void AddLayer(ICVAnalysis analysis, string sName, CVDatasetProps aDSProps, string sAVLFile, bool bVisible)
		{
			try
			{
				IName aDSName = (IName)aDSProps.AODatasetName;
				ILayer aLyr = null;
				IStandaloneTable aSTbl = null;
				bool hasAVL = false;

				switch (aDSProps.Type)
				{
					case (ecv_DatasetType.FeatureClass):
						ILayerFactory lyrFact;
						// CAD feature classes need the CAD layer factory; only the first layer it
						// creates is used.
						if (aDSProps.WorkspaceProperties.Type == ecv_WorkspaceType.CAD)
						{
							lyrFact = new CadFeatureLayerFactoryClass();
							IEnumLayer lyrs = lyrFact.Create(aDSName);
							lyrs.Reset();
							aLyr = lyrs.Next();
						}
						else
						{
							FeatureLayerClass fLyr = new FeatureLayerClass();
							((IFeatureLayer)fLyr).FeatureClass = (IFeatureClass)aDSName.Open();
							aLyr = fLyr;
						}
						hasAVL = true;

						break;
					case (ecv_DatasetType.Raster):
						RasterLayerClass rLyr = new RasterLayerClass();
						((IRasterLayer)rLyr).CreateFromDataset((IRasterDataset)aDSName.Open());
						aLyr = rLyr;
						break;
					case (ecv_DatasetType.TableClass):
						aSTbl = new StandaloneTableClass();
						aSTbl.Table = (ITable)aDSName.Open();
						break;
					case (ecv_DatasetType.TIN):
						TinLayerClass tLyr = new TinLayerClass();
						((ITinLayer)tLyr).Dataset = (ITin)aDSName.Open();
						aLyr = tLyr;
						break;
					case (ecv_DatasetType.CAD):
						ICadLayer cLyr = (ICadLayer)new CadLayerClass();
						cLyr.CadDrawingDataset = (ICadDrawingDataset)aDSName.Open();
						aLyr = cLyr;
						break;
				}

				if (aLyr != null)
				{
					aLyr.Name = sName;
					aLyr.Visible = bVisible;
					// Only feature layers take an AVL legend, and an empty path skips it.
					if (hasAVL && sAVLFile != "")
					{
						IFeatureRenderer fRend = CreateLegend(sAVLFile);
						if (fRend != null)
						{
							((IGeoFeatureLayer)aLyr).Renderer = fRend;
						}
					}
					ArcHelper.AddLayer(analysis, aLyr);
				}
				else if (aSTbl != null)
				{
					aSTbl.Name = sName;
					ArcHelper.AddLayer(analysis, aSTbl);
				}
			}
			catch (Exception e)
			{
				throw new ArcException("AddLayer error...", e);
			}
		}

		/// <summary>
		/// Adds a layer to analysis.activemap
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="aLyr">layer to be added</param>
		public static void AddLayer(ICVAnalysis analysis, ILayer aLyr)
		{
			// Layers go to the active map when it is a scenario, otherwise to the base scenario
			// map.
			if (analysis.ActiveMapIsScenario)
			{
				ArcHelper.AddLayer(analysis, aLyr, GetFocusMap(analysis));
			}
			else
			{
				ArcHelper.AddLayer(analysis, aLyr, analysis.Scenarios.BaseScenario.Map);
			}

		}

		/// <summary>
		/// Adds a layer to analysis.activemap
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="aSTbl">standalonetable to be added</param>
		public static void AddLayer(ICVAnalysis analysis, IStandaloneTable aSTbl)
		{
			if (analysis.ActiveMapIsScenario)
			{
				ArcHelper.AddLayer(analysis, aSTbl, GetFocusMap(analysis));
			}
			else
			{
				ArcHelper.AddLayer(analysis, aSTbl, analysis.Scenarios.BaseScenario.Map);
			}
		}

		/// <summary>
		/// Adds a layer to the specified map
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="aLyr">layer to be added</param>
		/// <param name="aMap">dataframe/map to add the layer to</param>
		public static void AddLayer(ICVAnalysis analysis, ILayer aLyr, IBasicMap aMap)
		{ 
			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			// Events are enabled during the add so the analysis registers the new layer; the prior
			// setting is restored in finally.
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.All;
			try
			{
				aMap.AddLayer(aLyr);
				aMap = null;
				ContentsChanged(analysis.Document.Document);
			}
			catch (Exception e)
			{
				throw new ArcException("AddLayer error...", e);
			}
			finally
			{
				analysis.ActiveDocumentEvents = docEvents;
			}

		}

		/// <summary>
		/// Adds a layer to the specified map
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="aSTbl">standalonetable to be added</param>
		/// <param name="aMap">dataframe/map to add the layer to</param>
		public static void AddLayer(ICVAnalysis analysis, IStandaloneTable aSTbl, IBasicMap aMap)
		{
			ecv_DocumentEvents docEvents = analysis.ActiveDocumentEvents;
			analysis.ActiveDocumentEvents = ecv_DocumentEvents.All;
			try
			{
				((ITableCollection)(IStandaloneTableCollection)aMap).AddTable(aSTbl.Table);
				ContentsChanged(analysis.Document.Document);
			}
			catch (Exception e)
			{
				throw new ArcException("AddLayer error...", e);
			}
			finally
			{
				analysis.ActiveDocumentEvents = docEvents;
			}
		}

		/// <summary>
		/// Inserts a layer from another map to the specified map
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="layer">layer to be added</param>
		/// <param name="layerIndex">position to insert the layer at, -1 to add it</param>
		/// <param name="parentGroupId">The layer id of the parent group, only used if the layer was a layer</param>
		/// <param name="targetMap">dataframe/map to add the layer to</param>
		public static void CopyAndInsertLayer(ICVAnalysis analysis, ILayer layer, int layerIndex, int parentGroupId, IBasicMap targetMap)
		{
			ILayer aLyr;
			string s;
			ICVLayer cvlyr;
			int lid = GetLayerId(layer);
			cvlyr = (ICVLayer)analysis.Layers[lid];
			IGroupLayer parentGroup;
			IMapLayers mapLyrs;
			// Only dynamic, unlinked layers are filtered to the target map's scenario.
			if (cvlyr != null && cvlyr.IsDynamic && !(cvlyr.IsLinked))
			{
				s = targetMap.Name;
			}
			else
			{
				s = "";
			}

			//If the parent group is specified in the CV layer props for the layer we are copying, we need to insert it into the same group
			ICompositeLayer compositeCopyLayer = null;
			mapLyrs = (IMapLayers)targetMap;
			aLyr = CopyLayer(ref layer, s);
			compositeCopyLayer = aLyr as ICompositeLayer;

			if (compositeCopyLayer != null)
			{
				SetupCopiedSubLayers(analysis, (ICompositeLayer)layer, ref compositeCopyLayer, targetMap);
			}
			// -1 appends; a parent group that is not found also appends.
			if (layerIndex != -1)
			{
				if (parentGroupId != -1)
				{
					parentGroup = GetLayer(targetMap, (int)parentGroupId, "{EDAD6644-1810-11D1-86AE-0000F8751720}") as IGroupLayer;
					if (parentGroup != null)
					{
						mapLyrs.InsertLayerInGroup(parentGroup, aLyr, false, (int)layerIndex);
					}
					else
					{
						mapLyrs.AddLayer(aLyr);
					}
				}
				else
				{
					mapLyrs.InsertLayer(aLyr, false, (int)layerIndex);
				}
			}
			else
			{
				mapLyrs.AddLayer(aLyr);
			}
		}

		private static void SetupCopiedSubLayers(ICVAnalysis analysis, ICompositeLayer srcCompLyr, ref ICompositeLayer copyCompLyr, IBasicMap map)
		{
			ILayerExtensions lyrExts;
			ILayer lyr, copylyr;
			int lid;
			ArrayList badList = new ArrayList();

			for (int i = 0; i < srcCompLyr.Count; ++i)
			{
				lyr = srcCompLyr.get_Layer(i);
				copylyr = copyCompLyr.get_Layer(i);

				lyrExts = copylyr as ILayerExtensions;
				if (lyrExts != null)
				{
					CopyLayerProperties((ILayerExtensions)lyr, ref lyrExts);
				}
				lid = GetLayerId(lyr);
				// Sub-layers already present in the target map are marked and removed from the
				// copy to avoid duplicates.
				if (GetLayer(map, lid) != null) //already in the map, don't want it double added
				{
					badList.Add(i);
				}
				//If the layer in the template was dynamic, we need to fix its definition expression
				else if (lyr is IDataLayer)
				{
					ICVLayer cvlyr = null;
					if (lid >= 0)
					{
						cvlyr = (ICVLayer)analysis.Layers[lid];
					}
					else
					{
						cvlyr = (ICVLayer)analysis.Layers[lyr.Name];
					}
					if (cvlyr != null && cvlyr.IsDynamic && (!cvlyr.IsLinked))
					{
						ArcHelper.SetDefinitionExpression((ITableDefinition)copylyr, map.Name);
					}
				}
				else if (lyr is ICompositeLayer && copylyr is ICompositeLayer)
				{
					ICompositeLayer copyLyr = copylyr as ICompositeLayer;
					SetupCopiedSubLayers(analysis, (ICompositeLayer)lyr, ref copyLyr, map);
				}
			}

			if (badList.Count > 0)
			{
				IGroupLayer newGroup = copyCompLyr as IGroupLayer;
				if (newGroup != null)
				{
					// Delete in descending order
					for (int i = badList.Count - 1; i >= 0; i--)
					{
						newGroup.Delete(copyCompLyr.get_Layer((int)badList[i]));
					}
				}
			}
		}

		public static void CopyAndAddTable(ICVAnalysis analysis, IStandaloneTable table, IBasicMap targetMap)
		{
			//Need to see if target is dynamic, if so we need to modify the def expression
			ICVLayer cvlyr = (ICVLayer)analysis.Layers[table.Name];
			IStandaloneTable newTable = null;
			IStandaloneTableCollection tables;
			if (cvlyr != null && cvlyr.IsDynamic)
			{
				// Linked dynamic tables stay unfiltered; unlinked ones filter to the target
				// scenario.
				string mname = cvlyr.IsLinked ? "" : targetMap.Name;
				newTable = ArcHelper.CopyTable(table, mname);
			}
			else
			{
				newTable = ArcHelper.CopyTable(table, "");
			}

			tables = (IStandaloneTableCollection)targetMap;
			CVScenario scen = analysis.Scenarios[targetMap.Name] as CVScenario;
			// Scenario events are paused around the add so the new table does not set off its own
			// handling.
			scen.StopEvents();
			tables.AddStandaloneTable(newTable);
			scen.StartEvents();
		}

		private static IFeatureRenderer CreateLegend(string sAVLFile)
		{
			IFeatureRenderer fRend = null;
			try
			{
				if (sAVLFile != "")
				{
					IAVObjectConverter aConv = new AVObjectConverterClass();
					aConv.ReadObjects(sAVLFile);
	                
					IAVObject aObj = aConv.NextObject();
					while (aObj != null)
					{
						// The first "Legend" object in the file becomes the renderer; a file
						// without one gives null.
						if (aObj.Type == "Legend")
						{
							return aConv.ConvertLegend(aObj);
						}
						aObj = aConv.NextObject();
					}
				}
			}
			catch(Exception e)
			{
				CVError.ShowError(null, "CreateLegend Error:", e);
				fRend = null;
			}
			return fRend;
		}

		/// <summary>
		/// Exports the dataframe to a picture file
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dataframe</param>
		/// <param name="sScenarioName">DataFrame name</param>
		/// <param name="sFile">File name of exported image</param>
		/// <param name="iHeight">Height of exported image</param>
		/// <param name="iWidth">Width of exported image</param>
		public static void ExportDataframe(ICVAnalysis analysis, string sScenarioName, string sFile, short iHeight, short iWidth)
		{
			// Default JPEG quality is 100; a height or width of 0 means derive it or use the frame
			// size.
			ExportDataframe(analysis, sScenarioName, sFile, iHeight, iWidth, 100);
		}

		/// <summary>
		/// Exports the dataframe to a picture file
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dataframe</param>
		/// <param name="sScenarioName">DataFrame name</param>
		/// <param name="sFile">File name of exported image</param>
		/// <param name="iHeight">Height of exported image</param>
		public static void ExportDataframe(ICVAnalysis analysis, string sScenarioName, string sFile, short iHeight)
		{
			// Width 0 tells the main overload to derive the width from the height and the aspect
			// ratio.
			ExportDataframe(analysis, sScenarioName, sFile, iHeight, (short)0, 100);
		}

		/// <summary>
		/// Exports the dataframe to a picture file
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dataframe</param>
		/// <param name="sScenarioName">DataFrame name</param>
		/// <param name="sFile">File name of exported image</param>
		public static void ExportDataframe(ICVAnalysis analysis, string sScenarioName, string sFile)
		{
			// Both sizes 0 exports at the focus map frame size.
			ExportDataframe(analysis, sScenarioName, sFile, (short)0, (short)0, 100);
		}

		/// <summary>
		/// Exports the dataframe to a picture file
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dataframe</param>
		/// <param name="sScenarioName">Dataframe name</param>
		/// <param name="sFile">File name of exported image</param>
		/// <param name="iHeight">Height of exported image</param>
		/// <param name="iWidth">Width of exported image</param>
		/// <param name="iQuality">Quality of exported image</param>
		public static void ExportDataframe(ICVAnalysis analysis, string sScenarioName, string sFile, short iHeight, short iWidth, short iQuality)
		{
			try
			{
				IBasicMap aMap = null;
				aMap = analysis.Scenarios[sScenarioName].Map;

				if (aMap is IActiveView)
				{
					double x1, y1, x2, y2;
					x1 = 0;
					x2 = 0;
					y1 = 0;
					y2 = 0;
					IActiveView activeView = (IActiveView)aMap;


					//always use the export frame of the current focus map, since the scenario
					//data frame will not have been sized appropriately.
					IActiveView focusMapView = (IActiveView) GetFocusMap(analysis);
					ESRI.ArcGIS.Output.JpegExporterClass pExportJpeg = new ESRI.ArcGIS.Output.JpegExporterClass();
					tagRECT pageLayoutExportFrame = focusMapView.ExportFrame;
					IJpegExporter pJpegExp = null;
					int hDC = 0;
					pJpegExp = (IJpegExporter)pExportJpeg;
					pJpegExp.Quality = iQuality;

					IEnvelope outEnv = new EnvelopeClass();
					outEnv.PutCoords(pageLayoutExportFrame.left, pageLayoutExportFrame.top, pageLayoutExportFrame.right, pageLayoutExportFrame.bottom);

					// The resolution is read before PixelBounds is set and then written back
					// unchanged, so setting the bounds does not alter it.
					short res = ((IExporter)pExportJpeg).Resolution;
					((IExporter)pExportJpeg).PixelBounds = outEnv;
					((IExporter)pExportJpeg).Resolution = res;
					((IExporter)pExportJpeg).ExportFileName = sFile;

					// A missing dimension is derived from the exporter's aspect ratio. Width 800
					// on a 600x400 frame gives height 400 * 800 / 600 = 533.
					if (iHeight == 0 && iWidth > 0)
					{
						iHeight = System.Convert.ToInt16((Convert.ToDouble(pJpegExp.Height) * Convert.ToDouble(iWidth)) / Convert.ToDouble(pJpegExp.Width));
					}
					if (iWidth == 0 && iHeight > 0)
					{
						iWidth = System.Convert.ToInt16((Convert.ToDouble(pJpegExp.Width) * Convert.ToDouble(iHeight)) / Convert.ToDouble(pJpegExp.Height));
					}
					// If neither size was given (both zero), the export uses the focus map's frame
					// size in pixels.
					if (iHeight > 0)
					{
						pJpegExp.Height = iHeight;
						pJpegExp.Width = iWidth;
					}
					else if (focusMapView != null)
					{
						pJpegExp.Height = System.Convert.ToInt16(focusMapView.ExportFrame.bottom - focusMapView.ExportFrame.top);
						pJpegExp.Width = System.Convert.ToInt16(focusMapView.ExportFrame.right - focusMapView.ExportFrame.left);
					}
					// The exporter's pixel bounds are read back so the rectangle passed to Output
					// matches what the exporter will write.
					outEnv = ((IExporter)pExportJpeg).PixelBounds;
					outEnv.QueryCoords(out x1, out y1, out x2, out y2);

					pageLayoutExportFrame.left = System.Convert.ToInt32(x1);
					pageLayoutExportFrame.right = System.Convert.ToInt32(x2);

					pageLayoutExportFrame.top = System.Convert.ToInt32(y1);
					pageLayoutExportFrame.bottom = System.Convert.ToInt32(y2);

					// StartExporting returns the device context handle that Output draws into;
					// FinishExporting must follow to write the file.
					hDC = ((IExporter)pExportJpeg).StartExporting();

					//outputs a JPEG image of the map
					activeView.Output(hDC, (int)res, ref pageLayoutExportFrame, focusMapView.Extent, null);

					((IExporter)pExportJpeg).FinishExporting();
				}
			}
			catch (Exception e)
			{
				throw new ArcException("ExportDataFrame...", e);
			}
		}

		/// <summary>
		/// Exports the dataframe to a JPEG file at the given resolution, limited to a maximum pixel size
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="sScenarioName"></param>
		/// <param name="sFile"></param>
		/// <param name="exportEnv"></param>
		/// <param name="dpi"></param>
		/// <param name="maxSize"></param>
		/// <returns></returns>
		public static tagRECT ExportDataframe_dpi(ICVAnalysis analysis, string sScenarioName, string sFile, IEnvelope exportEnv, int dpi, int maxSize)
		{
			tagRECT exportSize; 
			exportSize.bottom = 0;
			exportSize.left = 0;
			exportSize.right = 0;
			exportSize.top = 0;
			try
			{
				IBasicMap aMap = null;
				IEnvelope outputEnvelope = null;

				aMap = analysis.Scenarios[sScenarioName].Map;
				if (aMap is IActiveView)
				{					 
					IExport pExport = new ExportJPEGClass();
					pExport.ExportFileName = sFile;					

					int pHDC = 0;

					int logicDPIx = 96;
					try
					{
						long pDesk = 0;
						pDesk = ArcHelper.GetDC(0);
						// The desktop DC is queried for its logical horizontal DPI. If the call
						// fails, 96 stays as the default.
						logicDPIx = ArcHelper.GetDeviceCaps((int)pDesk, 88);
						// The DC from GetDC must be released on the same window handle (0, the
						// desktop), or the handle leaks.
						ArcHelper.ReleaseDC(0, (int)pDesk);
					}
					catch
					{}

					IActiveView focusMapView = (IActiveView) GetFocusMap(analysis);
					tagRECT pageLayoutExportFrame;

					// Add capability to use an extent
					if (exportEnv != null)
					{
						//get x,y of upper left, lower right 
						//based on document-to-screen ratio
						IDisplayTransformation displayTrans = focusMapView.ScreenDisplay.DisplayTransformation;
						int ulX;
						int ulY;
						displayTrans.FromMapPoint(exportEnv.UpperLeft, out ulX, out ulY);
						int lrX;
						int lrY;
						displayTrans.FromMapPoint(exportEnv.LowerRight, out lrX, out lrY);

						pageLayoutExportFrame.top = 0;
						pageLayoutExportFrame.left = 0;
						// The frame is rebased to the origin: only the pixel width and height of
						// the requested envelope are kept.
						pageLayoutExportFrame.bottom = lrY - ulY;
						pageLayoutExportFrame.right = lrX - ulX;
					}
					else
					{
						pageLayoutExportFrame = focusMapView.ExportFrame;
					}

					double tempRetval;
					double dbldpi;
					double dblLogicdpix;

					dbldpi = Convert.ToDouble(dpi);
					dblLogicdpix = Convert.ToDouble(logicDPIx);
					// Each edge is scaled by dpi / screen DPI. A 960-pixel-wide frame at 300 dpi
					// on a 96 DPI screen becomes 960 * 300 / 96 = 3000 pixels.
					tempRetval = ((double)pageLayoutExportFrame.bottom * (dbldpi / dblLogicdpix));
					exportSize.bottom = Convert.ToInt32(tempRetval);
					tempRetval = ((double)pageLayoutExportFrame.left * (dbldpi / dblLogicdpix));
					exportSize.left = Convert.ToInt32(tempRetval);
					tempRetval = ((double)pageLayoutExportFrame.top * (dbldpi / dblLogicdpix));
					exportSize.top = Convert.ToInt32(tempRetval);
					tempRetval = ((double)pageLayoutExportFrame.right * (dbldpi / dblLogicdpix));
					exportSize.right = Convert.ToInt32(tempRetval);

					// Clip the size so very large exports don't fail
					int height;
					int width;
					height = exportSize.bottom - exportSize.top;
					width = exportSize.right - exportSize.left;
					// When the longer side exceeds maxSize, that side is set to maxSize and the
					// other side keeps the aspect ratio. 4000x3000 with maxSize 2000 becomes
					// 2000x1500.
					if (Math.Max(height, width) > maxSize)
					{
						double temporary = Convert.ToDouble(maxSize);
						if (height >= width)
						{
							exportSize.bottom = maxSize;
							exportSize.left = 0;
							exportSize.top = 0;
							exportSize.right = Convert.ToInt32((temporary / Convert.ToDouble(height)) * width);
						}
						else
						{
							height = exportSize.bottom = Convert.ToInt32((temporary / Convert.ToDouble(width)) * height);
							exportSize.left = 0;
							exportSize.right = maxSize;
							exportSize.top = 0;
						}
					}
					else
						pExport.Resolution = Convert.ToDouble(dpi);
					IEnvelope outEnv = new EnvelopeClass();
					outEnv.PutCoords(exportSize.left, exportSize.top, exportSize.right, exportSize.bottom);

					pExport.PixelBounds = outEnv;
					if (exportEnv != null)
					{
						outputEnvelope = exportEnv;
					}
					else
					{
						outputEnvelope = (focusMapView).Extent;
					}
					IActiveView activeView = (IActiveView)aMap;
					pHDC = pExport.StartExporting();
					// The returned rectangle is the exact pixel frame that was rendered, so
					// callers can size the image they embed.
					activeView.Output(pHDC, Convert.ToInt32(pExport.Resolution), ref exportSize, outputEnvelope, null);
					pExport.FinishExporting();
					// Cleanup frees the exporter's resources after FinishExporting has closed the
					// file.
					pExport.Cleanup();
				}
			}
			catch (Exception)
			{
				throw;
			}
			return exportSize;
		}

		/// <summary>
		/// Gets the extent of a specified dataframe
		/// </summary>
		/// <param name="map">A map, the extent of which to find</param>
		/// <param name="bVisibleExtent">Flag to indicate  the visible extent</param>
		/// <returns></returns>
		public static IEnvelope GetDataFrameExtent(IMap map,  bool bVisibleExtent)
		{
			try
			{
				IActiveView docView = (IActiveView)map;
				IEnvelope dataFrameExtent = new EnvelopeClass();

				if (bVisibleExtent)
				{
					docView.Extent.QueryEnvelope(dataFrameExtent);
				}
				else
				{
					docView.FullExtent.QueryEnvelope(dataFrameExtent);
				}

				return dataFrameExtent;
			}
			catch (Exception e)
			{
				throw new ArcException("Error getting dataframe extent", e);
			}
		}		
		

		/// <summary> 
		/// This function will return spatial reference of the given map.  If no spatial reference is defined the function will return null.
		/// </summary>
        /// <param name="aMap">The scenario map for which we want the spatial Reference</param>
		public static ISpatialReference GetDataFrameSpatRef(IBasicMap aMap)
		{
			ISpatialReference aSpatRef = aMap.SpatialReference;
			
			// make sure it is not an undfined spatialreference
			if ((aSpatRef == null) | (aSpatRef is IUnknownCoordinateSystem))
				return null;
			else
				return aSpatRef;
		}

		/// <summary>
		/// Returns an arraylist of group layers in a dataframe
		/// </summary>
		/// <param name="aMap">A dataframe instance</param>
		/// <returns></returns>
		public static ArrayList GroupLayers(IBasicMap aMap)
		{
			if (aMap != null)
			{
				ArrayList outputArray = new ArrayList();
				try
				{
					for (int i = 0; i < aMap.LayerCount; i++)
					{
						if (aMap.get_Layer(i) is IGroupLayer)
						{
							outputArray.Add(i);
						}
					}
				}
				catch (Exception e)
				{
					throw new ArcException("Listing Group Layers error:", e);
				}
				return outputArray;
			}
			else
				return new ArrayList();
		}

		/// <summary>
		/// Checks if a dataframe spatial reference has been set.
		/// </summary>
		/// <param name="map">The map to check</param>
		/// <returns></returns>
		public static bool IsDataFrameSpatRefSet(IBasicMap map)
		{
			if (GetDataFrameSpatRef(map) == null)
				return false;
			else
				return true;
		}

		/// <summary>
		/// creates an featureclass or a standalonetable based on the geometry type requested.  added to
		/// analysis workspace.  if data frame in SCAN is dynamic we set the definition expressions.
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the layer</param>
		/// <param name="sName">name of layer</param>
		/// <param name="eGeomType">geometry type of new layer</param>
		/// <param name="DataFrameName">dataframe where the addition takes place</param>
		/// <param name="dynamic">flag to indicate if the dataframe is dynamic</param>
		/// <returns>name of the new layer</returns>
		public static string NewLayer(ICVAnalysis analysis, string sName, ecv_GeometryType eGeomType, string DataFrameName, bool dynamic)
		{
			return NewLayer(analysis, sName, eGeomType, DataFrameName, dynamic, false);
		}

		/// <summary>
		/// Creates a new layer, handling the linked layer state.
		/// </summary>
		/// <param name="analysis"></param>
		/// <param name="sName"></param>
		/// <param name="eGeomType"></param>
		/// <param name="DataFrameName"></param>
		/// <param name="dynamic"></param>
		/// <param name="linked"></param>
		/// <returns></returns>
		/// <exception cref="ArcException"></exception>
		public static string NewLayer(ICVAnalysis analysis, string sName, ecv_GeometryType eGeomType, string DataFrameName, bool dynamic, bool linked)
		{
			string sOutput = null;
			try
			{
				IBasicMap aMap = null;
				aMap = analysis.Scenarios[DataFrameName].Map;

				AnalysisWorkspace analysisWorkspace = null;
                

				if (eGeomType == ecv_GeometryType.Null)
				{ //table
					ITableName aTblName = new TableNameClass();
					((IDatasetName)aTblName).Name = sName;
					ITable newAoTbl = null;
		            try
		            {
		                analysisWorkspace = new AnalysisWorkspace(analysis);
		                newAoTbl = analysisWorkspace.NewTableClass(aTblName, dynamic && !linked);
		            }
		            catch (ArcException e)
		            {
		                throw new ArcException("Error creating new object class in CVA workspace", e);
		            }
		            finally
		            {
		                analysisWorkspace.Dispose();
		                analysisWorkspace = null;
		            }						

					if (newAoTbl != null)
					{
						IStandaloneTable aTabl = new StandaloneTableClass();
						aTabl.Table = newAoTbl;
						aTabl.Name = sName;
						AddLayer(analysis, aTabl, aMap);

						//reselect aSTab
						IDataset ds = (IDataset)newAoTbl;
						// The workspace may have changed the name, so the table is found again
						// under the dataset's real name.
						aTabl = GetSTable(aMap, ds.Name);
						// Only dynamic, unlinked tables are filtered to the scenario; linked ones
						// are shared.
						if (dynamic && !linked)
						{
							SetDefinitionExpression((ITableDefinition)aTabl, DataFrameName);
						}

						// The actual dataset name is returned, which may differ from sName.
						sName = ds.Name;

						ContentsChanged(analysis.Document.Document);
						sOutput = sName;
					}
				}
				else
				{
					// a feature class needs a spatial reference, use the map's spatial reference here
					ISpatialReference aSpatialReference = aMap.SpatialReference;
					// Feature classes need a defined spatial reference; without one the user is
					// warned and "" is returned.
					if ((aSpatialReference == null) | (aSpatialReference is IUnknownCoordinateSystem))
					{
						string t1 = CVResourceLoader.LoadErrorString("err_spatialreference_not_set");
						string t2 = CVResourceLoader.CreateErrorString("err_spatialreference_not_set_fix", Environment.NewLine);
						string t3 = CVResourceLoader.LoadString("str_companyname");

						RenmeLix.BasicUI.MessageBox.Show(analysis.Application.FormsManager.AppWindow, t1 + Environment.NewLine + Environment.NewLine + t2, t3, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						// An empty string signals that nothing was created.
						sOutput = "";
					}
					else
					{
						double x1,y1,x2,y2; //read domain of spatialref
						x1 = 0;
						y1 = 0;
						x2 = 0;
						y2 = 0;
						bool mbolIsUnknownSR = false;
						try
						{
							aSpatialReference.GetDomain(out x1, out x2, out y1, out y2);
						}
						catch (Exception)
						{
							mbolIsUnknownSR = true;
						}
						// A spatial reference without a readable domain gets the visible bounds as
						// its domain.
						if(mbolIsUnknownSR)
						{
							IActiveView av = (IActiveView)aMap;
							av.ScreenDisplay.DisplayTransformation.VisibleBounds.QueryCoords(out x1, out y1, out x2, out y2);
							aSpatialReference.SetDomain(x1, x2, y1, y2);
						}


						//Creating the new FeatureClass
						IFeatureClassName aFeatClassName = new FeatureClassNameClass();
						aFeatClassName.ShapeType = (esriGeometryType)eGeomType;
						aFeatClassName.ShapeFieldName = "SHAPE";
						aFeatClassName.FeatureType = esriFeatureType.esriFTSimple;
						((IDatasetName)aFeatClassName).Name = sName;
	                
						IFeatureClass newAoFC = null;
			            try
			            {
			                analysisWorkspace = new AnalysisWorkspace(analysis);
			                newAoFC = analysisWorkspace.NewFeatureClass(aFeatClassName, aSpatialReference, dynamic && !linked);
			            }
			            catch (ArcException e)
			            {
			                throw new ArcException("Error creating new feature class in CVA workspace", e);
			            }
			            finally
			            {
			                analysisWorkspace.Dispose();
			                analysisWorkspace = null;
			            }						
						
						if (newAoFC != null)
						{
							IFeatureLayer aFLyr = new FeatureLayerClass();
							aFLyr.FeatureClass = newAoFC;
							aFLyr.Name = sName;
							string sMap = aMap.Name;
							if (dynamic && !linked)
							{
								SetDefinitionExpression((ITableDefinition)aFLyr, sMap);
							}

							aMap.AddLayer(aFLyr);
							ContentsChanged(analysis.Document.Document);
							sOutput = sName;
						}
					}
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error Creating New Layer", e);
			}
			return sOutput;
		}

		/// <summary>
		/// Renames the dataframe
		/// </summary>
		/// <param name="analysis">SCAN analysis instance owning the dataframe</param>
		/// <param name="Map">dataframe to be renamed</param>
		/// <param name="sNewName">new dataframe name</param>
		/// <param name="CatchEvent">Flag to indicate wether the rename event is cathgiable</param>
		public static bool RenameDataFrame(ICVAnalysis analysis, IBasicMap Map, string sNewName, bool CatchEvent)
		{
			bool brnDataFrame = false;
			try
			{
				ArcHelper.RenameMap(analysis, Map, sNewName, CatchEvent);
				brnDataFrame = true;
			}
			catch (Exception e)
			{
				throw new ArcException("Cannot rename", e);
			}
			return brnDataFrame;
		}

		public static void RenameMap(ICVAnalysis analysis, IBasicMap Map, string sNewName, bool CatchEvents)
		{			
			// A null analysis skips the event toggle and simply renames the map.
			ecv_DocumentEvents docEvents = ecv_DocumentEvents.None;
			if (analysis != null)
			{
				docEvents = analysis.ActiveDocumentEvents;
				if (CatchEvents)
				{
					analysis.ActiveDocumentEvents = ecv_DocumentEvents.All;
				}
				else
				{
					analysis.ActiveDocumentEvents = ecv_DocumentEvents.None;
				}
			}
			
			try
			{
				Map.Name = sNewName;

				if (Map is IActiveView)
				{
					((IActiveView)Map).ContentsChanged();
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Error renaming map", e);
			}
			finally
			{
				if (analysis != null)
				{
					analysis.ActiveDocumentEvents = docEvents;
				}
			}
		}

		public static void SetDisplayUnits(IBasicMap Map, string sUnits)
		{
			try
			{
				IMap aMap = null;
				esriUnits    aUnits = esriUnits.esriUnknownUnits;
				switch (sUnits.ToLower())
				{
					case ("degrees"):
						aUnits = esriUnits.esriDecimalDegrees;
						break;
					case ("inches"):
						aUnits = esriUnits.esriInches;
						break;
					case ("feet"):
						aUnits = esriUnits.esriFeet;
						break;
					case ("yards"):
						aUnits = esriUnits.esriYards;
						break;
					case ("miles"):
						aUnits = esriUnits.esriMiles;
						break;
					case ("nauticalmiles"):
						aUnits = esriUnits.esriNauticalMiles;
						break;
					case ("millimeters"):
						aUnits = esriUnits.esriMillimeters;
						break;
					case ("centimeters"):
						aUnits = esriUnits.esriCentimeters;
						break;
					case ("meters"):
						aUnits = esriUnits.esriMeters;
						break;
					case ("kilometers"):
						aUnits = esriUnits.esriKilometers;
						break;
				}

				if (Map is IMap)
				{
					aMap = (IMap)Map;
					// Unknown unit names leave the distance units unchanged.
					if (aUnits != esriUnits.esriUnknownUnits)
					{
						aMap.DistanceUnits = aUnits;
					}
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Can't set display units", e, ecv_ErrorLevel.Warning);
			}
		}

		/// <summary>
		/// Sets the extent of an IBasicMap to the layer in question
		/// </summary>
		/// <param name="activeView">The ActiveView of the DataFrame</param>
		/// <param name="layer">The layer we want to zoom to</param>
		/// <param name="isDynamic">Is the layer a dynamic layer?</param>
		public static void ZoomToLayer(IActiveView activeView, ILayer layer, bool isDynamic)
		{
			try
			{
				// Checking for definition expressions. for dynamic layers this is the scenario filter.
				IEnvelope aoi = null;


				IFeatureLayerDefinition2 layerDef = layer as IFeatureLayerDefinition2;
				if(layerDef == null)
				{
					aoi = layer.AreaOfInterest;
				}
				else
				{
					IFeatureLayer featureSelectionLayer = null;
					if (layerDef.DefinitionExpression == "")
					{
						aoi = layer.AreaOfInterest;
					}
					else
					{
						// Two tries: if building the selection layer fails for a dynamic layer,
						// its scenario filter is reset from the map name and the build is tried
						// again.
						for (int i = 0; i <= 1; i++)
						{
							try
							{
								// The selection layer holds only features that pass the definition
								// expression, so the zoom covers only the scenario's features.
								featureSelectionLayer = layerDef.CreateSelectionLayer("xxx", false, "", layerDef.DefinitionExpression);
								break;
							}
							catch (Exception)
							{
								if (isDynamic)
								{
									SetDefinitionExpression((ITableDefinition)layerDef, ((IMap)activeView).Name);
								}
								else
								{
									aoi = layer.AreaOfInterest;
									break;
								}
							}
						}
						if (featureSelectionLayer != null)
						{
							IGeoFeatureLayer geoFeatureLayer = featureSelectionLayer as IGeoFeatureLayer;
							IEnumGeometryBind enumGeometry = new EnumFeatureGeometryClass();
							enumGeometry.BindGeometrySource(null, geoFeatureLayer.DisplayFeatureClass);
							IGeometryFactory geometryFactory = new GeometryEnvironmentClass();

							aoi = geometryFactory.CreateGeometryFromEnumerator((IEnumGeometry)enumGeometry).Envelope;
						}
					}
				}
				// Empty envelopes leave the view unchanged.
				if (aoi != null && !(aoi.IsEmpty))
				{
					// If we're working with point width zero, we should add some kind of buffer to this
					bool specialBB = false;
					// A single point or straight line has zero width or height, so it is widened
					// by 10 map units each way before the 5% margin.
					if (aoi.Width == 0 || aoi.Height == 0)
					{
						aoi.Expand(10.0, 10.0, false);
						specialBB = true;
					}

					// A 5% margin is added so edge features are not clipped. 100 wide becomes 105.
					aoi.Expand(1.05, 1.05, true);

					// and pull the extent to the ActiveView
					activeView.Extent = aoi;

					// If we have one point .. just zoom to an appropriate scale
					if (specialBB && activeView.FocusMap.MapScale < 2000)
						activeView.FocusMap.MapScale = 5000.0;
					activeView.Refresh();
				}
			}
			catch(Exception e)
			{
				throw new ArcException("Zoom to Layer Error", e);
			}
		}

		/// <summary>
		/// Sets the extent of a map to the specified bounding box of coordinates
		/// </summary>
		/// <param name="map">IBasicMap to set extents of</param>
		/// <param name="xMin">Minimum X value of bounding box</param>
		/// <param name="xMax">Maximum X value of bounding box</param>
		/// <param name="yMin">Minimum Y value of bounding box</param>
		/// <param name="yMax">Maximum Y value of bounding box</param>
		public static void SetMapExtent(IBasicMap map, double xMin, double xMax, double yMin, double yMax)
		{
			try
			{
				if (map is IActiveView)
				{
					// Set the geographic extent
					IEnvelope env = new EnvelopeClass();
					env.PutCoords(xMin, yMin, xMax, yMax);
					IActiveView av = (IActiveView)map;
					av.Extent = env;
					av.Refresh();
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Set Map Extent Error", e);
			}
		}

		/// <summary>
		/// Sets the map units for the current map
		/// </summary>
		/// <param name="Map">IBasicMap to use</param>
		///<param name="sUnits">Units to throw in or set to</param>
		///<param name="bOverwrite">Boolean to indicate whether values should be overwritten or not.  If false, values will still be overwritten if it is blank.</param>

		public static void SetMapsUnits(IBasicMap Map, string sUnits, bool bOverwrite)
		{
			try
			{
				IMap aMap = null;
				esriUnits    aUnits = esriUnits.esriUnknownUnits;
				switch (sUnits.ToLower())
				{
					case ("degrees"):
						aUnits = esriUnits.esriDecimalDegrees;
						break;
					case ("inches"):
						aUnits = esriUnits.esriInches;
						break;
					case ("feet"):
						aUnits = esriUnits.esriFeet;
						break;
					case ("yards"):
						aUnits = esriUnits.esriYards;
						break;
					case ("miles"):
						aUnits = esriUnits.esriMiles;
						break;
					case ("nauticalmiles"):
						aUnits = esriUnits.esriNauticalMiles;
						break;
					case ("millimeters"):
						aUnits = esriUnits.esriMillimeters;
						break;
					case ("centimeters"):
						aUnits = esriUnits.esriCentimeters;
						break;
					case ("meters"):
						aUnits = esriUnits.esriMeters;
						break;
					case ("kilometers"):
						aUnits = esriUnits.esriKilometers;
						break;
				}

				if (Map is IMap)
				{
					aMap = (IMap)Map;
					// Unknown unit names leave the map units unchanged.
					if (aUnits != esriUnits.esriUnknownUnits)
					{
						if (bOverwrite)
						{
							aMap.MapUnits = aUnits;
						}
						else
						{
							// Without bOverwrite, units are set only when the map has none.
							if (aMap.MapUnits == esriUnits.esriUnknownUnits)
								aMap.MapUnits = aUnits;
						}

					}
				}
			}
			catch (Exception e)
			{
				throw new ArcException("Can't set map units", e, ecv_ErrorLevel.Warning);
			}
		}

		/// <summary>
		/// Searches only top-level group layers one level deep. Indexes are -1 when the layer is
		/// not found.
		/// </summary>
		public static void GetLayerPosition(IBasicMap map, ILayer layer, out int layerIndex, out int parentGroupIndex)
		{
			layerIndex = -1;
			parentGroupIndex = -1;
			ILayer iterLayer, x;
			ICompositeLayer compLyr;
			bool found = false;
			for (int i = 0; i < map.LayerCount; i++)
			{
				iterLayer = map.get_Layer(i);
				if (iterLayer == layer)
				{
					layerIndex = i;
					break;
				}
				else if (iterLayer is IGroupLayer)
				{
					compLyr = (ICompositeLayer)iterLayer;
					for (int j = 0; j < compLyr.Count; ++j)
					{
						x = compLyr.get_Layer(j);
						if (x == layer)
						{
							layerIndex = j;
							parentGroupIndex = i;
							found = true;
							break;
						}
						else if (x is IBasemapSubLayer)
						{
							if (((IBasemapSubLayer)x).Layer == layer)
							{
								layerIndex = j;
								parentGroupIndex = i;
								found = true;
								break;
							}
						}
					}

					if (found)
						break;
				}
			}
		}

		/// <summary>
		/// Unlike the int overload, this recurses through nested composite layers and returns the
		/// direct parent only if it is a group.
		/// </summary>
		public static void GetLayerPosition(IBasicMap map, ILayer layer, out int layerIndex, out IGroupLayer parentGroup)
		{
			layerIndex = -1;
			parentGroup = null;
			ILayer iterLayer;
			ICompositeLayer outCompLyr;
			for (int i = 0; i < map.LayerCount; i++)
			{
				iterLayer = map.get_Layer(i);
				if (iterLayer == layer)
				{
					layerIndex = i;
					break;
				}
				else if (iterLayer is ICompositeLayer)
				{
					GetLayerPositionInCompositeLayer(layer, (ICompositeLayer)iterLayer, out layerIndex, out outCompLyr);
					if (layerIndex != -1)
					{
						parentGroup = outCompLyr as IGroupLayer;
						break;
					}
				}
			}
		}

		public static void GetLayerPositionInCompositeLayer(ILayer layer, ICompositeLayer compLyr, out int layerIndex, out ICompositeLayer parentGroup)
		{
			layerIndex = -1;
			parentGroup = null;
			ILayer x;
			for (int j = 0; j < compLyr.Count; ++j)
			{
				x = compLyr.get_Layer(j);
				if (x == layer)
				{
					layerIndex = j;
					parentGroup = compLyr;
					break;
				}
				else if (x is IBasemapSubLayer)
				{
					if (((IBasemapSubLayer)x).Layer == layer)
					{
						layerIndex = j;
						parentGroup = compLyr;
						break;
					}
				}
				else if (x is ICompositeLayer)
				{
					// The recursion result is kept only when found; otherwise the next sibling is
					// searched.
					GetLayerPositionInCompositeLayer(layer, (ICompositeLayer)x, out layerIndex, out parentGroup);
					if (layerIndex > -1)
					{
						break;
					}
				}
			}
		}

		#region layer-group utility methods

		/// <summary>
		/// Returns list of all parent groups in which layer is contained
		/// </summary>
		/// <param name="map"></param>
		/// <param name="layer"></param>
		/// <returns></returns>
		public static List<ICompositeLayer> GetParentGroups(IMap map, ILayer layer)
		{
			// Returns null, not an empty list, when the layer is top-level or absent.
			List<ICompositeLayer> rtnLst = new List<ICompositeLayer>();
			for (int i = 0; i < map.LayerCount; i++)
			{
				ILayer x = map.get_Layer(i);
				if (x == layer)
				{
					break;
				}
				else if (x is ICompositeLayer)
				{
					rtnLst = GetParentGroups((ICompositeLayer)x, layer);
					if (rtnLst != null && rtnLst.Count > 0)
					{
						break;
					}
				}
			}

			if (rtnLst != null && rtnLst.Count > 0)
				return rtnLst;
			else
				return null;
		}

		/// <summary>
		/// Returns list of all parent groups in which layer is contained
		/// </summary>
		/// <param name="compositeLayer"></param>
		/// <param name="layer"></param>
		/// <returns></returns>
		public static List<ICompositeLayer> GetParentGroups(ICompositeLayer compositeLayer, ILayer layer)
		{
			List<ICompositeLayer> rtnLst = new List<ICompositeLayer>();
			for (int j = 0; j < compositeLayer.Count; ++j)
			{
				ILayer x = compositeLayer.get_Layer(j);
				if (x == layer)
				{
					rtnLst.Add(compositeLayer);
					break;
				}
				else if (x is ICompositeLayer)
				{
					List<ICompositeLayer> recurrRtnLst = GetParentGroups((ICompositeLayer)x, layer);
					if (recurrRtnLst != null && recurrRtnLst.Count > 0)
					{
						rtnLst.AddRange(recurrRtnLst);
						// The list runs from the nearest parent outward, and the outermost group
						// comes last.
						rtnLst.Add(compositeLayer);
						break;
					}
				}
			}

			if (rtnLst != null && rtnLst.Count > 0)
				return rtnLst;
			else
				return null;
		}

		#endregion layer-group utility methods

		/// <summary>
		/// Returns an empty string whenever the layer is null or cannot be persisted. It never
		/// throws.
		/// </summary>
		public static string SerializeLayer(ESRI.ArcGIS.Carto.ILayer layer)
		{
			//Persists the layer through its IPersistStream into a hex string, which is fast and small.

			string serializedString = "";
			try
			{
				// When the layer does not implement IPersistStream, ips is null and SaveToHex
				// fails; the empty catch below turns that into an empty string.
				ESRI.ArcGIS.esriSystem.IPersistStream ips = layer as ESRI.ArcGIS.esriSystem.IPersistStream;
				if (layer != null)
					serializedString = SaveToHex(ips);
			}
			catch
			{

			}
			return serializedString;
		}

		/// <summary>
		/// Convert the persiststream to hexidecimal
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		static string SaveToHex(ESRI.ArcGIS.esriSystem.IPersistStream value)
		{
			return ToHex(SavePersistStreamToBytes(value));
		}

		/// <summary>
		/// Serialize the object implementing Persist stream
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		static byte[] SavePersistStreamToBytes(ESRI.ArcGIS.esriSystem.IPersistStream value)
		{
			//Save binary in memory PersistStream
			ESRI.ArcGIS.esriSystem.IMemoryBlobStream pMStr = null;
			pMStr = new ESRI.ArcGIS.esriSystem.MemoryBlobStreamClass();
			//Save into property set as binary data
			ESRI.ArcGIS.esriSystem.PropertySetClass propertySetClass = new ESRI.ArcGIS.esriSystem.PropertySetClass();
			// The layer is wrapped in a property set under the key "object", and the whole
			// property set is saved. A reader must unwrap the same key to get the layer back.
			propertySetClass.SetProperty("object", value);
			((ESRI.ArcGIS.esriSystem.IPersistStream)propertySetClass).Save((ESRI.ArcGIS.esriSystem.IStream)pMStr, 0);
			//Convert bits from memory steam into byte array
			return GetData(pMStr);

		}

		/// <summary>
		/// Convert the bytes to a hex string
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		static string ToHex(byte[] value)
		{
			// Two hex characters per byte, so a 3-byte buffer of 0x0A 0xFF 0x01 becomes "0aff01".
			System.Text.StringBuilder hexStr = new System.Text.StringBuilder(value.Length * 2);
			foreach (byte num in value)
			{
				// "x2" gives lower-case, zero-padded digits, so every byte maps to exactly two
				// characters.
				hexStr.Append(num.ToString("x2"));
			}
			return hexStr.ToString();
		}

		/// <summary>
		/// Read the stream and dump the data into an array.
		/// </summary>
		private static byte[] GetData(ESRI.ArcGIS.esriSystem.IStream stream)
		{
			byte[] bIn = null;
			uint numOfBytesRead = 0;
			int byteNum = 0;
			int lastByteNum = 0;
			//***Get size of stream by setting a position off the end
			//***Seeking 0 bytes relative to the end of the stream will return 
			//***the size of the stream.
			ESRI.ArcGIS.esriSystem._ULARGE_INTEGER posEnd = new ESRI.ArcGIS.esriSystem._ULARGE_INTEGER();
			ESRI.ArcGIS.esriSystem._LARGE_INTEGER offset = new ESRI.ArcGIS.esriSystem._LARGE_INTEGER(){ QuadPart = 0 };
			// The stream length is found by seeking zero bytes from the end; the resulting
			// position is the byte count, read here as an int.
			stream.RemoteSeek(offset, STREAM_SEEK_END, out posEnd);
			lastByteNum = Convert.ToInt32(posEnd.QuadPart);
			//***Create the Byte array with stream size plus 1 extra byte
			bIn = new byte[lastByteNum + 1];

			//***Seek back to the beginning of the stream.
			stream.RemoteSeek(offset, STREAM_SEEK_SET, out posEnd);

			//***Continuously read streams object in to byte array
			lastByteNum--;//skip the last byte

			for (byteNum = 0; byteNum <= lastByteNum; byteNum++)
			{
				// Each call reads exactly one byte into the next array slot; the byte count
				// reported back is not checked.
				stream.RemoteRead(out bIn[byteNum], 1, out numOfBytesRead);
			}
			return bIn;
		}

		/// <summary>
		/// Utility method that compares two spatial references and returns true if they are equal. IsEqual and IDataset.IsSameAs throw exceptions, so this is used instead.
		/// </summary>
		/// <param name="aSpatRef1">First spatial reference</param>
		/// <param name="aSpatRef2">Second spatial</param>
		/// <returns>True if they're the same, False otherwise</returns>
		public static bool SpatialRefsEqual(ISpatialReferenceInfo aSpatRef1, ISpatialReferenceInfo aSpatRef2)
		{
			try
			{
				// Reference equality short-cuts the common case and also covers both arguments
				// being null.
				if (aSpatRef1 == aSpatRef2)
					return true;
				else if (aSpatRef1 == null || aSpatRef2 == null)
					return false;

				// Names that differ are compared once more with one unit suffix removed. A match
				// means equal, and the factory codes are not checked.
				if (aSpatRef1.Name != aSpatRef2.Name)
				{
					// Treat names that only differ by a feet/meters unit suffix as equal
					string name1 = aSpatRef1.Name.ToLower();
					string name2 = aSpatRef2.Name.ToLower();
					string[] attempt = new string[] { "feet", "foot", "meters", "meter" };
					string n1;
					string n2;
					string clipSub;
					// Only one side is clipped on each pass: name1 when it ends with the suffix,
					// otherwise name2. "NAD_1983_StatePlane_X_Feet" against
					// "NAD_1983_StatePlane_X" matches on the "_feet" pass.
					foreach (string toClip in attempt)
					{
						n1 = name1;
						n2 = name2;
						clipSub = "_" + toClip;
						if (name1.EndsWith(clipSub))
						{
							n1 = name1.Substring(0, name1.Length - clipSub.Length);
						}
						else if (name2.EndsWith(clipSub))
						{
							n2 = name2.Substring(0, name2.Length - clipSub.Length);
						}
						if (n1 == n2)
						{
							return true;
						}
					}
					return false;
				}
				// This point is reached only when the names are identical, so the factory code is
				// the deciding test.
				if (aSpatRef1.FactoryCode != aSpatRef2.FactoryCode)
				{
					return false;
				}
				return true;
			}
			catch (Exception e)
			{
				throw new ArcException("Can't compare spatail references.", e);
			}
		}

		/// <summary>
		/// Projects a GCS geometry to a two-point equidistant coordinate system in meters
		/// </summary>
		/// <param name="aGeom">a geometry</param>
		/// <returns>bool</returns>
		public static bool GCSToMeters(ref IGeometry aGeom)
		{
			try
			{
				// Only geographic (degree-based) geometries are projected; any other spatial
				// reference returns false and leaves the geometry unchanged.
				if (aGeom != null && aGeom.SpatialReference != null && aGeom.SpatialReference is IGeographicCoordinateSystem)
				{
					IEnvelope env = aGeom.Envelope;

					// get meters coordinate system (sphere two-point equidistant)
					IProjectedCoordinateSystem newMeasureProjCoord_2 = null;
					ISpatialReferenceFactory srFactory = new SpatialReferenceEnvironmentClass();
					newMeasureProjCoord_2 = srFactory.CreateProjectedCoordinateSystem(53031);

					// Both reference points lie on the middle latitude of the envelope, at its
					// west and east edges. For YMin 40 and YMax 42 that latitude is 41.
					newMeasureProjCoord_2.LatitudeOf1st = ((env.YMax - env.YMin) / 2) + env.YMin;
					newMeasureProjCoord_2.LongitudeOf1st = env.XMin;
					newMeasureProjCoord_2.LatitudeOf2nd = ((env.YMax - env.YMin) / 2) + env.YMin;
					newMeasureProjCoord_2.LongitudeOf2nd = env.XMax;
					// geometryProject is the same object as aGeom, so the caller's geometry is
					// projected in place through the ref parameter.
					IGeometry geometryProject = aGeom;
					geometryProject.Project(newMeasureProjCoord_2);
				}
				else
				{
					return false;
				}
			}
			catch (Exception e)
			{
				// Failures are shown to the user and reported as false rather than thrown.
				CVError.ShowError(null, "GCSToMeters Error:", e);
				return false;
			}
			return true;
		}

		#endregion
	}


}
