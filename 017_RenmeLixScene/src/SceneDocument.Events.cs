/*
 * Subscribes Doc_BeforeClose and Doc_Close to the scene document's close events, keeping the
 * subscribed document so the handlers can be taken off again later.
 */
using ESRI.ArcGIS.ArcMapUI;

namespace RenmeLix.Scene
{
	/// <summary>The scene document's close events, followed while the analysis is open.</summary>
	public partial class SceneDocument
	{
		private IDocumentEvents_Event _WiredDoc;

		private void WireDocEvents()
		{
			// Removing the earlier subscription first keeps repeated wiring from running each
			// handler twice on close.
			UnwireDocEvents();
			_WiredDoc = _Doc as IDocumentEvents_Event;
			if (_WiredDoc == null) return;
			_WiredDoc.BeforeCloseDocument += Doc_BeforeClose;
			_WiredDoc.CloseDocument += Doc_Close;
		}

		private void UnwireDocEvents()
		{
			if (_WiredDoc == null) return;
			_WiredDoc.BeforeCloseDocument -= Doc_BeforeClose;
			_WiredDoc.CloseDocument -= Doc_Close;
			_WiredDoc = null;
		}
	}
}
