using System.Drawing;
using RenmeLix.Utility;

namespace RenmeLix.Sketch.Properties
{
	/// <summary>
	/// The Sketch tools' images. None is shipped with the source, so each comes back as
	/// CVResourceLoader's blank placeholder of its size.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap Brush_16
		{
			get { return CVResourceLoader.LoadBitmap("Brush_16.bmp"); }
		}

		internal static Bitmap StyleManager_16
		{
			get { return CVResourceLoader.LoadBitmap("StyleManager_16.bmp"); }
		}

		internal static Bitmap CheckedItem_16
		{
			get { return CVResourceLoader.LoadBitmap("CheckedItem_16.bmp"); }
		}

		internal static Bitmap UncheckedItem_16
		{
			get { return CVResourceLoader.LoadBitmap("UncheckedItem_16.bmp"); }
		}
	}
}
