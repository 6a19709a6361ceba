using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Represents a Windows image list.
	/// </summary>
	public class CVImageList
	{
		[DllImport("comctl32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int ImageList_Add(IntPtr hList, IntPtr hbmImage, IntPtr hbmMask);

		[DllImport("comctl32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int ImageList_AddMasked(IntPtr hList, IntPtr hbmImage, int crMask);

		[DllImport("comctl32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr ImageList_LoadImage(IntPtr hList, IntPtr path, int cx, int cGrow, int crMask, int uType, int uFlags);

		[DllImport("comctl32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int ImageList_GetImageCount(IntPtr hList);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr CreateCompatibleBitmap(IntPtr hDC, int nWidth, int nHeight);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int SetPixel(IntPtr hDC, int x, int y, int crColor);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr CreateCompatibleDC(IntPtr hDC);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int DeleteDC(IntPtr hDC);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static int DeleteObject(IntPtr hObj);

		[DllImport("gdi32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr SelectObject(IntPtr hDC, IntPtr hObj);

		[DllImport("user32.dll", CharSet=CharSet.Auto, SetLastError=true)]
		public extern static IntPtr GetDC(IntPtr hWnd);

		[DllImport("user32.dll", EntryPoint="LoadImage", CharSet=CharSet.Auto, SetLastError=true)]
		private extern static IntPtr LoadImageFromFile(IntPtr hInst, IntPtr name, int uType, int cx, int cy, int fuLoad);

		// access to the list
		private IntPtr _hList;

		// image loading constants
		private const int LR_LOADFROMFILE =			0x0010;
		private const int IMAGE_BITMAP =			0;

		/// <summary>
		/// Wraps an existing list handle. Nothing in this class destroys the list.
		/// </summary>
		public CVImageList(IntPtr hList)
		{
			this._hList = hList;
		}

		/// <summary>
		/// Returns the number of images in the list.
		/// </summary>
		public int Count
		{
			get { return ImageList_GetImageCount(_hList); }
		}

		/// <summary>
		/// Loads a bitmap from the given file path.
		/// </summary>
		public void LoadImage(string sPath)
		{
			IntPtr pszPath = new IntPtr(0);
			IntPtr hResult = new IntPtr(0);
			pszPath = Marshal.StringToHGlobalAuto(sPath);
			// The list's image width splits the bitmap, so an 80-pixel strip yields 5 in a 16-pixel list.
			// Magenta pixels become transparent.
			hResult = LoadImageFromFile(IntPtr.Zero, pszPath, IMAGE_BITMAP, 0, 0, LR_LOADFROMFILE);
			if(((IntPtr)hResult).ToInt32() == 0)
			{
				Marshal.GetLastWin32Error(); //check for error
			}
			else
			{
				ImageList_AddMasked(_hList, hResult, 0xFF00FF);
				DeleteObject(hResult);
			}
			// free resources
			Marshal.FreeHGlobal(pszPath);
		}

		/// <summary>
		/// Adds a 16x16 bitmap to the list, masked on magenta.
		/// </summary>
		public int AddImage(Bitmap img)
		{
			IntPtr hBitmap = new IntPtr(0);
			IntPtr hDC = new IntPtr(0);
			IntPtr hOld = new IntPtr(0);
			Color clr = new Color();
			// create a memory bitmap to draw into
			hDC = CreateCompatibleDC(IntPtr.Zero);
			// The bitmap is made compatible with the screen DC rather than the new memory DC,
			// which would give a monochrome bitmap.
			hBitmap = CreateCompatibleBitmap(GetDC(IntPtr.Zero), 16, 16);
			hOld = SelectObject(hDC, hBitmap);
			// copy the pixels over
			for(int y = 0; y <= 15; y++)
			{
				// img must be at least 16x16. Only its top-left 16x16 pixels are copied.
				for(int x = 0; x <= 15; x++)
				{
					clr = img.GetPixel(x, y);
					// COLORREF is laid out as 0x00BBGGRR. R=255, G=0, B=255 gives 255 + 16711680 =
					// 0xFF00FF, the mask color used below.
					SetPixel(hDC, x, y, clr.R + clr.G * 256 + clr.B * 65536);
				}
			}
			// free resources
			SelectObject(hDC, hOld);
			// The bitmap has already been deselected, so it is no longer in a DC when it is added
			// to the list.
			DeleteDC(hDC);
			// Returns the new image's index, or -1 if the add fails.
			int index = ImageList_AddMasked(_hList, hBitmap, 0xFF00FF);
			// The list keeps its own copy of the image, so the bitmap can be deleted here.
			DeleteObject(hBitmap);
			return index;
		}
	}
}
