/*
 * Finds feature layers in a map for build-out analysis. A caller builds it around an IMap, then
 * either filters layers into a parameter collection through LoadLayerParameters or looks one up by
 * an extension's layer ID through GetFeatureLayer. Both walk the enumeration that GetLayers
 * returns for the same fixed class ID. Dispose only drops the map reference.
 */
using System;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Display;
using esriSystem = ESRI.ArcGIS.esriSystem;
using System.Runtime.InteropServices;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	public class BuildOutMap : IDisposable
	{
		public const string BUILDOUT_GROUPLAYERNAME = "Build-Out";
		
		bool _bDisposed;
		IMap _Map;

		public BuildOutMap(IMap map)
		{
			_Map = map;
		}
		
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		
		/// <summary>
		/// Both paths (explicit Dispose and the finalizer) just clear the reference, so Map returns
		/// null afterwards.
		/// </summary>
		void Dispose(bool disposing)
		{
			if (!_bDisposed)
			{
				_Map = null;
				_bDisposed = true;
			}
		}

		~BuildOutMap()
		{
			 Dispose(false);
		}

		public IMap Map
		{
			get
			{
				return _Map;
			}
		}

		
		public void LoadLayerParameters(esriGeometryType eShapeType, ref ILayerParameterCollection aLyrParamColl, bool bAllowNullUnits)
		{
			LoadLayerParameters(eShapeType, ref aLyrParamColl, bAllowNullUnits, false);
		}

		/// <summary>
		/// Exceptions are swallowed, so layers added before a failure stay in the collection; if
		/// GetLayers returns null, nothing is added.
		/// </summary>
		public void LoadLayerParameters(esriGeometryType eShapeType, ref ILayerParameterCollection aLyrParamColl, bool bAllowNullUnits, bool bMustHaveTextField)
		{
			try
			{
				ILayer ALyr = null;
				IFeatureLayer2 FLyr = null;
				IGeoDataset GeoData = null;
				IEnumLayer Layers = null;

				Layers = GetLayers("{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}");
				Layers.Reset();
				ALyr = Layers.Next();
				while (ALyr != null)
				{
					if (ALyr.Valid && (ALyr is FeatureLayerClass))
					{
						FLyr = (IFeatureLayer2) ALyr;
						if (FLyr.ShapeType == eShapeType)
						{
							// When null units are allowed, the spatial reference and text-field
							// checks are both skipped, so bMustHaveTextField has no effect.
							if (bAllowNullUnits)
							{
								aLyrParamColl.Add((IFeatureLayer)FLyr);
							}
							else
							{
								GeoData = (IGeoDataset) FLyr;
								// A layer qualifies only if it has a spatial reference that is not
								// an unknown coordinate system.
								if ((GeoData.SpatialReference != null) && (!(GeoData.SpatialReference is IUnknownCoordinateSystem)))
								{
									if ((bMustHaveTextField==false) || (HasTextField(ALyr)))
									{
										aLyrParamColl.Add((IFeatureLayer)FLyr);
									}
								}
							}
						}
					}
				    
					ALyr = Layers.Next();
				}
			}
			catch (Exception)
			{
			}
		}

        /// <summary>
        /// Returns true at the first string field; a layer without a feature class gives false.
        /// </summary>
        private bool HasTextField(ILayer ALyr)
        {
            IFeatureLayer FLyr;
            IFields fields;
            int i;

            if (((IFeatureLayer)ALyr).FeatureClass != null)
            {
                FLyr = (IFeatureLayer)ALyr;
                fields = FLyr.FeatureClass.Fields;
                for (i = 0; i < fields.FieldCount; i++)
                {
                    if (fields.get_Field(i).Type == esriFieldType.esriFieldTypeString)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

		/// <summary>
		/// Returns the first layer with a properties extension whose LayerID matches, otherwise
		/// null. Any failure is rethrown as a critical BuildoutException.
		/// </summary>
		public IFeatureLayer GetFeatureLayer(int layerID)
		{
			try
			{
				IEnumLayer List = GetLayers("{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}");
                ILayer aLayer = null;
                if (List != null)
                {
                    List.Reset();

                    aLayer = List.Next();
                
                    int i = 0;
                    ILayerExtensions aLayExt = null;

                    while (aLayer != null)			//iterate through the layers in the Layers Enumeration
                    {
                        if (aLayer is ILayerExtensions)
                        {
                            aLayExt = (ILayerExtensions) aLayer;
                            for (i=0;i<aLayExt.ExtensionCount;i++)
                            {
                                // Every extension on a layer is checked, so a matching properties
                                // extension need not be the first one.
                                if ((aLayExt.get_Extension(i) is ILayerPropertiesExtension) && (((ILayerPropertiesExtension)aLayExt.get_Extension(i)).LayerID == layerID))
								{
									return (IFeatureLayer)aLayer;
								}
                            }
                        }
                        aLayer = List.Next();
                    }
                }
                // The loop only ends when Next returns null, so this returns null, as it does when
                // the enumeration itself is null.
                return (IFeatureLayer)aLayer;
			}
			catch(Exception ex)
			{	
				throw new BuildoutException("Feature Layer Error: " + "LayerID:" + layerID, ex, ecv_ErrorLevel.Critical);
			}

		}

		public IEnumLayer GetLayers(string sClassID)
		{
			IEnumLayer lEnumLayer = null;

			try
			{
				esriSystem.UID uid = new esriSystem.UIDClass();
				uid.Value = sClassID;
				// The recursive flag also returns layers nested inside group layers. A COM failure
				// leaves the result null.
				lEnumLayer = _Map.get_Layers(uid, true);
			}
			catch (COMException)
			{
			}

			return lEnumLayer;
		}
	}
}
