/*
 * Starts ArcMap with a custom startup dialog by briefly rewriting ArcMap's registry settings and
 * putting the earlier values back afterwards. It picks the first release in the list whose install
 * key has an InstallDir value and fills that release into every settings path. It sets a per-user
 * StartingUp flag, saves and then overwrites the StartupProgID, ShowStartup and AddDataOnStartup
 * values, and launches bin\ArcMap.exe. It then polls until the process responds and StartingUp has
 * been set back to 0, and only after that restores the saved values.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Diagnostics;
using Microsoft.Win32;
using System.Collections.Generic;

namespace Start360
{
    static class Start360
    {
        [STAThread]
        static void Main()
        {
            RegistryKey installKey = null; //ESRI Installkey
            RegistryKey cv360Key = null; //CV Welcome to 360 registry key
            RegistryKey esriGshKey1 = null; // ESRI Getting Started Progid
            RegistryKey esriGshKey2 = null; // ESRI Getting Started Show Startup setting
            RegistryKey esriGshKey3 = null; // ESRI Getting Started Add Data setting
            string installDir;
            string startupProgId = "Map.Start";
            int waitCount = 0;
            int gshSetting = 0;
            int addDataOnStartupSetting = 0;
            Process esriProcess;
            bool showStartup = false;
            bool isChanged = false;
            bool showErrors = true;

            List<string> arcMapReleases = new List<string>();
            arcMapReleases.Add("10.5");
            arcMapReleases.Add("10.6");
            arcMapReleases.Add("10.7");
            arcMapReleases.Add("10.8");

            string esriGshPath = @"SOFTWARE\ESRI\Desktop{0}\ArcMap\Settings";
            string arcMapKey1 = @"SOFTWARE\ESRI\Desktop{0}";
            string EsriGshAdd = @"SOFTWARE\ESRI\Desktop{0}\ArcMap\Settings\GettingStarted";
            // An 8-byte pointer means a 64-bit process, so the machine-wide paths go through
            // Wow6432Node; EsriGshAdd is opened under CurrentUser and keeps its path.
            if (IntPtr.Size == 8)
            {
                esriGshPath = @"SOFTWARE\Wow6432Node\ESRI\Desktop{0}\ArcMap\Settings";
                arcMapKey1 =  @"SOFTWARE\Wow6432Node\ESRI\Desktop{0}";
            }
            // Release 10.5 is the fallback when no listed release has InstallDir. The list is
            // searched in order: if only 10.7 has the value, release is "10.7" and esriGshPath
            // becomes ...Desktop10.7\ArcMap\Settings.
            string release = arcMapReleases[0];
            string regKey;
            object releaseInstallDir;
            foreach (var r in arcMapReleases)
            {
                regKey = string.Format(arcMapKey1, r);
                installKey = Registry.LocalMachine.OpenSubKey(regKey);
                if (!(installKey == null))
                { 
                    releaseInstallDir = installKey.GetValue("InstallDir");
                    if (releaseInstallDir != null)
                    {
                        release = r;
                        installKey.Close();
                        break;
                    }
                    else
                    { 
                        installKey.Close();
                    }
                }
                
            }

            esriGshPath = string.Format(esriGshPath, release);
            arcMapKey1 = string.Format(arcMapKey1, release);
            EsriGshAdd = string.Format(EsriGshAdd, release);

            string scenario360Path = @"SOFTWARE\RenmeLix\Scenario 360";
            if (IntPtr.Size == 8)
            {
                scenario360Path = @"SOFTWARE\Wow6432Node\RenmeLix\Scenario 360";
            }
            string userScenario360Path = @"SOFTWARE\RenmeLix\Scenario 360";
            try
            {
                // CreateSubKey makes the per-user RenmeLix key if it is missing. Any failure
                // here ends the launch before the ArcMap settings are touched.
                cv360Key = Registry.CurrentUser.CreateSubKey(userScenario360Path);

                object showStartupError = cv360Key.GetValue("ShowStartupError");
                // Only a stored 0 hides the permissions message; a missing value or any other
                // number leaves showErrors true.
                if (showStartupError != null && Convert.ToInt32(showStartupError) == 0)
                {
                    showErrors = false;
                }

                // The wait loop polls this flag and keeps waiting until it reads 0.
                cv360Key.SetValue("StartingUp", 1);
                showStartup = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message.ToString(), "Start Scenario 360", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            try
            {
                // The current values are read before anything is written, so they can be restored.
                // Any failure (a null key, denied access) lands in the catch with isChanged still
                // false.
                esriGshKey1 = Registry.LocalMachine.OpenSubKey(esriGshPath, true);
                startupProgId = Convert.ToString(esriGshKey1.GetValue("StartupProgID"));
                esriGshKey2 = Registry.LocalMachine.OpenSubKey(esriGshPath, true);
                // A missing ShowStartup or AddDataOnStartup value is saved as 1.
                gshSetting = Convert.ToInt32(esriGshKey2.GetValue("ShowStartup", 1));
                Registry.LocalMachine.OpenSubKey(scenario360Path);
                esriGshKey3 = Registry.CurrentUser.OpenSubKey(EsriGshAdd, true);
                addDataOnStartupSetting = Convert.ToInt32(esriGshKey3.GetValue("AddDataOnStartup", 1));

                esriGshKey1.SetValue("StartupProgID", "RenmeLix.MxExtension.WelcomeToCV");
                esriGshKey2.SetValue("ShowStartup", 1);
                esriGshKey3.SetValue("AddDataOnStartup", 1);

                isChanged = true;

            }
            catch (Exception ex)
            {
                if (showErrors)
                {
                    string msg = "You do not have permissions to dynamically set the\n" +
                        "ArcMap Startup Dialog progId. Please contact your\n" +
                        "system admin if you'd like to permanently set the \n" +
                        "CV Welcome Dialog as the ArcMap startup dialog.\n\n" +
                        "Do you want to see this message again?";

                    // Answering No stores ShowStartupError = 0, so later runs skip this message.
                    if (MessageBox.Show(msg, "Start Scenario 360", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.No)
                    {
                        try
                        {
                            if (cv360Key != null)
                            {
                                cv360Key.SetValue("ShowStartupError", 0);
                            }
                        }
                        catch { }
                    }

                }

                // Reopens the settings key without write access if the writable open gave no key.
                if (esriGshKey1 == null)
                { 
                    esriGshKey1 = Registry.LocalMachine.OpenSubKey(esriGshPath);
                }
            }

            try
            {
                // With InstallDir "D:\ArcGIS\Desktop10.7\", the target becomes
                // "D:\ArcGIS\Desktop10.7\bin\ArcMap.exe".
                installKey = Registry.LocalMachine.OpenSubKey(arcMapKey1);
                installDir = Convert.ToString(installKey.GetValue("InstallDir"));
                installDir = Path.Combine(installDir, "bin");
                installDir = Path.Combine(installDir, "ArcMap.exe");

                esriProcess = Process.Start(installDir);

            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to start ArcMap", "Start Scenario 360", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // When the launch fails, the saved values are written back, any error is ignored,
                // and the program exits. Keys that failed to open make these writes throw, and the
                // empty catch absorbs that.
                try
                {
                    esriGshKey2.SetValue("ShowStartup", gshSetting);
                    esriGshKey1.SetValue("StartupProgID", startupProgId);
                    esriGshKey3.SetValue("AddDataOnStartup", addDataOnStartupSetting);
                }
                catch (Exception exx) { }
                return;
            }




            try
            {
                waitCount = 0;
                // The loop keeps going while ArcMap is not responding or StartingUp has not yet
                // read 0. It stops after at most 10 sleeps of 10 s, about 100 s. For example, if
                // StartingUp is 0 and the process responds by the third check, the loop ends at
                // waitCount 3, after about 30 s.
                while ((!esriProcess.Responding || showStartup) && waitCount < 10)
                {
                    System.Threading.Thread.Sleep(10000);
                    // A missing StartingUp value reads as 1, so the wait goes on.
                    if (showStartup && Convert.ToInt32(cv360Key.GetValue("StartingUp", 1)) == 0)
                    {
                        showStartup = false;
                    }
                    waitCount++;
                }
            }
            catch (Exception ex) { }

            // The values are restored only when all three overwrites succeeded.
            if (isChanged)
            {
                try
                {
                    esriGshKey2.SetValue("ShowStartup", gshSetting);
                    esriGshKey1.SetValue("StartupProgID", startupProgId);
                    esriGshKey3.SetValue("AddDataOnStartup", addDataOnStartupSetting);
                }
                catch (Exception exx) { }
            }
        }
    }
}
