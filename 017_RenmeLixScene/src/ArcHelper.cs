using System;
using System.Collections;


using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Analyst3D;
using RenmeLix.Utility;
using RenmeLix.Analysis;

namespace RenmeLix.Scene
{
    public class ArcHelper
    {
        #region UIDs
        public static ESRI.ArcGIS.esriSystem.UID DataLayerUID
        {
            get
            {
                ESRI.ArcGIS.esriSystem.IUID oUID = new ESRI.ArcGIS.esriSystem.UID();
                oUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
                return (ESRI.ArcGIS.esriSystem.UID)oUID;
            }

        }

        public static ESRI.ArcGIS.esriSystem.UID FeatureLayerUID
        {
            get
            {
                ESRI.ArcGIS.esriSystem.IUID oUID = new ESRI.ArcGIS.esriSystem.UID();
                oUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}";
                return (ESRI.ArcGIS.esriSystem.UID)oUID;
            }

        }

        #endregion

        #region Command Bar Helpers
        //--------------------------------------------------------------------------
        // ExecuteCommandItem - find and execute a command item based on UID
        //
        // Parameters:
        //      IDocument : the IDocument to search on
        //      sUID : the UID to search for
        //
        // Returns:
        //      none
        //--------------------------------------------------------------------------
        public static void ExecuteCommandItem(ESRI.ArcGIS.Framework.IDocument doc, string sUID)
        {
            ESRI.ArcGIS.esriSystem.UID oUID = null;
            ESRI.ArcGIS.Framework.ICommandItem oCmdItem = null;

            oUID = new ESRI.ArcGIS.esriSystem.UIDClass();

            oUID.Value = sUID;

            // Only top-level items are searched, without recursing. When no command has this UID,
            // nothing runs.
            oCmdItem = doc.CommandBars.Find(oUID, false, false);
            if (oCmdItem != null)
            {
                oCmdItem.Execute();
            }
        }
        #endregion

        #region Layer Extension Helpers
        //--------------------------------------------------------------------------
        // GetCVLayerExtension - see if a layer has the CV Properties Extension
        //
        // Parameters:
        //      ILayer - the layer to check
        //
        // Return value:
        //      ILayerPropertiesExtension
        //--------------------------------------------------------------------------
        public static ILayerPropertiesExtension GetCVLayerExtension(ILayer Layer)
        {
            try
            {
                if (Layer is ILayerExtensions)
                {
                    int n = 0;
                    object Extension = null;
                    ILayerExtensions lpe = (ILayerExtensions)Layer;
                    // Returns the first extension of the right type. Later ones of the same type
                    // are ignored.
                    for (n = 0; n < lpe.ExtensionCount; n++)
                    {
                        Extension = lpe.get_Extension(n);
                        if (Extension is ILayerPropertiesExtension)
                        {
                            return (ILayerPropertiesExtension)Extension;
                        }
                    }
                }
                return null;
            }
            catch (System.Exception e)
            {
                throw new System.Exception("Error getting CV Layer Properties Extension", e);
            }
        }

        //--------------------------------------------------------------------------
        // Get3DLayerProps - see if a layer has the 3D Properties Extension
        //
        // Parameters:
        //      ILayer - the layer to check
        //
        // Return value:
        //      I3DProperties
        //--------------------------------------------------------------------------
        public static I3DProperties Get3DLayerProps(ILayer Layer)
        {
            try
            {
                if (Layer is ILayerExtensions)
                {
                    int n = 0;
                    object Extension = null;
                    ILayerExtensions lpe = (ILayerExtensions)Layer;
                    for (n = 0; n < lpe.ExtensionCount; n++)
                    {
                        Extension = lpe.get_Extension(n);
                        if (Extension is I3DProperties)
                        {
                            return (I3DProperties)Extension;
                        }
                    }
                }
                return null;
            }
            catch (System.Exception e)
            {
                throw new System.Exception("Error getting 3D Layer Properties Extension", e);
            }
        }
        #endregion

        #region Layer Helpers
        //--------------------------------------------------------------------------
        // GetLayerByID - get a layer based on a CV Layer Properties Extension layer ID
        // 
        // Parameters:
        //      IBasicMap - the map to search
        //      iID - the layer ID
        //
        // Returns:
        //      ILayer
        //--------------------------------------------------------------------------
        public static ILayer GetLayerByID(IBasicMap Map, int iID)
        {
            ESRI.ArcGIS.Carto.IEnumLayer eLayer = null;
            ESRI.ArcGIS.Carto.ILayer aLayer = null;
            ILayerPropertiesExtension Prop;

            // Any error during enumeration is swallowed and ends the search with null.
            try
            {
                eLayer = Map.get_Layers(DataLayerUID, true);
                eLayer.Reset();
                aLayer = eLayer.Next();
                while (aLayer != null)
                {
                    Prop = GetCVLayerExtension(aLayer);
                    if (Prop != null)
                    {
                        if (Prop.LayerID == iID)
                        {
                            return aLayer;
                        }
                    }

                    aLayer = eLayer.Next();
                }
            }
            catch (System.Exception)
            {
            }

            return null;
        }

        //--------------------------------------------------------------------------
        // SetLayerID - set the layer ID for a layer
        // 
        // Parameters:
        //      ILayer - the layer
        //      ID - the layer ID
        //
        // Returns:
        //      none
        //--------------------------------------------------------------------------
        public static void SetLayerID(ILayer Layer, int ID)
        {
            ILayerPropertiesExtension LPE = null;

            LPE = GetCVLayerExtension(Layer);
            // The extension is added only when the layer doesn't already have one, so a layer
            // never ends up with two ID extensions. The layer must implement ILayerExtensions.
            if (LPE == null)
            {
                LPE = new LayerPropertiesExtension();
                ((ILayerExtensions)Layer).AddExtension(LPE);
            }
            LPE.LayerID = ID;

        }

        //--------------------------------------------------------------------------
        // GetTable - get a standalone table from a table collection
        //
        // Parameters:
        //      IStandaloneCollection - the collection to check
        //      sName - the name of the table to look for
        //
        // Returns:
        //      IStandaloneTable
        //--------------------------------------------------------------------------
        public static IStandaloneTable GetTable(IStandaloneTableCollection TblColl, string sName)
        {
            int x = 0;

            // Names are compared without case. The first table whose lowercased name matches is
            // returned, and null is returned when none does.
            sName = sName.ToLower();

            for (x = 0; x < TblColl.StandaloneTableCount; x++)
            {
                if (TblColl.get_StandaloneTable(x).Name.ToLower() == sName)
                {
                    return TblColl.get_StandaloneTable(x);
                }
            }
            return null;

        }

        //--------------------------------------------------------------------------
        // GetDataLayers - search a map for all data layers
        //
        // Parameters:
        //      IBasicMap - the map to search
        //
        // Returns:
        //      ArrayList - an array of layers
        //--------------------------------------------------------------------------
        public static ArrayList GetDataLayers(IBasicMap Map)
        {
            return GetLayers(Map, "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}");

        }

        //--------------------------------------------------------------------------
        // GetFeatureLayers - search a map for all feature layers
        //
        // Parameters:
        //      IBasicMap - the map to search
        //
        // Returns:
        //      ArrayList - an array of layers
        //--------------------------------------------------------------------------
        public static ArrayList GetFeatureLayers(IBasicMap Map)
        {
            return GetLayers(Map, "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}");

        }

        //--------------------------------------------------------------------------
        // GetLayers - search a map for layers of a particular type
        //
        // Parameters:
        //      IBasicMap - the map to search
        //      sUID - the UID of the layers to look for
        //
        // Returns:
        //      ArrayList - an array of layers
        //--------------------------------------------------------------------------
        public static System.Collections.ArrayList GetLayers(IBasicMap Map, string sUID)
        {
            ESRI.ArcGIS.Carto.IEnumLayer eLayer = null;
            ESRI.ArcGIS.Carto.ILayer aLayer = null;
            System.Collections.ArrayList Layers = new System.Collections.ArrayList();
            ESRI.ArcGIS.esriSystem.UID uid = null;

            uid = new ESRI.ArcGIS.esriSystem.UIDClass();
            uid.Value = sUID;
            // Any enumeration error is swallowed, so the caller may receive a partial or empty
            // list rather than an exception.
            try
            {
                eLayer = Map.get_Layers(uid, true);
                eLayer.Reset();
                aLayer = eLayer.Next();
                while (aLayer != null)
                {
                    Layers.Add(aLayer);
                    aLayer = eLayer.Next();
                }
            }
            catch (System.Exception)
            {
            }
            return Layers;

        }

        //--------------------------------------------------------------------------
        // SetLayerIndex - move a layer to a new index
        //
        // Parameters:
        //      IBasicMap - the map to move the layer in
        //      ILayer - the layer to move
        //      index - the new index
        //
        // Returns:
        //      none
        //--------------------------------------------------------------------------
        public static void SetLayerIndex(IBasicMap Map, ILayer Layer, int index)
        {
            if (Map is IMapLayers)
            {
                ((IMapLayers)Map).MoveLayer(Layer, index);
            }
        }

        /**
         * The src map is a saved analysis and the dest map is the ArcScene. This
         * basically copies the layers and tables from the analysis to the 3D scene
         * so they can be rendered in the scene.
         */
        public static void ConformLayers(IBasicMap src, IBasicMap dest, ICVAnalysis an)
        {
            ILayer Layer;
            IStandaloneTable tbl;
            IStandaloneTable tbl2;
            IStandaloneTableCollection tc;
            IStandaloneTableCollection tc2;
            ESRI.ArcGIS.esriSystem.IObjectCopy copier;
            int index = 0;
            int iLayerId;
            int i;

            copier = new ObjectCopyClass();

            // copy all data layers from sources map to dest map
            ArrayList dataLayers = RenmeLix.Analysis.ArcHelper.GetLayerArray(src,
                "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}");
            foreach (ILayer l in dataLayers)
            {
                iLayerId = RenmeLix.Analysis.ArcHelper.GetLayerId(l);
                // Only layers that carry a layer ID of zero or more are copied. Layers without an
                // ID can't be matched back to the scene on later calls, so they are skipped.
                if (iLayerId >= 0)
                {
                    //find in 3D holder map (destination map) using the layer id
                    Layer = ArcHelper.GetLayerByID(dest, iLayerId);
                    if (Layer == null)
                    {
                        // add new layerId based on the one found in the analysis
                        Layer = (ILayer)copier.Copy(l);
                        dest.AddLayer(Layer);
                        // The ID is set after the copy is added so the next call can find this
                        // scene layer with GetLayerByID and not add it a second time.
                        ArcHelper.SetLayerID(Layer, iLayerId);
                    }
                    else
                    {
                        /**
                        * Need to check that the layer from the analysis is the same as the 
                        * one in the 3D map. If it isn't, then remove it, and copy the 
                        * analysis layer over it. If it is, then keep that layer and 
                        * don't do anything with it.
                        **/

                        IDataLayer dLayer1;
                        IDataLayer dLayer2;
                        IDatasetName dsn1;
                        IDatasetName dsn2;

                        if (l is IFeatureLayer)
                        {
                            dLayer1 = (IDataLayer)l;
                            dLayer2 = (IDataLayer)Layer;
                            dsn1 = (IDatasetName)dLayer1.DataSourceName;
                            dsn2 = (IDatasetName)dLayer2.DataSourceName;
                            // A copied layer counts as unchanged only when both its workspace path
                            // and its dataset name match. Any difference in either one replaces
                            // the scene layer with a fresh copy of the analysis layer.
                            if ((dsn1.WorkspaceName.PathName != dsn2.WorkspaceName.PathName)
                                || (dsn1.Name != dsn2.Name))
                            {
                                if (an != null)
                                {
                                    // Flagging the analysis layer first lets the scene layer be
                                    // deleted and replaced without the user being prompted for
                                    // that delete.
                                    an.Layers[iLayerId].NoDeletePrompt = true;
                                }
                                dest.DeleteLayer(Layer);
                                Layer = (ILayer)copier.Copy(l);
                                dest.AddLayer(Layer);
                                ArcHelper.SetLayerID(Layer, iLayerId);
                            }
                        }
                    }

                    //fix the layer's index showing up in the 3d holder map
                    SetLayerIndex(dest, Layer, index);
                    index++;
                }
            }

            if (dest is IStandaloneTableCollection)
            {
                tc = (IStandaloneTableCollection)dest;

                // remove all 3d standalone tables
                tc.RemoveAllStandaloneTables();

                // copy standalone tables from analysis map document to the 3D scene
                tc2 = (IStandaloneTableCollection)src;
                for (i = 0; i < tc2.StandaloneTableCount; i++)
                {
                    tbl2 = tc2.get_StandaloneTable(i);
                    tbl = (IStandaloneTable)copier.Copy(tbl2);
                    tc.AddStandaloneTable(tbl);
                }
            }
        }

        /// <summary>
        /// Sets the given TIN as the base surface of every data layer in the scene that has 3D
        /// properties. A layer with no base gets it unconditionally. A layer that already has a
        /// base gets it only if the base points at a different dataset.
        /// </summary>
        public static void ApplyBaseLayer(IScene scene, ITin @base)
        {
            I3DProperties lp;

            foreach (ILayer Layer in GetDataLayers((IBasicMap)scene))
            {
                lp = Get3DLayerProps(Layer);
                if (lp != null)
                {
                    // if there is no base already set, then set it and save it
                    if (lp.BaseSurface == null)
                    {
                        lp.BaseOption = esriBaseOption.esriBaseOptionSurface;
                        // The TIN is cast to a functional surface here, so the passed TIN must
                        // support that interface or the cast throws.
                        lp.BaseSurface = (IFunctionalSurface)@base;
                         lp.Apply3DProperties(Layer);
                    }
                    else
                    {
                        // if base is set already, check to see if it has changed.
                        // if it has, set and save it.
                        // if it has not changed, don't save it - that way, we don't
                        // end up causing dirty flags on just opening the doc if nothing changed,
                        ICVDatasetProps baseSurf = new CVDatasetProps((IDataset)@base, ecv_Valid.True);
                        if (!((ICVDatasetProps)new CVDatasetProps((IDataset)lp.BaseSurface,
                            ecv_Valid.True)).Equals(baseSurf))

                        {
                            lp.BaseOption = esriBaseOption.esriBaseOptionSurface;
                            lp.BaseSurface = (IFunctionalSurface)@base;
                            lp.Apply3DProperties(Layer);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens a TIN through a name object built from a workspace path, a factory ProgID, a
        /// category and a dataset name. Any failure to open is raised by Open to the caller.
        /// </summary>
        public static ITin OpenTINDataset(
            string WSNPathName,
            string WSNFactoryProgID,
            string DSNCategory,
            string DSNName)
        {
            ESRI.ArcGIS.Geodatabase.IWorkspaceName wsn;

            wsn = new WorkspaceName();
            wsn.PathName = WSNPathName;
            wsn.WorkspaceFactoryProgID = WSNFactoryProgID;

            TinName aDsName = new TinName();           
            aDsName.Category = DSNCategory;
            aDsName.Name = DSNName;
            aDsName.WorkspaceName = wsn;

            return (ITin)((IName)aDsName).Open();
		}

        /// <summary>
        /// Matches by reference equality on the feature class object. A layer showing the same data
        /// through a different object is not found.
        /// </summary>
        public static ILayer FindObjectClass(IBasicMap Map, IObjectClass cls)
        {
            IFeatureLayer fl;

            ArrayList Layers = GetFeatureLayers(Map);

            foreach (ILayer layer in Layers)
            {
                fl = (IFeatureLayer)layer;
                if (fl.FeatureClass == cls)
                {
                    return layer;
                }
            }

            return null;

        }

        /// <summary>
        /// Geographic systems and unknown or null references both fall back to meters. A projected
        /// system looks up its linear unit by name in CVUnits.
        /// </summary>
        public static ICVUnit GetDistanceUnit(ISpatialReference spatialref)
        {
            CVUnits units = new CVUnits();

            if (spatialref is IGeographicCoordinateSystem)
            {
               return units["meter"];
            }

            if (spatialref is IProjectedCoordinateSystem)
            {
                IProjectedCoordinateSystem pcs = (IProjectedCoordinateSystem)spatialref;
                return units[pcs.CoordinateUnit.Name];
            }

            return units["meter"];
            
        }

        public static void SetDirty(IDocument doc)
        {
            if (doc is IDocumentDirty)
            {
                ((IDocumentDirty)doc).SetDirty();
            }
        }

        /// <summary>
        /// Only the observer and target points are copied. Other camera settings stay as they were.
        /// </summary>
        public static void CopyCameraPosition(ICamera dest, ICamera src)
        {
            dest.Observer = src.Observer;
            dest.Target = src.Target;
        }

        /// <summary>
        /// The found layer object itself is added to dest without a copy. If the ID is not found, a
        /// null is passed to AddLayer.
        /// </summary>
        public static void CopyLayer(IBasicMap src, IBasicMap dest, int iID)
        {
            ILayer Layer;

            Layer = ArcHelper.GetLayerByID(src, iID);
            dest.AddLayer(Layer);
        }

        public static void MoveAlertLayer(IBasicMap Map)
        {
            IMapLayers MapLayers = null;

            if (Map is IMapLayers)
            {
                MapLayers = (IMapLayers)Map;
                foreach (ILayer layer in RenmeLix.Analysis.ArcHelper.GetLayerArray(Map,
                    "{34B2EF81-F4AC-11D1-A245-080009B6F22B}"))
                {
                    if (HasAlertLayerExtension(layer))
                    {
                        // Each alert layer is moved to the last index, which is the bottom of the
                        // layer list, so it draws beneath the other layers.
                        MapLayers.MoveLayer(layer, MapLayers.LayerCount-1);
                    }
                }
            }
        }

        public static bool HasAlertLayerExtension(ILayer layer)
        {
            ILayerExtensions extensions = null;

            if (layer is ILayerExtensions)
            {
                extensions = (ILayerExtensions)layer;

                for (int i = 0; i < extensions.ExtensionCount; i++)
                {
                    if (extensions.get_Extension(i) is IS360SceneAlertLayer)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        #endregion

        #region ArcMap Helpers
        public static IApplication FindArcMap()
        {
            return FindArcMap(null);
        }

        /// <summary>
        /// Returns the first running ArcMap in the running-object table. When an analysis is given,
        /// it returns only an ArcMap whose active analysis has the same ID. It returns null if none
        /// match.
        /// </summary>
        public static IApplication FindArcMap(ICVAnalysis analysis)
        {
            IApplication app = null;
            IAppROT rot = new AppROTClass();
            int i;


            for (i = 0; i < rot.Count; i++)
            {
                app = rot[i];
                if (app.Name == "ArcMap")
                {
                    if (analysis != null)
                    {
                        if (IsRunningAnalysis(app, analysis))
                        {
                            return app;
                        }
                    }
                    else
                    {
                        return app;
                    }
                }
            }

            return null;
        }

        public static bool IsRunningAnalysis(IApplication app, ICVAnalysis analysis)
        {
            ESRI.ArcGIS.esriSystem.UID uid = null;
            uid = new ESRI.ArcGIS.esriSystem.UIDClass();
            uid.Value = "RenmeLix.MxExtension.MxExtension";

            // The extension is looked up by ProgID. If it isn't loaded, the cast result is null
            // and this app is treated as not running the analysis.
            ICVApplication mcvApp = (ICVApplication)app.FindExtensionByCLSID(uid);
            if (mcvApp != null)
            {
                if (mcvApp.ActiveAnalysis != null)
                { 
                    // The analysis must not be null here, because its ID is read directly.
                    if (mcvApp.ActiveAnalysis.ID.Equals(analysis.ID))
                    {
                        return true;
                    }
                }
            }

            return false;

        }
        #endregion
    }
}
