using System.Drawing;

namespace RenmeLix.CommonImpacts.Properties
{
	/// <summary>
	/// The command's image. It is not shipped with the source, so CIResourceLoader hands back its
	/// fallback image or none.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap cvtoolbar_launchciwizard
		{
			get { return CIResourceLoader.LoadBitmap("CommonImpactsWizard-16.gif"); }
		}
	}
}

namespace RenmeLix.AnalysisUI.Impacts
{
}
