/*
 * Publishes the active analysis as a .psc archive from an ArcMap command. OnClick asks for a
 * target file, switches the thread to an invariant number format, strips the class extension from
 * every dynamic layer, runs Publish and then puts the extension back. Publish drives ArcMap's
 * Publisher in stages: it writes a .pmf map into a unique temp folder under temporarily overridden
 * PMF settings, packages the map's data beside it, adds the analysis info file and the chosen
 * reports, copies the result to a second temp folder and zips that copy into the target. Enabled
 * gates the command on the publishing tool's status and on the Publisher extension being switched
 * on.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Windows.Forms;

using System.Globalization;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Publisher;
using ESRI.ArcGIS.PublisherUI;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;

namespace RenmeLix.Publish
{
    /// <summary>
    /// Command that publishes the active analysis to a .psc file.
    /// </summary>
    [ComVisible(true)]
    [Guid("A1B475BE-9F85-4023-8BCF-D0C690DAE64C")]
    [ProgId("RenmeLix.Publish.PublishCmd")]
    public class PublishCommand : BaseCommand
    {
        #region COM Registration Function(s)
        [ComRegisterFunction()]
        static void ComRegister(string regKey)
        {
            // Registers the class in ArcMap's commands component category when the assembly is
            // registered for COM.
            MxCommands.Register(regKey);
        }

        [ComUnregisterFunction()]
        static void ComUnregister(string regKey)
        {
			// Removes the class from that category when the assembly is unregistered.
			MxCommands.Unregister(regKey);
        }
        #endregion

        #region C.Ctor

        /// <summary>
        /// Must stay equal to the Guid attribute on the class, which is what COM registration uses.
        /// </summary>
        public const string ClassId = "A1B475BE-9F85-4023-8BCF-D0C690DAE64C";
        public const string ProgId = "RenmeLix.Publish.PublishCmd";

        /// <summary>
        /// GDI bitmap handle made once in the constructor and handed to ArcMap through Bitmap.
        /// </summary>
        private IntPtr _hBitmap;

        public PublishCommand()
            : base("PublishAnalysisCmd", "Publish Analysis")
		{
            _sToolTip = "Publish Analysis";

            ResourceLoader resources = new ResourceLoader(
                System.Reflection.Assembly.GetExecutingAssembly(),
                "RenmeLix.Publish.Resources");

			// The icon is read from this assembly's resources, and its GDI handle is taken once
			// here.
			_Bitmap = resources.LoadBitmap("Publish-16.gif");
            _hBitmap = _Bitmap.GetHbitmap();

            _iHelpContextId = 539;
        }

        #endregion



		#region ICommand Members

        public override void OnClick()
        {
            ICVApplication app = (ICVApplication)this.FindMxExtension("RenmeLix.MxExtension.MxExtension");
            ICVAnalysis analysis = app.ActiveAnalysis;

            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = "Published Analysis (.psc)|*.psc";
            dlg.Title = "Publish Analysis";
            // The active analysis supplies the dialog's default folder and name, e.g. Path C:\Work
            // and Name Site give C:\Work\Site.psc.
            dlg.FileName = Path.Combine(analysis.Path, analysis.Name + ".psc");
            dlg.InitialDirectory = analysis.Path;
            if (dlg.ShowDialog(AppWindow) == DialogResult.OK)
            {
                // Kept so the finally block can put the user's culture back whatever happens.
                CultureInfo oldCI = System.Globalization.CultureInfo.CurrentCulture;
                try
                {
                    // Work around for culture settings
                    // Make sure the culture is set before parsing or writing the xml file.
                    CultureInfo ci = new CultureInfo(oldCI.Name);
                    // Keeps the user's culture for everything but numbers, so decimals written to
                    // or read from XML use a point, e.g. 1.5 rather than the 1,5 a German culture
                    // would give.
                    ci.NumberFormat = CultureInfo.InvariantCulture.NumberFormat;
                    System.Threading.Thread.CurrentThread.CurrentCulture = ci;

                    Cursor.Current = Cursors.WaitCursor;

                    // The dynamic layers' classes lose their class extension for the length of
                    // Publish. Publish returns normally when it exits early, so the re-add below
                    // still runs in that case too.
                    this.RemoveClassExtension(analysis);
                    this.Publish(analysis, dlg.FileName);
                    this.AddClassExtension(analysis);

                    Cursor.Current = Cursors.Default;
                }
                catch (Exception ex)
                {
                    // On failure the extension is put back here as well; Publish's own catch has
                    // already re-added it before rethrowing, so AddClassExtension runs twice on
                    // this path.
                    Cursor.Current = Cursors.Default;
                    System.Windows.Forms.MessageBox.Show(AppWindow, "An error occurred while publishing the analysis: " + ex.Message,
                        "Publish Analysis", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    this.AddClassExtension(analysis);
                }
                finally
                {
                    // Runs on success and failure alike, so the invariant number format never
                    // outlives this click.
                    System.Threading.Thread.CurrentThread.CurrentCulture = oldCI;
                }
            }
        }

		/// <summary>
		/// Process all the dynamic geometry layers and remove the class extension.
		/// </summary>
		/// <param name="analysis"></param>
		private void RemoveClassExtension(ICVAnalysis analysis)
		{
			// Set the analysis events off while we do this
			RenmeLix.Analysis.ecv_DocumentEvents events = analysis.ActiveDocumentEvents;
			// Document events are muted so the schema changes below do not reach the analysis's
			// event handling; the saved mask is put back after the loop.
			analysis.ActiveDocumentEvents = RenmeLix.Analysis.ecv_DocumentEvents.None;

			//
			// Process all the dynamic layers in the analysis
            //
			foreach (ICVLayer obj in analysis.Layers.DynamicLayers)
			{
				// 'as' yields null for a class that is not an IObjectClass, and the ISchemaLock
				// cast then yields null too. The lock steps are skipped, and the schema edit call
				// fails into the catch below.
				IObjectClass objClass = RenmeLix.Analysis.ArcHelper.GetArcClassFromLayer(obj) as IObjectClass;
                ISchemaLock schemaLock = (ISchemaLock)objClass;
				
				try
				{
                    if (schemaLock != null)
                    {
                        // ArcObjects grants an exclusive schema lock only when no one else holds a
                        // shared lock on the class; if it is refused, the exception is reported
                        // below.
                        schemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
                    }
                    IClassSchemaEdit classEdit = (IClassSchemaEdit)objClass;
                    // A null UID and a null property set clear the class extension.
                    classEdit.AlterClassExtensionCLSID((UID)null, (IPropertySet)null);
				}
				catch(Exception ex)
				{
					// Errors are reported per layer, and the loop goes on with the next layer.
					MessageBox.Show(AppWindow, "Error trying to remove Scenario 360 class extension." + ex.Message, "Publish Analysis");
				}
				finally
				{
                    if (schemaLock != null)
                    {
                        // The lock drops back to shared whether or not the change worked.
                        schemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
                    }
                    objClass = null;
                    schemaLock = null;
                }
			}
			analysis.ActiveDocumentEvents = events;
		}

		/// <summary>
		/// Process all the dynamic geometry layers and add the class extension.
		/// </summary>
		/// <param name="analysis"></param>
		private void AddClassExtension(ICVAnalysis analysis)
		{
			RenmeLix.Analysis.ecv_DocumentEvents events = analysis.ActiveDocumentEvents;
			// Same event muting as in RemoveClassExtension, restored after the loop.
			analysis.ActiveDocumentEvents = RenmeLix.Analysis.ecv_DocumentEvents.None;

			// Set the UID once, so that we don't have to create it for
            // every objectclass/feature class
			UID uid = new UIDClass();
			// One UID instance is reused for every class in the loop.
			uid.Value = "{DA1DCB47-485C-48cd-A6B0-B6A6C115031C}";

			foreach (ICVLayer obj in analysis.Layers.DynamicLayers)
			{
                IObjectClass objClass = RenmeLix.Analysis.ArcHelper.GetArcClassFromLayer(obj) as IObjectClass;
                ISchemaLock schemaLock = (ISchemaLock)objClass;
				try
				{
                    if (schemaLock != null)
                    {
                        schemaLock.ChangeSchemaLock(esriSchemaLock.esriExclusiveSchemaLock);
                    }
                    IClassSchemaEdit classEdit = (IClassSchemaEdit)objClass;
					// Sets the class extension with no extension properties, under the exclusive
					// lock taken above.
					classEdit.AlterClassExtensionCLSID(uid, null);
				}
				catch(Exception ex)
				{
					// As with removal, a failure on one layer is shown, and the remaining layers
					// are still processed.
					MessageBox.Show(AppWindow, "Error trying to set Scenario 360 class extension on Dynamic Layer." + ex.Message, "Publish Analysis");
				}
				finally
				{
                    if (schemaLock != null)
                    {
                        schemaLock.ChangeSchemaLock(esriSchemaLock.esriSharedSchemaLock);
                    }
                    objClass = null;
                    schemaLock = null;
				}

			}
			analysis.ActiveDocumentEvents = events;
		}

		private void Publish(ICVAnalysis analysis, string filename)
		{
            // Restored before the temp folder is deleted, so that folder is not held as the
            // process's working directory.
            string origDir = Directory.GetCurrentDirectory();

            ICVApplication app = this.FindMxExtension("RenmeLix.MxExtension.MxExtension") as ICVApplication;

            // Missing extension or analysis shows a message and returns without throwing, so
            // OnClick treats it as a normal finish.
            if (app == null || app.ActiveAnalysis == null)
            {
                System.Windows.Forms.MessageBox.Show(AppWindow, "Scenario 360 is not loaded.", "Publish Analysis");
                return;
            }

            // The parameter is replaced by whatever analysis is active now.
            analysis = app.ActiveAnalysis;
			// Only a tool whose Status is Enabled lets publishing go on; a missing tool or any
			// other status stops here.
			PublishTool publishTool = PublishTool.GetPublishTool(analysis);

			// Early out if it's the wrong status.
			if (publishTool == null || publishTool.Status != ecv_DecisionToolStatus.Enabled)
			{
				MessageBox.Show(AppWindow, "The Analysis Publisher tool is not available.", "Publish Analysis");
				return;
			}

			try
			{
				// The range 0 to 4 matches the four Increment calls on the successful path; a
				// packaging failure stops after two.
				ProgressBar.ShowProgressBar("Publish Analysis", string.Format("Publishing Analysis to {0}", filename), 0, 4, false, false);
				ProgressBar.Instance.Increment("Publishing map...");

                // Temp folder used to work on pmf data and reports.
                string tempFolder = this.GetTempFolder("publish");

				// First publish the map into the temp folder
				string pmf = Path.Combine(tempFolder, analysis.Name + ".pmf");

                // Lock the data source that is currently the template analysis database
                // so that a separate copy gets unpacked for the published analysis database.
                IMxDocument mxdoc = (IMxDocument)this.Application.Document;
                IPMF publisher = (IPMF)RenmeLix.Analysis.ArcHelper.FindMxExtension(this.Application, "esriPublisherUI.Publisher");
                // PMFSettings is the Publisher's own settings set, so the overrides below change
                // the user's settings until they are restored after PMFPublish.
                IPropertySet propertySet = publisher.PMFSettings;

                //
                // Save off the defaultPMFSettings so we can restore the user's settings
                //
                object names = null;
                object values = null;
                // Snapshot of every property name and value, later passed back to SetProperties.
                propertySet.GetAllProperties(out names, out values);

                // Set these properties
                propertySet.SetProperty("PageLayout", mxdoc.PageLayout);
                // The overrides embed the page layout and active view, clear the password, turn on
                // the viewer tools and data packaging, and let the file open outside ArcReader
                // only.
                propertySet.SetProperty("DefaultView", mxdoc.ActiveView);
                propertySet.SetProperty("Layer Control", esriAPELayerControlType.esriAPELayerControlTypeArcMap);
                propertySet.SetProperty("Password", "");
                propertySet.SetProperty("SaveSecurePasswords", false);
                propertySet.SetProperty("Default View Type", esriAPEViewType.esriAPEViewTypeAuto);
                propertySet.SetProperty("ExportMap", true);
                propertySet.SetProperty("Find", true);
                propertySet.SetProperty("Identify", true);
                propertySet.SetProperty("Hyperlink", true);
                propertySet.SetProperty("Print", true);
                propertySet.SetProperty("ChangeLayerVisibility", true);
                propertySet.SetProperty("ViewTableOfContents", true);
                propertySet.SetProperty("CopyMap", true);
                propertySet.SetProperty("Measure", true);
                propertySet.SetProperty("DataPackaging", true);
                propertySet.SetProperty("OpenOnlyInArcReader", false);
                propertySet.SetProperty("InternalObjectAccess", true);

                // Writes the map to tempFolder\<Name>.pmf, the file the packager reads next.
                publisher.PMFPublish(pmf);

                // Restore User's PMF settings
                publisher.PMFSettings.SetProperties(names, values);
                
				// Frees the COM reference to the Publisher extension right after its settings are
				// restored.
				System.Runtime.InteropServices.Marshal.ReleaseComObject(publisher);

				ProgressBar.Instance.Increment("Packaging data...");


                // The packager settings convert vector data to a geodatabase, store rasters as
                // geodatabase rasters, clip vectors by geography, leave rasters unclipped, and put
                // the output in tempFolder beside the .pmf.
                IPMFPackage packager = new PackagerEngineClass();
				IPropertySet packagerSettings = packager.GetDefaultPackagerSettings();
                packagerSettings.SetProperty("Vector Type", esriAPEVectorType.esriAPEVectorTypeConvertToGDB);
                packagerSettings.SetProperty("Raster Type", esriAPERasterType.esriAPERasterTypeGdbRaster);
                packagerSettings.SetProperty("Vector Clip Type",esriAPEVectorClipType.esriAPEVectorClipTypeGeography);
                packagerSettings.SetProperty("Raster Clip Type", esriAPERasterClipType.esriAPERasterClipTypeNone);
                packagerSettings.SetProperty("Include Only Data Layers", false);
                packagerSettings.SetProperty("Package Directory", tempFolder);

                IStringArray pmfArray = new StrArrayClass();
                pmfArray.Add(pmf);
				bool success = true;

				ITrackCancel cancel = new CancelTrackerClass();
				try
				{ 
					// Packages the data of every map listed in pmfArray, here the single .pmf just
					// written.
					packager.Package(packagerSettings, cancel, pmfArray);
				}
				catch(Exception ex)
				{
					// ArcMap reported a problem with packaging one or more of the 
					// layers or tables in the analysis.  This was often because
					// ArcObjects didn't know how to handle a given datasource.  
					// Publishing has to be canceled.
					success = false;

					// The error is shown and not thrown, so Publish returns normally, writes no
					// .psc, and still cleans up its temp folders.
					CVError.ShowError(AppWindow,
						"There was an error packaging the data.  Check that all data in the map can be packed by ArcMap's Publisher extension.  Your analysis could not be published.",
						ex);

				}
				// Released on both the success and failure paths.
				System.Runtime.InteropServices.Marshal.ReleaseComObject(packager);
				packager = null;

				// The File.Copy below overwrites any existing file and needs a pmf subfolder to
				// exist already in tempFolder.
				if (success)
				{
					// Copy the CVAnalysisInfo file that was saved in the analysis directory
					File.Copy(Path.Combine(analysis.Path, "CVAnalysisInfo.xml"), Path.Combine(tempFolder, "pmf\\CVAnalysisInfo.xml"), true);

					// Since we don't want the .pmf file in our published analysis
					File.Delete(pmf);

					// Give time to delete the pmf file
					System.Threading.Thread.Sleep(0);
					// Sleep(0) yields the thread, and DoEvents pumps pending window messages
					// before the next step.
					System.Windows.Forms.Application.DoEvents();

					// Export the reports
					ProgressBar.Instance.Increment("Copying reports...");
					// Reports are copied only when the tool's settings ask for them.
					if (publishTool.ExportReports)
					{
						this.PublishReports(tempFolder, publishTool);
					}

                    // Create temp folder for the resulting .psc
                    string copyFolder = this.GetTempFolder("publish");
                    // GetTempFolder picks a different name here because the first folder exists.
                    // Copying skips .lock files, and the zip is built from this copy, not from
                    // tempFolder.
                    this.CopyRecursive(tempFolder, copyFolder);                    

					// Create the zip file.
					ProgressBar.Instance.Increment("Creating published analysis...");
					FastZip zipper = new FastZip();
					// Empty folders from the package are kept as entries in the archive.
					zipper.CreateEmptyDirectories = true;
					// The third argument makes the zip recurse into every subfolder of copyFolder.
					zipper.CreateZip(filename, copyFolder, true, @"");

					// Give time to close the zip file
					System.Threading.Thread.Sleep(0);
					System.Windows.Forms.Application.DoEvents();

					// Cleanup temporary files.
					try
					{
						// A failed delete of the copy is ignored; the .psc already exists.
						Directory.Delete(copyFolder, true);
					}
					catch {}
                }

                // All done, we can unlock the data source (packaging currently has the analysis open)
				try
				{
					// Releasing the document reference and forcing a collection let leftover COM
					// wrappers go, so the data the packaging opened can be let go before the temp
					// folder is removed.
					System.Runtime.InteropServices.Marshal.ReleaseComObject(mxdoc);
					System.GC.Collect();
				}
				catch {}

				try
				{
                    // Delete failures are swallowed; a leftover folder only makes the next
                    // GetTempFolder call pick another name.
                    Directory.SetCurrentDirectory(origDir);
                    Directory.Delete(tempFolder, true);
                }
				catch {}
			}
			catch
			{
				// Any error in publishing ends here. The class extension is put back and the error
				// is passed on to the caller.
				this.AddClassExtension(analysis);
				// Rethrows with the original stack, and OnClick's catch shows the message.
				throw;
			}
			finally
			{
				// Runs on every exit from the try, including a packaging failure.
				ProgressBar.HideIfOpen();
			}
		}

        /// <summary>
        /// Copies the report's directory into the destination.
        /// </summary>
        /// <param name="destParentFolder"></param>
        /// <param name="tool"></param>
		private void PublishReports(string destParentFolder, PublishTool tool)
		{
			// Paths come from the tool's own analysis, not from the caller's.
			ICVAnalysis analysis = tool.Analysis;

            // Set a reference we'll use to test for the existence of the folders.
			string reportSrcPath, reportDestPath, destFolder;
			// Reports is optional; without it, the analysis info file is not rewritten either.
			string src = Path.Combine(analysis.Path, "Reports");
            if (Directory.Exists(src))
            {
                destFolder = Path.Combine(destParentFolder, "Reports");
                if (!Directory.Exists(destFolder))
                {
                    Directory.CreateDirectory(destFolder);
                }

                // ExportAllReports copies the whole Reports tree and leaves the info file as
                // copied.
                if (tool.ExportAllReports)
                {
                    this.CopyRecursive(src, destFolder);
                }
                else
                {
                    // Remove all the reports and add back in the specified ones
                    XMLAnalysisWriter analysisWriter = new XMLAnalysisWriter();
                    // Works on the copy of CVAnalysisInfo.xml that Publish placed in the package's
                    // pmf folder, so it must run after that copy. The reports node is updated with
                    // null before the selected reports are copied.
                    analysisWriter.LoadXML(Path.Combine(destParentFolder, "pmf\\CVAnalysisInfo.xml"));
                    analysisWriter.UpdateXMLReportsNode(null);
                    analysisWriter.WriteXML(Path.Combine(destParentFolder, "pmf\\CVAnalysisInfo.xml"));

                    // Each entry names a subfolder of Reports; missing ones are skipped, and a
                    // copy error is shown without stopping the loop.
                    foreach (string report in tool.ExportedReports)
                    {
                        reportSrcPath = Path.Combine(src, report);
                        reportDestPath = Path.Combine(destFolder, report);

                        if (!Directory.Exists(reportSrcPath))
                        {
                            continue;
                        }
                        try
                        {
                            if (!Directory.Exists(reportDestPath))
                            {
                                Directory.CreateDirectory(reportDestPath);
                            }
                            this.CopyRecursive(reportSrcPath, reportDestPath);
                        }
                        catch (Exception ex)
                        {
                            MessageBox.Show(AppWindow,
                                string.Format("Unable to copy the report '{0}': {1}", report, ex.Message),
                                "Publish Analysis",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Stop);
                        }
                    }
                }
            }

            // Now do the same for WebShots
			src = Path.Combine(analysis.Path, "WebShots");
			// WebShots follows the Reports rules, also keyed on ExportAllReports, but takes its
			// list from ExportedWebshots and touches no XML.
			if (System.IO.Directory.Exists(src))
			{
                destFolder = Path.Combine(destParentFolder, "WebShots");
                if (!Directory.Exists(destFolder))
                {
                    Directory.CreateDirectory(destFolder);
                }

				if (tool.ExportAllReports)
				{
                    this.CopyRecursive(src, destFolder);
				}
				else
				{
					foreach (string report in tool.ExportedWebshots)
					{
						reportSrcPath = Path.Combine(src, report);
						reportDestPath = Path.Combine(destFolder, report);

						if (!Directory.Exists(reportSrcPath))
						{
							continue;
						}
						try
						{
							if (!Directory.Exists(reportDestPath))
							{
								Directory.CreateDirectory(reportDestPath);
							}
							this.CopyRecursive(reportSrcPath, reportDestPath);
						}
						catch (Exception ex)
						{
							MessageBox.Show(AppWindow,
								string.Format("Unable to copy the report '{0}': {1}", report, ex.Message),
								"Publish Analysis",
								MessageBoxButtons.OK,
								MessageBoxIcon.Stop);
						}
					}
				}
			}
        }

        private string GetTempFolder(string name)
        {
            // Folders are always created under the user's system temp path.
            string tempFolder = Path.GetTempPath();

            // Keeps changing the name with PubUtil.AppendNumber until no folder of that name
            // exists.
            while (Directory.Exists(Path.Combine(tempFolder, name)))
            {
                // Need to make the folder name unique by appending 1, 2, 3, ...
                name = PubUtil.AppendNumber(name);
            }
            tempFolder = Path.Combine(tempFolder, name);
            // Creating the folder at once means a later call sees the name as taken and picks
            // another.
            Directory.CreateDirectory(tempFolder);
            return tempFolder;
        }

        /// <summary>
        /// Uses recursion to copy all the stuff in a folder (including sub folders).
        /// </summary>
        /// <param name="sourceFolder">folder to copy</param>
        /// <param name="destFolder">parent destination folder that will recieve the source folder and all of it's children</param>
		private void CopyRecursive(string sourceFolder, string destFolder)
		{
			// Copies the contents of sourceFolder into destFolder, not the folder itself,
			// overwriting same-named files. The compare is case-sensitive, so only an exact
			// ".lock" extension is skipped.
			DirectoryInfo info = new DirectoryInfo(sourceFolder);
            foreach (System.IO.FileInfo fi in info.GetFiles())
			{
				if (String.Compare(fi.Extension, ".lock") !=0 )
				{
                    // Have occured during certain data copying operations.  Don't need to copy these.                    
					fi.CopyTo(Path.Combine(destFolder, fi.Name), true);
				}
			}

			string destPath;
			foreach (DirectoryInfo di in info.GetDirectories())
			{
				// Create the folder
				destPath = Path.Combine(destFolder, di.Name);
				// CreateDirectory does nothing when the folder already exists, so copying over an
				// earlier copy works.
				Directory.CreateDirectory(destPath);

				// Pass back through for each of the children.
				this.CopyRecursive(di.FullName, destPath);
			}
		}
		#endregion

		#region ICommand Properties
        public override bool Enabled
        {
            get
            {
                // Each path through this getter also sets _sMessage, which ArcMap shows as the
                // command's message.
                bool result = false;

                ICVApplication app = (ICVApplication)this.FindMxExtension("RenmeLix.MxExtension.MxExtension");
                if (app != null && app.ActiveAnalysis != null)
                {
                    // The tool is looked up by a fixed GUID in the active analysis's tool
                    // collection.
                    ICVDecisionTool publishTool = app.ActiveAnalysis.Tools[new Guid("CF4CDDFD-7A0B-4C04-91B5-1070289B02C2")];
                    if (publishTool == null || publishTool.Status == ecv_DecisionToolStatus.Disabled)
                    {
                        _sMessage = "Analysis Publisher is unavailable.";
                    }
                    else if (publishTool.Status == ecv_DecisionToolStatus.InvalidLicense)
                    {
                        _sMessage = "Analysis Publisher is unavailable - invalid license.";
                    }
                    else
                    {
                        result = true;
                        _sMessage = "Publish your Analysis so that it can be viewed using the RenmeLix Analysis Viewer.";
                    }

                    // The extension has to be on
                    if (result)
                    {
                        try
                        {
                            IExtensionConfig config = (IExtensionConfig)RenmeLix.Analysis.ArcHelper.FindMxExtension(this.Application, "esriPublisherUI.Publisher");
                            // Reading Enabled switches the Publisher extension on, then reads the
                            // state back; a refused state or any exception disables the command.
                            config.State = esriExtensionState.esriESEnabled;
                            if (config.State != esriExtensionState.esriESEnabled)
                            {
                                result = false;
                            }
                        }
                        catch
                        {
                            result = false;
                        }
                        if (!result)
                        {
                            _sMessage = "Analysis Publisher is unavailable - Esri Publisher extension is not available.";
                        }
                    }
                }
                else
                {
                    _sMessage = "Analysis Publisher is unavailable.";
                }
				return result;
			}
		}

        public override int Bitmap
        {
            get
            {
                // Hands ArcMap the handle from the constructor, narrowed to an int.
                return _hBitmap.ToInt32();
            }
        }
        #endregion
    }
}
