using System;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Summary description for Util.
	/// </summary>
	public class Util
	{
		public static void ShowError (Exception ex) 
		{
			ShowError (ex, "Error");
		}

		public static void ShowError (Exception ex, string sTitle) 
		{
			// The stack trace is passed as the details text. A null ex throws here, before any
			// dialog appears.
			ShowError(sTitle, ex.Message, ex.StackTrace);
		}

		public static void ShowError (string sTitle, string sMessage, string sDetails)
		{
			BasicUI.MessageBox.Show(null, 
											sMessage, 
											sTitle, 
											System.Windows.Forms.MessageBoxButtons.OK, 
											System.Windows.Forms.MessageBoxIcon.Error, 
											System.Windows.Forms.MessageBoxDefaultButton.Button1,
											sDetails,
											400, true);
		}

		/// <summary>
		/// Compares each pixel by its ARGB value, so a named colour matches the same ARGB read
		/// back from GetPixel. The bitmap is changed
		/// in place.
		/// </summary>
		public static void ReplaceColor(System.Drawing.Bitmap Bmp, System.Drawing.Color OriginalColor, System.Drawing.Color NewColor)
		{
			int x = 0;
			int y = 0;

			// Loop x axis 0 to Width and y axis 0 to Height and check the color at x,y against OriginalColor
			for (x = 0; x < Bmp.Width; x++)
			{
				for (y = 0; y < Bmp.Height; y++)
				{
					if (Bmp.GetPixel(x,y).ToArgb() == OriginalColor.ToArgb())
					{
						Bmp.SetPixel(x,y, NewColor);
					}
				}
			}
		}
	}
}
