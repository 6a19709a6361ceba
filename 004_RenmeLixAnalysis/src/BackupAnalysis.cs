using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System.IO;


namespace RenmeLix.Analysis {
  public class BackupAnalysis {
    /// <summary>
    /// Names are lowercased so they can be compared with lowercased file names.
    /// </summary>
    private static ArrayList GetExemptNames() {
      ArrayList strExemptNames = new ArrayList(new string[] {
																					 "CVAnalysis.mxd".ToLower(),
																					 "CVAnalysis.ldb".ToLower(),
																					 "CVAnalysisInfo.xml".ToLower(),
                                           "CVAnalysisLog.xml".ToLower(),
                                           "cvanalysis.sxd"
																				 });
      return strExemptNames;
    }

    private static ArrayList GetExemptExtensions() {
      ArrayList strExemptExtensions = new ArrayList(new string[] {
			                                                            ".kmz"
																				                      });
      return strExemptExtensions;
    }
    /// <summary>
    /// Use this function for backup instead of the old CopyDir
    /// for if the analysis files we need to copy are exist
    /// </summary>
    /// <param name="sAnalysisPath">The analysis path that will be backed up</param>
    public static void StartBackup(string sAnalysisPath) {
      ProgressBar.Instance.Increment();
      try {
        string sBackupPath = Path.Combine(sAnalysisPath, "~Backup");
        if (!Directory.Exists(sBackupPath)) {
          Directory.CreateDirectory(sBackupPath);          
        }
      } catch (Exception) {
        // application tends to use analysis path as working dir, causing deletion and
        // such to fail or throw exceptions.
      }

      CreateBackup(sAnalysisPath);
    }

    /// <summary>
    /// Copies top-level files, minus exempt names and extensions, into "~backup" and replaces the
    /// geodatabase copy. It then recurses into every subfolder, including "~backup" itself, but a
    /// folder without its own "~backup" only recurses further.
    /// </summary>
    private static void CreateBackup(string sAnalysisPath) {
      ProgressBar.Instance.Increment();
      ArrayList strExemptNames = null;
      ArrayList strExemptExtensions = null;

      string BACKUP_FOLDERNAME = "~Backup";
      // get from path
      DirectoryInfo diFromDir = new DirectoryInfo(sAnalysisPath);

      //check to see if we have a backup path, if so don't recreate it
      if (Directory.Exists(Path.Combine(diFromDir.FullName, BACKUP_FOLDERNAME))) {
        //copy the cv analysis to the seconday folder
        DirectoryInfo diToDir = new DirectoryInfo(Path.Combine(diFromDir.FullName, BACKUP_FOLDERNAME));
        FileInfo[] arrFiles = diFromDir.GetFiles();
        FileInfo currFile = null;

        //add files that we don't want to backup with the analysis
        strExemptNames = GetExemptNames();
        strExemptExtensions = GetExemptExtensions();

        currFile = null;
        try {
          foreach (FileInfo currFile_loopVariable in arrFiles) {
            currFile = currFile_loopVariable;
            if (!strExemptNames.Contains(currFile.Name.ToLower()) && !strExemptExtensions.Contains(Path.GetExtension(currFile.Name.ToLower()))) {
              currFile.CopyTo(Path.Combine(diToDir.FullName, currFile.Name), true);
            }
          }
        } catch (Exception ex) {
          if (currFile != null) {
            throw new CVApplicationException("Could not create backup for file: " + currFile.FullName, ex, ecv_ErrorLevel.Fatal);
          } else {
            throw new CVApplicationException("Could not create backup for file: " + "<unknown file>", ex, ecv_ErrorLevel.Fatal);
          }
        }

        //one last thing, if we have a file gdb we need to backup that too.
        string sGDBFrom;
        string sGDBTo;

        sGDBFrom = Path.Combine(diFromDir.FullName, "CVAnalysis.gdb");
        sGDBTo = Path.Combine(diToDir.FullName, "CVAnalysis.gdb");
        if (Directory.Exists(sGDBFrom)) {
          try {
            // Deleting the old copy first keeps files removed from the source out of the backup;
            // if the delete fails, CopyDir overwrites the files instead.
            if (Directory.Exists(sGDBTo)) {
              Directory.Delete(sGDBTo, true);
            }
          } catch (Exception) {
          }
          if (!Directory.Exists(sGDBTo)) {
            Directory.CreateDirectory(sGDBTo);
          }

          try {
            CopyDir(sGDBFrom, sGDBTo);
          } catch (Exception ex) {
            throw new CVApplicationException("Could not backup the file geodatabase folder.", ex, ecv_ErrorLevel.Fatal);
          }          
        }
      }

      foreach (DirectoryInfo diSubDir in diFromDir.GetDirectories()) {
        CreateBackup(diSubDir.FullName);
      }
    }

    /// <summary>
    /// Deletes working files missing from the backup, except exempt names, then copies backed-up
    /// files back, leaving the working CVAnalysis.mxd untouched.
    /// </summary>
    public static void Rollback(string sAnalysisPath) {
      ArrayList strExemptNames = null;

      string BACKUP_FOLDERNAME = "~Backup";
      // get from path
      DirectoryInfo diFromDir = new DirectoryInfo(sAnalysisPath);
      
      DirectoryInfo[] dirBackups = diFromDir.GetDirectories(BACKUP_FOLDERNAME);
      if (dirBackups.Length > 0) {
        // There should only be a single backup at this point... just pick the first
        DirectoryInfo diBackupDir = (DirectoryInfo)dirBackups.GetValue(0);

        //Remove files from the working directory that are not in the backup directory
        FileInfo[] arrFromFiles = diFromDir.GetFiles();
        FileInfo currFile = null;

        //add files that we knew we didn't back up with the analysis, but don't remove
        strExemptNames = GetExemptNames();

        //remove any file that was not backed up in the ~backup folder
        foreach (FileInfo currFile_loopVariable in arrFromFiles) {
          currFile = currFile_loopVariable;
          if (!File.Exists(Path.Combine(diBackupDir.FullName, currFile.Name)) && !strExemptNames.Contains(currFile.Name.ToLower())) {
            currFile.Delete();
          }
        }

        //copy all back up files into the working directory, and overwrite with the most recent files
        arrFromFiles = diBackupDir.GetFiles();
        try {
          foreach (FileInfo currFile_loopVariable in arrFromFiles) {
            currFile = currFile_loopVariable;
            // Case-sensitive comparison, unlike the lowercased exempt-name checks.
            if (currFile.Name != "CVAnalysis.mxd") {
              currFile.CopyTo(Path.Combine(diFromDir.FullName, currFile.Name), true);
            }
          }
        } catch (Exception ex) {
          throw new CVApplicationException("Could not rollback changes to: " + currFile.FullName, ex, ecv_ErrorLevel.Fatal);
        }

        //this should take care of folders for virtual file geodatabases and folders in a standard file system
        // of course we should ignore the ~backup directory
        string sBackupPath;
        // Only subfolders that still exist in the working folder are restored; the geodatabase is
        // deleted first so files created after the backup do not remain.
        foreach (DirectoryInfo dirSubDir in diBackupDir.GetDirectories()) {
          sBackupPath = Path.Combine(diFromDir.FullName, dirSubDir.Name);
          if (Directory.Exists(sBackupPath)) {
            if (dirSubDir.Name == "CVAnalysis.gdb") {
              try {
                Directory.Delete(sBackupPath, true);
              } catch (Exception) {
              }

            }
            CopyDir(dirSubDir.FullName, sBackupPath);
          }
        }
      }

      foreach (DirectoryInfo diSubDir in diFromDir.GetDirectories()) {
        Rollback(diSubDir.FullName);
      }
    }

    public static void CopyDir(string sFromPath, string sToPath) {
      
      CopyDir(sFromPath, sToPath, false);
    }

    /// <summary>
    /// Files ending in ".lock" are always skipped; with ignoreLogs, files matching
    /// CVAnalysisLog*.xml are skipped too. Target folders are created as needed and existing files
    /// are overwritten.
    /// </summary>
    public static void CopyDir(string sFromPath, string sToPath, bool ignoreLogs) {
			// this is an overload of CopyDir to optionally exclude
			// log files.  This also frees us from wanting to remove
			// excludes from the other signature of CopyDir()

      List<string> exemptExtensions = new List<string>();
      string logName = "";

      exemptExtensions.Add(".lock");

      DirectoryInfo diFromDir = new DirectoryInfo(sFromPath);
      DirectoryInfo diToDir = new DirectoryInfo(sToPath);

      if (!diFromDir.Exists) {
        throw new CVApplicationException("From directory does not exist: " + sFromPath, ecv_ErrorLevel.Critical);
      }

      if (!diToDir.Exists) {
        diToDir = Directory.CreateDirectory(sToPath);
      }

      try {
        FileInfo[] arrFiles = diFromDir.GetFiles();
        List<string> arrLogs = new List<string>();

        if (ignoreLogs) {
          // get the log name parts
          logName = Path.GetFileNameWithoutExtension("CVAnalysisLog.xml");
          logName = logName + "*" + Path.GetExtension("CVAnalysisLog.xml");
          // get all files that match the CVAnalysisLog.xml == CVAnalysisLogXXX.xml
          arrLogs = diFromDir.GetFiles(logName).Select(f => f.FullName).ToList();
        }

        FileInfo currFile = null;
        try {
          foreach (FileInfo currFile_loopVariable in arrFiles) {
            currFile = currFile_loopVariable;
            if (!exemptExtensions.Contains(currFile.Extension) && !arrLogs.Contains(currFile.FullName, System.StringComparer.OrdinalIgnoreCase)) {
              currFile.CopyTo(Path.Combine(diToDir.FullName, currFile.Name), true);
            }
          }
        } catch (Exception ex) {
          throw new CVApplicationException("Could not copy file: " + currFile.FullName, ex, ecv_ErrorLevel.Fatal);
        }
        //now handle sub directories recursively
        DirectoryInfo[] subDirs = diFromDir.GetDirectories();
        DirectoryInfo newDirinfo = null;
        foreach (DirectoryInfo currSubDir in subDirs) {
          newDirinfo = diToDir.CreateSubdirectory(currSubDir.Name);
          CopyDir(currSubDir.FullName, newDirinfo.FullName, ignoreLogs);
        }
      } catch (Exception ex) {
        // Any failure, including the per-file exception thrown just above, is wrapped again as a
        // fatal error for this directory, so nested copies stack these wrappers.
        throw new CVApplicationException("Could not copy directory to new path: " + sToPath, ex, ecv_ErrorLevel.Fatal);
      }
    }
  }//end class
}//end namespace
