using System.Drawing;
using RenmeLix.Utility;

namespace RenmeLix.LandFragWizard.Properties
{
	/// <summary>
	/// The command's image. It is not shipped with the source, so it comes back as CVResourceLoader's
	/// blank placeholder of its size.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap Icon16
		{
			get { return CVResourceLoader.LoadBitmap("LandFrag_16.bmp"); }
		}
	}
}
