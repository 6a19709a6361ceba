using System;
using System.IO;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	public partial class ImportFindFile
	{
		/// <summary>
		/// Lets the user find the missing file. On OK the result is Found and FoundPath, FoundName
		/// and FoundSubName describe it; a dismissed browse dialog leaves the form open.
		/// </summary>
		private void btnBrowseForFile_Click(object sender, System.EventArgs e)
		{
			using (OpenFileDialog dlgOpen = new OpenFileDialog())
			{
				dlgOpen.Title = CVResourceLoader.LoadString("str_finddatafile");
				if (!string.IsNullOrEmpty(_InitialDir) && Directory.Exists(_InitialDir))
				{
					dlgOpen.InitialDirectory = _InitialDir;
				}
				dlgOpen.FileName = _MissingFileName;
				string sFilter = string.IsNullOrEmpty(_FileDescription) ? "" : _FileDescription + " (" + _MissingFileName + ")|" + _MissingFileName + "|";
				dlgOpen.Filter = sFilter + "All Files (*.*)|*.*";
				dlgOpen.Multiselect = false;
				dlgOpen.CheckFileExists = true;

				if (dlgOpen.ShowDialog(this) == DialogResult.OK)
				{
					FileInfo fi = new FileInfo(dlgOpen.FileName);
					_FoundPath = fi.DirectoryName;
					_FoundName = fi.Name;
					_FoundSubName = "";
					_Result = ecv_ImportFindFileResult.Found;
					this.Close();
				}
			}
		}
	}
}
