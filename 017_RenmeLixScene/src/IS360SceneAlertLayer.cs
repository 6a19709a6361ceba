using System.Runtime.InteropServices;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Marks the scene's alert graphics layer: its layer extension (S360SceneAlertLayerExtension)
	/// implements it, so the layer is found again among the scene's layers.
	/// </summary>
	[ComVisible(true)]
	public interface IS360SceneAlertLayer
	{
	}
}
