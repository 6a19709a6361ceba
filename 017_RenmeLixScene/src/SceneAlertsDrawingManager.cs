/*
 * Draws alert highlights into an ArcScene scene by turning the features that match an alert's
 * where clause into 3D graphic elements on one dedicated graphics layer. Setting Analysis locates
 * or creates that layer, and only then can ActivateAlert add elements or ClearAlert,
 * ClearAllAlerts and Dispose delete them. Drawn elements are tracked in a hashtable keyed by alert
 * GUID plus map name, which is what lets an alert be redrawn or removed later. Point features get
 * a tall exclamation-mark marker, while line and polygon outlines are draped on the layer's base
 * surface and extruded into multipatch walls.
 */
using System.Collections;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.esriSystem;
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;

namespace RenmeLix.Scene
{
	#region 3DAnalyst AlertsDrawingManager
	/// <summary>
	/// Implements the analysis package's alerts drawing manager for a 3D scene rather than a 2D
	/// map.
	/// </summary>
	class SceneAlertsDrawingManager : RenmeLix.Analysis.ICVAlertsDrawingManager
	{
		IScene _Scene;
		RenmeLix.Analysis.ICVAnalysis _Analysis;
		/// <summary>
		/// Maps each alert key (32 lowercase hex digits of the GUID followed by the lowercased map
		/// name) to the IElementCollection drawn for it.
		/// </summary>
		Hashtable _Alerts = new Hashtable();
		/// <summary>
		/// While true, Clear skips its per-call viewer refresh so a bulk clear can refresh only
		/// once at the end.
		/// </summary>
		bool _bHoldRefresh = false;
		/// <summary>
		/// The single graphics layer that holds every alert element this manager draws.
		/// </summary>
		private IGraphicsContainer3D _AlertLayer;

		public SceneAlertsDrawingManager(RenmeLix.Analysis.ICVAnalysis analysis)
		{
			this.Analysis = analysis;
		}

		/// <summary>
		/// Copies the keys into an ArrayList first because Clear removes entries from _Alerts,
		/// which would break a live enumeration of the hashtable.
		/// </summary>
		public void Dispose()
		{
			foreach (string sAlert in new System.Collections.ArrayList(_Alerts.Keys))
			{
				Clear(sAlert);
			}
			
			_Analysis = null;
			_Scene = null;
			_AlertLayer = null;
			_Alerts.Clear();
		}
										
		public RenmeLix.Analysis.ICVAnalysis Analysis
		{
			get
			{				
				return _Analysis;
			}
			set
			{
				// Setting a non-null analysis resolves the scene from its ArcScene document and
				// prepares the alert layer, so set this again if the document changes; setting
				// null leaves the previous scene in place.
				_Analysis = value;
				if(value != null)
				{
					_Scene = ((ESRI.ArcGIS.ArcScene.ISxDocument)_Analysis.Document.Document).Scene;
					SetupScene(_Scene);
				}
			}
		}

		/// <summary>
		/// Reuses an existing alert graphics layer when one is found, otherwise creates and adds
		/// one, and then has ArcHelper reposition it in the layer list.
		/// </summary>
		private void SetupScene(IScene scene)
		{
			// find 3d alert layer
			ILayer lyr = null;
			IEnumLayer aLayers = null;
			UID uid = null;
			uid = new UIDClass();
			uid.Value = "{34B2EF81-F4AC-11D1-A245-080009B6F22B}";
			bool bFound = false;
			
			try
			{
				// The second argument asks for a recursive search, so layers nested in group
				// layers are checked as well.
				aLayers = scene.get_Layers(uid, true);
				aLayers.Reset();
				lyr = aLayers.Next();
				while (lyr != null)
				{
					if (ArcHelper.HasAlertLayerExtension(lyr) && lyr is IGraphicsContainer3D)
					{
						bFound = true;
						_AlertLayer = (IGraphicsContainer3D)lyr;
						// Setting lyr to null ends the loop at the first matching layer.
						lyr = null;
					}
					else
					{
						lyr = aLayers.Next();
					}
				}
			}
			catch (Exception) { }
			// Any exception during the search leaves bFound false, so a fresh layer is created
			// instead.
			if (! bFound)
			{
				// The new layer gets an S360SceneAlertLayerExtension attached, which is persisted
				// with the layer through that class's IPersistStream members.
				lyr = new GraphicsLayer3DClass();
				lyr.Name = "Alert Graphics";
				lyr.Visible = true;
				_AlertLayer = (IGraphicsContainer3D)lyr;
				((ILayerExtensions)_AlertLayer).AddExtension(new S360SceneAlertLayerExtension());
				scene.AddLayer(lyr, false);
				Get3DLayerProps(lyr).DepthPriorityValue = 0;
				
			}
			else
			{
				// An existing layer is emptied because the _Alerts table starts out empty and
				// could not track or delete elements left over from before.
				_AlertLayer.DeleteAllElements();
			}
			
			ArcHelper.MoveAlertLayer((IBasicMap)scene);
		}

		public void ActivateAlert(Guid gAlertID, int iLayerID, string sWhere, int iColor, string sMapName)
		{			
			IQueryFilter flt = null;
			RenmeLix.Analysis.ICVLayer aLayer = null;
			IFeatureLayer aSFLayer = null;
			IFeatureCursor aCursor = null;
			IFeature aFeat = null;
			I3DProperties aLyr3DProps = null;
			IElement aElement = null;
			IElementCollection aElems = null;
			string sAlert = null;
			Color drawingColor = new System.Drawing.Color();

			// Example: a GUID and map name "Main" give the 32 hex digits followed by "main";
			// ClearAllAlerts later relies on the first 32 characters being the GUID.
			sAlert = gAlertID.ToString("N") + sMapName;
			sAlert = sAlert.ToLower();

			// Re-activating an alert replaces its earlier drawing instead of stacking a second
			// copy.
			if(_Alerts[sAlert] != null)
				ClearAlert(gAlertID, iLayerID, sMapName);

			flt = new ESRI.ArcGIS.Geodatabase.QueryFilterClass();
			flt.WhereClause = sWhere;
			
			try
			{
				// A bad layer index is treated as no layer rather than as an error.
				aLayer = Analysis.Layers[iLayerID];
			}
			catch(Exception)
			{
				aLayer = null;
			}
			
			drawingColor = System.Drawing.Color.FromArgb(iColor);
			// Swaps red and blue and forces full opacity, so pure red 0x00FF0000 becomes a Color
			// with B=255 whose ToArgb puts 255 in the low byte, the byte IRgbColor.RGB reads as
			// red.
			drawingColor = System.Drawing.Color.FromArgb(drawingColor.B, drawingColor.G, drawingColor.R);

			try
			{
				if(aLayer != null)
				{
					aElems = new ElementCollectionClass();
					aSFLayer = (IFeatureLayer)aLayer.GetArcLayer(sMapName);
					aLyr3DProps = Get3DLayerProps(aSFLayer);
					
					// Passing true requests a recycling cursor, which is enough here because each
					// feature is turned into an element before the next one is fetched.
					aCursor = aSFLayer.Search(flt, true);				
					aFeat = aCursor.NextFeature();

					while (aFeat != null)
					{
						aElement = MakeAlert(aFeat, aSFLayer, aLyr3DProps, drawingColor.ToArgb());
						// Each element is stored with its feature's OID as the collection key.
						aElems.Add(aElement, aFeat.OID);
						aFeat = aCursor.NextFeature();
					}
					
				}					

				// All elements for the alert are added together, followed by one viewer refresh.
				_AlertLayer.AddElements(aElems);
				

				((ILayer)_AlertLayer).Visible = true;
				_Alerts[sAlert] = aElems;
				_Scene.SceneGraph.RefreshViewers();
			}
			catch(Exception ex)
			{
				// Drawing failures are reported to the user in a message box instead of being
				// thrown to the caller.
				MessageBox.Show("Error drawing alerts: " + ex.Message, "Alerts Drawing Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

		}

		public void ClearAlert(System.Guid gAlertId, int iLayerID, string sMapName)
		{		
			string sAlert = null;

			sAlert = gAlertId.ToString("N") + sMapName;
			sAlert = sAlert.ToLower();

			Clear(sAlert);
			
		}
		
		/// <summary>
		/// Clears every tracked alert under a refresh hold so the viewers redraw once, not once per
		/// alert.
		/// </summary>
		public void ClearAllAlerts(string sMapName)
		{
			System.Collections.ArrayList oKeys = new System.Collections.ArrayList(_Alerts.Keys);
			
			_bHoldRefresh = true;
			foreach (string tempKey in oKeys)
			{
				// Rebuilds the GUID from the first 32 characters of the stored key, which
				// ToString("N") always produces.
				ClearAlert(new System.Guid(tempKey.Substring(0,32)), 0, sMapName);
			}
			_bHoldRefresh = false;
			_Scene.SceneGraph.RefreshViewers();
		}

		public void UpdateAlert(System.Guid gAlertID, string sMapName)
		{
			return;
		}

		/// <summary>
		/// Deletes each element of the alert from the layer, ignoring individual delete failures,
		/// then drops the key; an unknown key only triggers the refresh.
		/// </summary>
		private void Clear(string sAlert)
		{			
			IElementCollection aElems = null;
			IElement aElement = null;
			int i = 0;
			aElems = (IElementCollection)_Alerts[sAlert];
			if (aElems != null)
			{
				for(i = 0; i < aElems.Count; i++)
				{
					int iKey;
					aElems.QueryItem(i, out aElement, out iKey);
					try
					{
						_AlertLayer.DeleteElement(aElement);
					}
					catch(Exception) { }
				}
			}
			_Alerts.Remove(sAlert);
			if(! _bHoldRefresh)
				_Scene.SceneGraph.RefreshViewers();
		}

		/// <summary>
		/// Picks the element shape from the feature's renderer symbol: markers become 3D
		/// characters, lines and fills become extruded walls, and any other symbol type gives null.
		/// </summary>
		private IElement MakeAlert(IFeature aFeat, ILayer aLayer, I3DProperties aLyr3DProps, int iColor)
		{
			double width = 0;
			esriUnits widthUnits = 0;
			ISymbol aSym = null;
			IColor aColor = null;
			IElement aElement = null;

			aColor = new RgbColorClass();
			aColor.RGB = iColor;
		
			aSym = ((IGeoFeatureLayer)aLayer).Renderer.get_SymbolByFeature(aFeat);
			if (aSym is IMarkerSymbol)
			{
				width = ((IMarkerSymbol)aSym).Size;
				if (aSym is IMarker3DPlacement)
					widthUnits = ((IMarker3DPlacement)aSym).Units;
				else
					widthUnits = esriUnits.esriPoints;
				aElement = Make3DCharacterElement(aFeat.ShapeCopy, aLyr3DProps, aColor, width, widthUnits);
			}
			else if (aSym is ILineSymbol)
			{
				width = ((ILineSymbol)aSym).Width;
				// With 3D placement the width grows by 20%, so 5 becomes 6 in the symbol's own
				// units; otherwise 2 points are added, so 5 becomes 7.
				if (aSym is ILine3DPlacement)
				{
					widthUnits = ((ILine3DPlacement)aSym).Units;
					width += .2 * width;
				}
				else
				{
					width +=  2;
					widthUnits = esriUnits.esriPoints;
				}
				aElement = MakeSimpleLineElement(aFeat.ShapeCopy, aLyr3DProps, aColor, width, widthUnits);
			}
			else if (aSym is IFillSymbol)
			{
				// Fills always use a fixed width of 5.
				width = 5;
				aElement = MakeSimplePolyElement(aFeat.ShapeCopy, aLyr3DProps, aColor, width);
			}

			return aElement;			
		}

		// if there's no surface, z-offset will be 0
		private IElement Make3DCharacterElement(IGeometry geom, I3DProperties aLyr3DProps, IColor aColor, double size, esriUnits units)
		{
			double dZOffset = 0;
			IPoint aPoint1 = null;
			IPoint aPoint2 = null;
			IElement e = null;
			IMarkerElement me = null;
			stdole.IFontDisp aFontDisp = null;
			ICharacterMarker3DSymbol aSymbol = null;

			// The envelope centroid is used so any geometry type yields a single anchor point.
			aPoint1 = ((IArea)geom.Envelope).Centroid;
			if (aLyr3DProps.BaseSurface == null)
				dZOffset = 0;
			else
				dZOffset = aLyr3DProps.BaseSurface.get_Z(aPoint1.X, aPoint1.Y);
			aPoint2 = new PointClass();
			((IZAware)aPoint2).ZAware = true;
			aPoint2.X = aPoint1.X;
			aPoint2.Y = aPoint1.Y;
			aPoint2.Z = dZOffset;

			me = new MarkerElementClass();
			e = (IElement)me;
									
			// create a character marker 3D symbol
			aFontDisp = (stdole.IFontDisp)new stdole.StdFontClass();
			aFontDisp.Name = "Arial";
			aFontDisp.Size = 10.0M;

			aSymbol = new CharacterMarker3DSymbolClass();
			aSymbol.Font = aFontDisp;
			aSymbol.CharacterIndex = 33;	// exclam!

			IMarker3DPlacement aMarker3DPlacement = (IMarker3DPlacement)aSymbol;
			aMarker3DPlacement.MaintainAspectRatio = false;
			// the whole idea is that the '!' should be taller than it is wide
			aMarker3DPlacement.Size = size * 5;
			aMarker3DPlacement.Width = size;
			aMarker3DPlacement.Depth = size;			
			aMarker3DPlacement.Units = units;
			aMarker3DPlacement.Color = aColor;
			// The marker is lifted 1.1 times its width, so a size of 8 gives a marker 40 tall, 8
			// wide and 8 deep sitting 8.8 units above the surface.
			aMarker3DPlacement.ZOffset = size * 1.1;

			me.Symbol = (IMarkerSymbol)aSymbol;
			e.Geometry = (IGeometry)aPoint2;

			return e;
		}

		private IElement MakeSimpleLineElement(IGeometry geom, I3DProperties aLyr3DProps, IColor aColor, double width, esriUnits units)
		{			
			ISimpleLineSymbol aLineSym = null;
			ILineElement e = null;

			aLineSym = new SimpleLineSymbolClass();
			e = new LineElementClass();
			
			// Drapes the line one unit above the base surface so the extruded wall starts just
			// above the ground.
			MakePoints3D((IPointCollection)geom, aLyr3DProps.BaseSurface, 1);

			IMultiPatch aMPatch = null;
			ITopologicalOperator2 aTopOp2 = (ITopologicalOperator2)geom;
			aTopOp2.IsKnownSimple = false;
			aTopOp2.Simplify();
			// Extrudes the simplified line upward by 10 units into a multipatch wall filled with
			// the solid alert colour.
			aMPatch = (IMultiPatch)((IExtrude)new GeometryEnvironmentClass()).Extrude(10.0, geom);

			ISimpleFillSymbol aFillSym = null;			
			
			aFillSym = new SimpleFillSymbolClass();
			aFillSym.Color = aColor;
			aFillSym.Style = esriSimpleFillStyle.esriSFSSolid;

			MultiPatchElement mpe = new MultiPatchElementClass();
			((IElement)mpe).Geometry = (IGeometry)aMPatch;
			((IFillShapeElement)mpe).Symbol = (IFillSymbol)aFillSym;						
				
			return (IElement)mpe;
		
		}

		/// <summary>
		/// Draws a polygon as its outline: the ring is copied into a polyline and the first point
		/// is appended again to close it before draping and extruding it 10 units.
		/// </summary>
		private IElement MakeSimplePolyElement(IGeometry geom, I3DProperties aLyr3DProps, IColor aColor, double width)
		{
			IPolyline aPoly = null;
			aPoly = new PolylineClass();
			object miss = System.Type.Missing;
			object miss2 = System.Type.Missing;
			((IPointCollection)aPoly).AddPointCollection((IPointCollection)geom);
			((IPointCollection)aPoly).AddPoint(((IPointCollection)geom).get_Point(0), ref miss, ref miss2);
			MakePoints3D((IPointCollection)aPoly, aLyr3DProps.BaseSurface);

			IMultiPatch aMPatch = null;
			ITopologicalOperator2 aTopOp2 = (ITopologicalOperator2)aPoly;
			aTopOp2.IsKnownSimple = false;
			aTopOp2.Simplify();
			aMPatch = (IMultiPatch)((IExtrude)new GeometryEnvironmentClass()).Extrude(10.0, (IGeometry)aPoly);

			ISimpleFillSymbol aFillSym = null;						
			aFillSym = new SimpleFillSymbolClass();
			aFillSym.Color = aColor;
			aFillSym.Style = esriSimpleFillStyle.esriSFSSolid;

			MultiPatchElement mpe = new MultiPatchElementClass();
			((IElement)mpe).Geometry = (IGeometry)aMPatch;
			((IFillShapeElement)mpe).Symbol = (IFillSymbol)aFillSym;						
				
			return (IElement)mpe;
		}

		/// <summary>
		/// Drapes the points directly on the surface with no added height.
		/// </summary>
		private void MakePoints3D(IPointCollection geom, IFunctionalSurface aSurface)
		{
			MakePoints3D(geom, aSurface, 0);
		}

		/// <summary>
		/// Sets every vertex Z to the surface height at its X,Y plus zAdd; with no surface the Z is
		/// just zAdd, so geometry lies flat at that height.
		/// </summary>
		private void MakePoints3D(IPointCollection geom, IFunctionalSurface aSurface, double zAdd)
		{
			IPoint p = null;
			double zVal = 0;
			int i = 0;
			if(geom is IZAware)
				((IZAware)geom).ZAware = true;
			for (i = 0; i < geom.PointCount; i++)
			{
				p = geom.get_Point(i);
				if (aSurface == null)
					zVal = zAdd;
				else
					zVal = aSurface.get_Z(p.X, p.Y) + zAdd;

				((IZAware)p).ZAware = true;
				p.Z = zVal;
				geom.UpdatePoint(i, p);
			}
		}

		/// <summary>
		/// Returns the layer's I3DProperties extension, or null when the layer has no extensions or
		/// none of them implement that interface.
		/// </summary>
		private I3DProperties Get3DLayerProps(ILayer lyr)
		{
			I3DProperties retVal = null;
			ILayerExtensions aLyrExtensions = null;
			int i = 0;
			if(lyr is ILayerExtensions)
			{
				aLyrExtensions = (ILayerExtensions)lyr;
				// The loop does not stop early, so if several extensions match, the last one wins.
				for(i = 0; i < aLyrExtensions.ExtensionCount; i++)
				{
					if (aLyrExtensions.get_Extension(i) is I3DProperties)
						retVal = (I3DProperties)aLyrExtensions.get_Extension(i);
				}
			}
			else
				retVal = null;
			return retVal;
		}
		
		//-----------------------------------------------------------------
		//  BEGIN  Alert Events
		//-----------------------------------------------------------------
		public event RenmeLix.Analysis.IAlertsDrawingManagerEvents_Loaded AlertDrawingManagerLoaded;
		//-----------------------------------------------------------------
		//  END    Alert Events
		//-----------------------------------------------------------------
		
		public void DrawAlerts(ESRI.ArcGIS.Carto.IMap map)
		{
			// no-op!
			return;
		}
	}
	#endregion

	#region S360SceneAlertLayerExtension

	/// <summary>
	/// Exposed to COM under a fixed class GUID and ProgId so a saved document can recreate this
	/// extension on its layer.
	/// </summary>
	[ComVisible(true)]
	[Guid("89619A58-81B1-4607-98E7-C2921ABF6553")]
	[ProgId("RenmeLix.Scene.AlertLayerExt")]
	public class S360SceneAlertLayerExtension : IS360SceneAlertLayer, IPersist, IPersistStream
	{
		public const string ClassId = "89619A58-81B1-4607-98E7-C2921ABF6553";
		public const string InterfaceId = "BA05E4E9-A142-4E91-BCF8-32BD6C2555E0";
		public const string EventsId = "218FA664-6098-4047-90D5-1B8590CBC818";
		public const string ProgId = "RenmeLix.Scene.AlertLayerExt";

		public S360SceneAlertLayerExtension() { }

		#region IPersist Members

		/// <summary>
		/// Reports the class ID constant, which must match the Guid attribute for the persisted
		/// layer to be rebuilt.
		/// </summary>
		public void GetClassID(out Guid pClassID)
		{
			pClassID = new Guid(S360SceneAlertLayerExtension.ClassId);
		}

		#endregion

		#region IPersistStream Members

		public void GetSizeMax(out _ULARGE_INTEGER pcbSize)
		{
			pcbSize.QuadPart = Convert.ToUInt64(1);
		}

		public void IsDirty()
		{
		}

		public void Load(IStream pstm)
		{
			
		}

		/// <summary>
		/// Writes a single zero byte, matching the one-byte maximum that GetSizeMax reports.
		/// </summary>
		public void Save(IStream pstm, int fClearDirty)
		{
			byte b = 0;
			UInt32 ui;
			UInt32 ui2;

			ui = Convert.ToUInt32(1);
			pstm.RemoteWrite(ref b, ui, out ui2);
		}

		#endregion

	}
	#endregion
}
