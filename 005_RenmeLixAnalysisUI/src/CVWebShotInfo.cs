/*
 * Locates one saved webshot on disk and lets the user open or delete it. The constructor fixes the
 * base folder as a WebShots folder under the analysis path. Folder, IndexPath, IsValid and
 * FolderExists all build the snapshot's folder from that base plus the current Title each time
 * they are read, so renaming changes every result. Open shows the snapshot's index page in a
 * browser, and Delete removes its whole folder.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;

namespace RenmeLix.AnalysisUI
{
    public class CVWebShotInfo
    {
        private RenmeLix.Analysis.ICVAnalysis _analysis;
        private bool _bValid;
        private string _sTitle;
        private string _sIndexPath;
        private string _sWSFolderPath;

        // Constructor
        public CVWebShotInfo(RenmeLix.Analysis.ICVAnalysis analysis, string sWSTitle)
        {
            _analysis = analysis;
            Title = sWSTitle;

            // The base folder is worked out once here, so a later change to the analysis path is
            // not picked up, while a new Title is.
            _sWSFolderPath = System.IO.Path.Combine(_analysis.Path, "WebShots");
        }
      
        
        public string Folder
        {
            get
            {
                string sResult = string.Empty;
                // For example, an analysis path of C:\A and the title Shot1 give
                // C:\A\WebShots\Shot1.
                sResult = System.IO.Path.Combine(WebShotFolder, Title);
                return sResult;
            }
        }
     

        public string Title
        {
            get
            {
                return _sTitle;
            }
            set
            {
                _sTitle = value;
            }
        }
          
        

        public string IndexPath
        {
            get
            {
                string sResult = string.Empty;

                sResult = System.IO.Path.Combine(Folder, "index.htm");
                return sResult;
            }
        }

        public bool IsValid
        {
            get
            {
                // Only the index page's presence decides validity, so a folder without index.htm
                // counts as invalid even when FolderExists is true.
                if (System.IO.File.Exists(IndexPath))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        
        private string WebShotFolder
        {
            get
            {
                return _sWSFolderPath;
            }
        }

        public bool FolderExists
        {
            get
            {
                return System.IO.Directory.Exists(Folder);
            }
        }

        // Method Open
        public void Open() 
        {
            try
            {
                // If the browser cannot be started, the exception is caught and the user sees an
                // error box instead.
                System.Diagnostics.Process.Start("IExplore.exe",IndexPath);
            }
            catch (Exception)
            {
                System.Windows.Forms.MessageBox.Show("Unable to open webshot.  Some webshot files may be missing.", "Open WebShot", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            
        }

        public bool Delete()
        {
            try 
            {
                if (Folder.Length != 0)
                {
                    // The recursive delete removes the snapshot's whole folder, subfolders
                    // included. A failure gives false.
                    System.IO.Directory.Delete(Folder,true);
                }
            } 
            catch (Exception)
            {
                return false;
            }

            return true;
        }
    }
}
