using System.Drawing;
using RenmeLix.CommonImpacts;

namespace RenmeLix.CustomImpacts.Properties
{
	/// <summary>
	/// The command's image. It is not shipped with the source, so CIResourceLoader hands back its
	/// fallback image or none.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap cvtoolbar_customimpactwiz
		{
			get { return CIResourceLoader.LoadBitmap("CustomImpact-16.gif"); }
		}
	}
}
