using System.Drawing;
using RenmeLix.Utility;

namespace RenmeLix.HazusRiskAssessment.Properties
{
	/// <summary>
	/// The commands' and the wizard's images. They are not shipped with the source, so they come back as
	/// CVResourceLoader's blank placeholders of their size.
	/// </summary>
	internal class Resources
	{
		internal static Bitmap cvtoolbar_hazus16
		{
			get { return CVResourceLoader.LoadBitmap("cvtoolbar_hazus16.bmp"); }
		}

		internal static Bitmap cvtoolbar_hazusExport
		{
			get { return CVResourceLoader.LoadBitmap("cvtoolbar_hazusExport.bmp"); }
		}

		internal static Bitmap HazusWizard_32
		{
			get { return CVResourceLoader.LoadBitmap("HazusWizard_32.bmp"); }
		}
	}
}
