using System.Drawing;

namespace RenmeLix.Scene
{
	/// <summary>
	/// The picture the Windows shell shows for a file (a 3D model's preview). The shell's thumbnail
	/// extractor is not here, so a file has no picture: Image is null, and the symbol gets none.
	/// </summary>
	internal class Thumbnail
	{
		private readonly string _File;

		public Thumbnail(string file)
		{
			_File = file;
		}

		public Bitmap Image
		{
			get { return null; }
		}
	}
}
