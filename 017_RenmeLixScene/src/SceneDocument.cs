/*
 * Adapts a single ArcScene document to the ICVDocument contract used by the analysis layer. Every
 * map lookup, whether by name, by index or as the active or scenario map, resolves to the one
 * scene, so MapCount is 1 and NewMap, DeleteMap and ConformMaps have no effect. The Analysis
 * property feeds both this adapter and its alerts drawing manager, and ActivateMap switches the
 * analysis's active map by refiltering dynamic layers and renaming the scene. The private
 * Doc_BeforeClose and Doc_Close handlers re-raise document closing as ICVDocument events. Dispose
 * releases the drawing manager and drops the document and analysis references.
 */
using System;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using System.ComponentModel;
using RenmeLix.Analysis;

namespace RenmeLix.Scene
{
	public partial class SceneDocument : ICVDocument
	{
		private ISxDocument _Doc;
		private ICVAnalysis _Analysis;
		/// <summary>
		/// Created in the constructor and disposed in Dispose; the Analysis setter keeps its
		/// Analysis equal to this object's.
		/// </summary>
		private SceneAlertsDrawingManager _AlertsDrawingMgr;

		// ICVDocument events //
		public event BeforeCloseEventHandler BeforeClose;
		protected void OnBeforeClose(CancelEventArgs e)
		{
			if (BeforeClose != null)
				BeforeClose(this, e);
		}

		public event CloseDocumentEventHandler CloseDocument;
		protected void OnCloseDocument(EventArgs e)
		{
			if (CloseDocument != null)
				CloseDocument(this, e);
		}

		public event ExtentChangedEventHandler ExtentChanged;
		protected void OnExtentChanged(EventArgs e)
		{
			if (ExtentChanged != null)
				ExtentChanged(this, e);
		}

		public event DataFrameAddedEventHandler DataFrameAdded;
		public event DataFrameRemovedEventHandler DataFrameRemoved;
		public event DataFrameRenamedEventHandler DataFrameRenamed;
		public event FocusMapChangedEventHandler FocusMapChanged;


		public SceneDocument(ISxDocument doc)
		{
			_Doc = doc;
			_AlertsDrawingMgr = new SceneAlertsDrawingManager(null);
		}

		public void Dispose()
		{
			_AlertsDrawingMgr.Dispose();
			UnwireDocEvents();
			_Doc = null;
			_Analysis = null;
		}

		public ICVAnalysis Analysis
		{
			get { return _Analysis; }
			set { 
				_Analysis = value;
				// Passes the analysis on so that alert drawing works against the same analysis as
				// this document.
				_AlertsDrawingMgr.Analysis = value;
			}
		}

		public bool Dirty
		{
			get {
				return false;
			}
			set { 
				// Only a true value has an effect, and only when the document implements
				// IDocumentDirty; assigning false does not clear the flag.
				if ((value) && (_Doc is IDocumentDirty)) {
					((IDocumentDirty) _Doc).SetDirty();
				}
			}
		}

		public IDocument Document
		{
			get {
				return (IDocument)_Doc;
			}
			set { 
				// Any value that is not an ISxDocument, including null, is rejected with
				// ArgumentException, so this setter never leaves _Doc holding a non-scene
				// document.
				if (value is ISxDocument) {
					_Doc = (ISxDocument)value;
				} else
					throw new ArgumentException();
			}
		}

		public ICVExtent Extent
		{
			get {
				IEnvelope newExtent = null;
				newExtent = _Doc.Scene.Extent;
				// Only the X and Y bounds of the scene envelope are copied, and its Z range is
				// dropped.
				return new CVExtent(newExtent.XMin, newExtent.YMin, newExtent.XMax, newExtent.YMax);
			}
			set {
				IEnvelope newExtent = new EnvelopeClass();
				newExtent.PutCoords(value.XMin, value.YMin, value.XMax, value.YMax);
			}
		}

		public bool InLayoutView
		{
			get
			{
				return false;
			}
		}

		public object ExecuteCustomScript(ICVCustomScriptDefinition Script)
		{
			try {
				return CVCustomScripts.ExecuteCustomTool(Script, this.Analysis); 
			} catch(Exception) {
				// Any failure, including one raised inside the script, is rethrown as a plain
				// Exception whose message carries the script name.
				throw new Exception("Error executing custom script." + Environment.NewLine + "Script name: " + Script.Name);
			}
		}

		public ICVCustomScriptDefinition GetCustomScript(string ScriptName)
		{
			return CVCustomScripts.ReadCustomToolBox(ScriptName);
		}

		public IBasicMap FindMap(string sName)
		{
			// The name is ignored because the scene is the only map, so every name resolves to it.
			return (IBasicMap)_Doc.Scene;
		}

		public IBasicMap GetMap(int iIndex)
		{
			return (IBasicMap)_Doc.Scene;
		}

		public int MapCount
		{
			get
			{
				return 1;
			}
		}

		public void RefreshView(object Item)
		{
			// A null item invalidates the whole active viewer instead of a single object. In
			// either case all viewers are refreshed and the active one is redrawn.
			if (Item != null)
				_Doc.Scene.SceneGraph.Invalidate(Item, true, false);
			else
				_Doc.Scene.SceneGraph.Invalidate(_Doc.Scene.SceneGraph.ActiveViewer, true, false);
			_Doc.Scene.SceneGraph.RefreshViewers();
			_Doc.Scene.SceneGraph.ActiveViewer.Redraw(true);
		}

		public void Save()
		{
			this.Save(null);
		}

		public void Save(string FileName)
		{
			// A null or empty name saves in place, and any other name performs a Save As to that
			// path.
			if (string.IsNullOrEmpty(FileName))
				Document.Parent.SaveDocument(null);
			else
				Document.Parent.SaveAsDocument(FileName, false);
		}

		public void Start()
		{
			WireDocEvents();
		}

		public void Tick()
		{
		}

		public ICVAlertsDrawingManager AlertsDrawingManager
		{
			get { return _AlertsDrawingMgr; }
		}

		public void ConformMaps(string sDestName, string sTemplateName)
		{
		}

		public void DeleteMap(string sName)
		{
		}

		public void MapContentsChanged(string DataFrameName, bool conformAllLayers)
		{
		}

		public void MapLayerAdded(string mapName, object layer, bool isDynamic)
		{
		}

		public void ConformSelectionSets(string dataFrameName)
		{
		}

		public IBasicMap NewMap(string sName)
		{
			return null;
		}

		public void StopEditing()
		{
		}

		public void StopEditing(bool SaveEdits)
		{
		}

		public bool ActivateMap(string sName)
		{
			object layer = null;
			string oldName;

			// The previous name is captured before the change so that the ActiveMapChanged
			// notification can report both the old and the new name.
			oldName = this.Analysis.ActiveMapName;
			this.Analysis.ActiveMapName = sName;

			foreach (ICVLayer cvLayer in this.Analysis.Layers) {
				// Only dynamic layers that expose ITableDefinition are touched. Linked ones keep
				// their definition expression but are still invalidated, so the scene redraws
				// them.
				if (cvLayer.IsDynamic) {
					layer = cvLayer.GetArcLayer();
					if (layer is ITableDefinition) {
						if (!(cvLayer.IsLinked))
							RenmeLix.Analysis.ArcHelper.SetDefinitionExpression((ITableDefinition) layer, sName);
						_Doc.Scene.SceneGraph.Invalidate(layer, true, false);
					}
				}
			}
			// Renaming the scene keeps its displayed name in step with the active map. The
			// contents view and viewers are then refreshed before the change is announced.
			_Doc.Scene.Name = sName;
			_Doc.CurrentContentsView.Refresh(0);
			_Doc.Scene.SceneGraph.RefreshViewers();
			Dirty = true;
			this.Analysis.RaiseActiveMapChanged(sName, oldName);
			return true;
		}
		public void RefreshTOC(object Item)
		{
			_Doc.CurrentContentsView.Refresh(Item);
		}

		public void SelectFeatures(ICVLayer layer, IBasicMap map, string sWhere)
		{
		}

		public IBasicMap ActiveMap
		{
			get { return (IBasicMap)_Doc.Scene; }
		}

		public IBasicMap ActiveScenarioMap
		{
			get { return (IBasicMap)_Doc.Scene; }
		}

		public bool UndoLastOperation(string operationName)
		{
			IBasicDocument2 bDoc2 = (IBasicDocument2)_Doc;
			if (bDoc2.OperationStack.Count > 0)
			{
				// With no name, whatever operation is on top is undone. Otherwise the undo menu
				// string must contain the name as a case-sensitive substring, so "Move" matches
				// "Undo Move Layer" but not "undo move".
				if ((string.IsNullOrEmpty(operationName)) || (bDoc2.OperationStack.UndoOperation.MenuString.Contains(operationName)))
				{
					// After the stack's own undo, the last entry is removed, so it cannot be
					// redone from the stack.
					bDoc2.OperationStack.Undo();
					bDoc2.OperationStack.Remove(bDoc2.OperationStack.Count - 1);
					return true;
				}
			}
			// Returns false when the stack is empty or the top operation does not match.
			return false;
		}

		public int OperationStackCount
		{
			get
			{
				IBasicDocument2 bDoc2 = (IBasicDocument2)_Doc;
				return bDoc2.OperationStack.Count;
			}
		}

		public string GetDocumentProperty(ecv_DocumentProperty property)
		{
			// Stays empty when the document lacks IDocumentInfo2 or the property has no mapping.
			string result = "";
			IDocumentInfo2 info = _Doc as IDocumentInfo2;
			if (info != null)
			{
				switch (property)
				{
					case ecv_DocumentProperty.Author : result = info.Author; break;
					case ecv_DocumentProperty.Description : result = info.Comments; break;
					case ecv_DocumentProperty.Tags : result = info.Keywords; break;
					case ecv_DocumentProperty.Summary : result = info.Subject; break;
					default: break;
				}
			}
			return result;
		}

		public void SetDocumentProperty(ecv_DocumentProperty property, string value)
		{
			IDocumentInfo2 info = _Doc as IDocumentInfo2;
			if (info != null)
			{
				// Description, Tags and Summary map onto the document's Comments, Keywords and
				// Subject fields, the same mapping GetDocumentProperty reads.
				switch (property)
				{
					case ecv_DocumentProperty.Author: info.Author = value; break;
					case ecv_DocumentProperty.Description: info.Comments = value; break;
					case ecv_DocumentProperty.Tags: info.Keywords = value; break;
					case ecv_DocumentProperty.Summary: info.Subject = value; break;
					default: break;
				}
			}
		}

		// Document Events //
		private bool Doc_BeforeClose()
		{
			// Cancel starts false, and a subscriber vetoes the close by setting it true. Because
			// exceptions are swallowed, a veto set before a later subscriber throws still stands.
			CancelEventArgs e = new CancelEventArgs(false);

			try {
				OnBeforeClose(e);
			} catch (Exception) {
			}
			return e.Cancel;
		}

		private void Doc_Close()
		{
			try {
				// Subscriber exceptions are swallowed, so a failing handler does not interrupt the
				// close.
				OnCloseDocument(EventArgs.Empty);
			} catch (Exception) {
			}
		}

	}
}
