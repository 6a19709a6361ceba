// Stand-in for the ArcObjects API (ESRI.ArcGIS.CatalogUI), written for part 012, not the real library: the
// catalog dialog's Save mode as a plain save-file dialog; the chosen folder is FinalLocation, the file Name.
using System.IO;
using System.Windows.Forms;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.CatalogUI
{
    public partial class GxDialogClass
    {
        public string ButtonCaption { get; set; }
        public string Name { get; set; }
        public IGxObject FinalLocation { get; private set; }

        public bool DoModalSave(int parentWindow)
        {
            using (SaveFileDialog d = new SaveFileDialog { Title = Title, OverwritePrompt = false, FileName = Name ?? "" })
            {
                if (d.ShowDialog() != DialogResult.OK) return false;
                FinalLocation = new GxFolderObject(Path.GetDirectoryName(d.FileName));
                Name = Path.GetFileName(d.FileName);
                return true;
            }
        }

        private class GxFolderObject : IGxObject
        {
            public GxFolderObject(string folder) { FullName = folder; Name = Path.GetFileName(folder); }
            public string Name { get; private set; }
            public string FullName { get; private set; }
            public IName InternalObjectName { get { return null; } }
        }
    }
}
