using System.Drawing;
using RenmeLix.Utility;

namespace RenmeLix.SymbolSaver.Properties
{
	/// <summary>
	/// The Symbol Shots toolbar images. None is shipped with the source, so each comes back as
	/// CVResourceLoader's blank placeholder.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap New_16
		{
			get { return CVResourceLoader.LoadBitmap("New_16.bmp"); }
		}

		internal static Bitmap Delete_16
		{
			get { return CVResourceLoader.LoadBitmap("Delete_16.bmp"); }
		}

		internal static Bitmap Apply_16
		{
			get { return CVResourceLoader.LoadBitmap("Apply_16.bmp"); }
		}
	}
}
