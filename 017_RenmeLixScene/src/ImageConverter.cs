using System;
using System.Drawing;

namespace RenmeLix.Scene
{
	/// <summary>Turns a GDI bitmap into the picture a 3D symbol's thumbnail takes.</summary>
	internal static class ImageConverter
	{
		public static object GetIPictureFromBitmap(IntPtr hBitmap)
		{
			return Image.FromHbitmap(hBitmap);
		}
	}
}
