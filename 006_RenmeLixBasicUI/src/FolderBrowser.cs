using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using RenmeLix.Utility;
using System.Drawing;
using Microsoft.VisualBasic;

namespace RenmeLix.BasicUI
{
	#region "Class FolderBrowser"
	/// <summary>
	/// Provides a folder browsing component. Folders can be restricted to show
	/// only analyses or to only show those that are writable.
	/// </summary>
	public class FolderBrowser : System.Windows.Forms.Form
	{
		#region " Windows Form Designer generated code "
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.TreeView treeFolders;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.TextBox txtFolder;
		internal System.Windows.Forms.Button btnNewFolder;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.Label lblMessage;
		internal System.Windows.Forms.ImageList TreeImages;

		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FolderBrowser));
			this.treeFolders = new System.Windows.Forms.TreeView();
			this.TreeImages = new System.Windows.Forms.ImageList(this.components);
			this.lblMessage = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.txtFolder = new System.Windows.Forms.TextBox();
			this.btnNewFolder = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			//treeFolders
			//
			resources.ApplyResources(this.treeFolders, "treeFolders");
			this.treeFolders.ImageList = this.TreeImages;
			this.treeFolders.ItemHeight = 16;
			this.treeFolders.Name = "treeFolders";
			this.treeFolders.ShowNodeToolTips = true;
			//
			//TreeImages
			//
			this.TreeImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
			resources.ApplyResources(this.TreeImages, "TreeImages");
			this.TreeImages.TransparentColor = System.Drawing.Color.Transparent;
			//
			//lblMessage
			//
			resources.ApplyResources(this.lblMessage, "lblMessage");
			this.lblMessage.Name = "lblMessage";
			//
			//Label1
			//
			resources.ApplyResources(this.Label1, "Label1");
			this.Label1.Name = "Label1";
			//
			//txtFolder
			//
			resources.ApplyResources(this.txtFolder, "txtFolder");
			this.txtFolder.Name = "txtFolder";
			//
			//btnNewFolder
			//
			resources.ApplyResources(this.btnNewFolder, "btnNewFolder");
			this.btnNewFolder.Name = "btnNewFolder";
			//
			//btnOK
			//
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			//
			//btnCancel
			//
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.btnCancel.Name = "btnCancel";
			//
			//FolderBrowser
			//
			this.AcceptButton = this.btnOK;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.btnCancel;
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnNewFolder);
			this.Controls.Add(this.txtFolder);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.treeFolders);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FolderBrowser";
			this.ResumeLayout(false);
			this.PerformLayout();

			this.treeFolders.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeFolders_BeforeExpand);
			this.treeFolders.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeFolders_AfterSelect);
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			this.btnNewFolder.Click += new System.EventHandler(this.btnNewFolder_Click);
			this.treeFolders.DoubleClick += new System.EventHandler(this.treeFolders_DoubleClick);
		}
		#endregion

		// The actual message to display
		private string _sMessage = "Select a folder";

		// The default directory to start browsing
		private string _sStartFolder = CVResourceLoader.LoadString("str_cdrive");

		// Whether to show all folders, writable folders, or writable analyses
		private ecv_FolderBrowserMode _Mode = ecv_FolderBrowserMode.AllFolders;

		// What char to use to separate folders
		private string _sFolderSeparator = Path.DirectorySeparatorChar.ToString();

		//the path of the folder to be chosen
		private string _sFolder;

		//flag to check if activated
		private bool _bActivated = false;

		#region "Constructor"
		public FolderBrowser()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Add any initialization after the InitializeComponent() call
			Icon = CVResourceLoader.LoadIcon("CV.ico");

			// The order of these Add calls fixes the image indices: 0 drive, 1 folder, 2 analysis,
			// 3 lock, 4 reports. AddFolder, the tooltips, AfterSelect and DoubleClick all test
			// these numbers, so reordering changes which folders can be chosen.
			TreeImages.Images.Add((Image)CVResourceLoader.LoadBitmap("drive.bmp"));
			TreeImages.Images.Add((Image)CVResourceLoader.LoadBitmap("folder.bmp"));
			TreeImages.Images.Add((Image)CVResourceLoader.LoadBitmap("Analysis-16.gif"));
			TreeImages.Images.Add((Image)CVResourceLoader.LoadBitmap("Lock-1-16.gif"));
			TreeImages.Images.Add((Image)CVResourceLoader.LoadBitmap("Reports-16.gif"));

			//localize the strings
			Text = CVResourceLoader.LoadString("title_folderbrowser");
			btnOK.Text = CVResourceLoader.LoadString("btn_ok");
			btnCancel.Text = CVResourceLoader.LoadString("btn_cancel");
			btnNewFolder.Text = CVResourceLoader.LoadString("btn_newfolder");

		}
		#endregion

		#region "Properties"
		/// <summary>
		/// Message displayed at the top of the dialog
		/// </summary>
		public string Message
		{
			get
			{
				return _sMessage;
			}
			set
			{
				_sMessage = value;
			}
		}
		/// <summary>
		/// Folder to start browsing from (this folder is highlighted when the dialog appears)
		/// </summary>
		public string StartFolder
		{
			get
			{
				return _sStartFolder;
			}
			set
			{
				_sStartFolder = value;
			}
		}
		/// <summary>
		/// Return the selected folder
		/// </summary>
		public string Folder
		{
			get
			{
				return _sFolder;
			}
			set
			{
				_sFolder = value;
			}
		}
		/// <summary>
		/// Can be used to restrict the folder list to show only analyses or writable 
		/// folders
		/// </summary>
		public ecv_FolderBrowserMode Mode
		{
			get
			{
				return _Mode;
			}
			set
			{
				_Mode = value;
				// ReportDirectories is not listed, so it keeps whatever title is already set.
				switch (_Mode)
				{
					case ecv_FolderBrowserMode.AllFolders:
					case ecv_FolderBrowserMode.WritableFolders:
					case ecv_FolderBrowserMode.WritableNonAnalysisFolders:
						this.Text = CVResourceLoader.LoadString("title_folderbrowser");
						break;
					case ecv_FolderBrowserMode.Analyses:
						this.Text = CVResourceLoader.LoadString("title_browseforanalysis");
						break;
				}
			}
		}
		/// <summary>
		/// The character to use as a folder separator
		/// </summary>
		public string FolderSeparator
		{
			get
			{
				return _sFolderSeparator;
			}
			set
			{
				_sFolderSeparator = value;
			}
		}
		#endregion
		#region "Misc Procs"
		/// <summary>
		/// Initializes the folder list and highlights the start folder
		/// </summary>
		private void DisplayFolders()
		{
			TreeNode root = null;
			DirectoryInfo dir = null;

			Cursor.Current = Cursors.WaitCursor;

			//get drives
			string[] drives = System.IO.Directory.GetLogicalDrives();

			//make drives a root node
			root = treeFolders.Nodes.Add(CVResourceLoader.LoadString("str_drives"));

			foreach (string drive in drives)
			{
				dir = new DirectoryInfo(drive);
				// Drives that throw, such as an empty removable drive, are left out of the list.
				try
				{
					AddFolder(ref root, ref dir);
				}
				catch
				{
					//do nothing
				}
			}

			root.Expand();

			//expand to start folder
			ExpandToFolder(ref root, _sStartFolder);

			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		///  Expands the treeview to view the specified folder
		/// </summary>
		/// <param name="node"></param>
		/// <param name="sFolderPath"></param>
		private void ExpandToFolder(ref TreeNode node, string sFolderPath)
		{
			TreeNode thenode = null;
			int i;
			int j = 0;
			string sFolder = null;

			//set the length of the path so it is within the valid range	
			if (sFolderPath.StartsWith(_sFolderSeparator) && node.Tag != null)
			{
				sFolderPath = sFolderPath.Substring(_sFolderSeparator.Length);
			}


			// Only the first segment is matched at this level. The rest is handled by recursion.
			j = sFolderPath.IndexOf(_sFolderSeparator);
			if (j == -1)
			{
				sFolder = sFolderPath.ToLower();
			}
			else
			{
				sFolder = sFolderPath.Substring(0, j).ToLower();
			}

			//check if there are any new folders, if so add them to the node
			CheckForNewNodes(ref node);

			//expand the node
			for (i = 0; i < node.Nodes.Count; i++)
			{
				//get node
				thenode = node.Nodes[i];

				// Drive nodes are named like "C:\", but the first path segment is "c:", so a node
				// ending in the separator is also matched by prefix. The comparison ignores case,
				// and the loop keeps going after a match.
				if (thenode.Text.ToLower() == sFolder | (thenode.Text.EndsWith(_sFolderSeparator) & thenode.Text.ToLower().StartsWith(sFolder)))
				{
					//check if there are any new folders, if so add them to the node
					ExpandNode(ref thenode);
					//expand the node
					thenode.Expand();
					if (j != -1)
					{
						// The remainder still starts with the separator and is stripped on the
						// next call. For example, "C:\Data\Sub" matches "c:", then recurses with
						// "\Data\Sub", which becomes "Data\Sub".
						ExpandToFolder(ref thenode, sFolderPath.Substring(j));
					}
					else
					{
						//highlight the node
						treeFolders.SelectedNode = thenode;
					}
				}
			}
		}
		/// <summary>
		/// Adds a folder to the specified parent
		/// </summary>
		/// <param name="parentNode"></param>
		/// <param name="childFolder"></param>
		/// <returns></returns>
		private System.Windows.Forms.TreeNode AddFolder(ref System.Windows.Forms.TreeNode parentNode, ref DirectoryInfo childFolder)
		{
			TreeNode tnode = null;
			bool bWritable = false;
			bool bAnalysis = false;
            bool bReports = false;

            // Every node added probes the disk: attributes, analysis files, and a scan of every
            // subfolder for reports. Expanding a large folder costs that much per child.
            bWritable = IsWritable(childFolder);
			bAnalysis = ContainsAnalysis(ref childFolder);
            bReports = ContainsReports(ref childFolder);

			tnode = parentNode.Nodes.Add(childFolder.Name);

			//determine the correct image to use
			if (parentNode.Parent == null)
			{
				tnode.ImageIndex = 0;
			}
			else if (_Mode == ecv_FolderBrowserMode.WritableNonAnalysisFolders & bAnalysis)
			{
				//this folder is an analysis folder and cannot be selected
				tnode.ImageIndex = 3;
			}
			else if (_Mode == ecv_FolderBrowserMode.Analyses & bAnalysis)
			{
				//this folder is an analysis folder
				tnode.ImageIndex = 2;
			}
			else if (_Mode == ecv_FolderBrowserMode.WritableFolders)
			{
				//folders that are not writeable are not selectable in this mode
				if (!bWritable)
				{
					tnode.ImageIndex = 3;
				}
				else
				{
					tnode.ImageIndex = 1;
				}
			}
            else if (_Mode == ecv_FolderBrowserMode.ReportDirectories & bReports)
            {
                tnode.ImageIndex = 4;
            }
            else if (_Mode == ecv_FolderBrowserMode.ReportDirectories & bAnalysis)
            {
                //this folder is an analysis folder
                tnode.ImageIndex = 2;
            }
            else
			{
				tnode.ImageIndex = 1;
			}
			// Using the same selected image keeps the icon from changing when the node is
			// selected.
			tnode.SelectedImageIndex = tnode.ImageIndex;
			// The tag holds the node's full path, built from the parent's tag. The root "Drives"
			// node has no tag, and Convert.ToString(null) gives "". For example, "" + "C:\" gives
			// "C:\", then "C:\" + "Data" + "\" gives "C:\Data\". Every tag ends with the
			// separator, which the new-folder code relies on.
			tnode.Tag = Convert.ToString(parentNode.Tag) + childFolder.Name;
			if (!childFolder.Name.EndsWith(_sFolderSeparator))
			{
				tnode.Tag += _sFolderSeparator;
			}

			//use a tooltip to provide more information
			switch (tnode.ImageIndex)
			{
				case 0:
				case 1:
					tnode.ToolTipText = "";
					break;
				case 2:
					tnode.ToolTipText = CVResourceLoader.LoadString("tip_containsanalysis");
					break;
				case 3:
					tnode.ToolTipText = CVResourceLoader.LoadString("tip_readonly");
					break;
                case 4:
                    tnode.ToolTipText = CVResourceLoader.LoadString("tip_containsreports");
                    break;
            }

			//if this folder has subfolders, add a dummy node so the + is displayed
			try
			{
				// Analysis folders get no placeholder in WritableNonAnalysisFolders and Analyses
				// modes, so they show no "+" and cannot be drilled into. If GetDirectories throws,
				// for example on access denied, the folder is simply shown without a "+".
				if (childFolder.GetDirectories().Length > 0 &
					!(_Mode == ecv_FolderBrowserMode.WritableNonAnalysisFolders & bAnalysis) &
					!(_Mode == ecv_FolderBrowserMode.Analyses & bAnalysis))
				{
					// A placeholder child whose text is the separator makes the tree draw a "+"
					// without listing the folder yet. ExpandNode recognises it as the one child
					// without a tag (the drive "/" has the same text).
					tnode.Nodes.Add(_sFolderSeparator);
				}
			}
			catch (Exception e)
			{
			}
			return tnode;
		}
		/// <summary>
		/// Returns the directory that would contain the parent (i.e. the top most 
		/// folder is returned that has a child that is the start folder)
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		private DirectoryInfo GetBaseFolder(string path)
		{
			DirectoryInfo lastDir = null;
			DirectoryInfo parent = null;

			// This climbs parents until none is left and returns the top one. For example,
			// "C:\a\b" gives "C:\". A path that is already a root returns null.
			parent = System.IO.Directory.GetParent(path);

			while (parent != null)
			{
				lastDir = parent;
				parent = System.IO.Directory.GetParent(parent.FullName);
			}
			return lastDir;
		}
		/// <summary>
		/// Looks for new folders under the specified node and adds them to the tree
		/// </summary>
		/// <param name="node"></param>
		private void ExpandNode(ref TreeNode node)
		{
			DirectoryInfo dir = null;
			int i;
			DirectoryInfo subfolder = null;
			DirectoryInfo[] subfolders = null;

			if (node.Nodes.Count == 1 && node.Nodes[0].Tag == null)
			{
				dir = new DirectoryInfo(Convert.ToString(node.Tag));
				// The & does not short-circuit, so ContainsAnalysis runs here whatever the mode.
				if (ContainsAnalysis(ref dir) & Mode == ecv_FolderBrowserMode.WritableNonAnalysisFolders)
				{
					//analysis folders cannot be expanded in this mode
					return;
				}
			}

			//check for subdirectories
			if (node.Nodes.Count == 1)
			{
				if (node.Nodes[0].Tag == null)
				{
					//if only dummy node is there remove it and add the real subfolders
					node.Nodes.Clear();
					dir = new DirectoryInfo(Convert.ToString(node.Tag));
					// Children are listed unless the folder is both an analysis and read-only. The
					// placeholder is removed first, so in that case the node ends up with no
					// children.
					if (!(ContainsAnalysis(ref dir) & !IsWritable(dir)))
					{
						subfolders = dir.GetDirectories();

						Array.Sort(subfolders, new CVFolderComparer());
						for (i = 0; i < subfolders.Length; i++)
						{
							subfolder = subfolders[i];
							AddFolder(ref node, ref subfolder);
						}
					}
				}
				else
				{
					//if only one node exists, check for new folders, if we wouldn't otherwise
					//not notice new folders, since we wouldn't expand nodes that don't already
					//have folders
					CheckForNewNodes(ref node);
				}
			}
			else
			{
				//do not expand the folder, folders outside of the current drill-down have been added
				CheckForNewNodes(ref node);
			}
		}
		/// <summary>
		/// Looks for new folders under the specified node and adds them to the tree
		/// </summary>
		/// <param name="node"></param>
		private void CheckForNewNodes(ref TreeNode node)
		{
			DirectoryInfo subfolder = null;
			bool bfound = false;

			// The "Drives" root has no tag, so drives are never rescanned here.
			if (node.Tag != null)
			{
				//let us get our current folder path..
				DirectoryInfo dir = new DirectoryInfo(Convert.ToString(node.Tag));
				//foreach subfolder...
				foreach (System.IO.DirectoryInfo subDir in dir.GetDirectories())
				{
					subfolder = subDir;
					bfound = false;

					//this is all to see if the folder is already represented in the tree. 
					//it really isn't a slow going process.
					//let's see what nodes are out there for folders...
					foreach (TreeNode subnode in node.Nodes)
					{
						// Existing nodes are matched to folders by exact, case-sensitive text.
						// Only folders with no node yet are added, so repeated calls do not
						// duplicate nodes.
						if (subnode.Text == subDir.Name)
						{
							//ahh...there already is a node! (duh)
							bfound = true;
						}
					}

					//...so, we're not here already...
					if (!bfound)
					{
						//...add the non-found folder to the tree
						AddFolder(ref node, ref subfolder);
					}
				}
			}
		}
		/// <summary>
		/// Determines whether the specified directory is a valid analysis folder
		/// </summary>
		/// <param name="sPath"></param>
		/// <returns></returns>
		public bool IsAnalysisFolder(string sPath, ref string sMsg)
		{
			//check that folder is an existing directory, is writable, and has CVAnalysis.mxd
			//and CVAnalysis.mdb
			bool bExists = false;
			bool bWritable = false;
			bool bMxd = false;
			bool bMdb = false;
			string sFinalMsg = null;
			string sTmp = null;

			try
			{
				sTmp = sPath;
				// GetAttributes throws for a path that does not exist. That lands in the catch
				// below and returns false, rather than reporting "Not a valid directory".
				bExists = (System.IO.File.GetAttributes(sPath) & System.IO.FileAttributes.Directory) == System.IO.FileAttributes.Directory;
				// Writability is judged only by the ReadOnly attribute, not by the user's actual
				// permissions.
				bWritable = !((System.IO.File.GetAttributes(sPath) & System.IO.FileAttributes.ReadOnly) == System.IO.FileAttributes.ReadOnly);

				sTmp = System.IO.Path.Combine(sPath, "CVAnalysis.mxd");
				bMxd = System.IO.File.Exists(sTmp);

				//CVAnalysis.mdb is no longer required, it is optional as long as CVAnalysis.gdb exists
				//we will let CVAnalysis decide which one is needed
				//I am leaving the checks just to determine if the CVAnalysis.mdb file is present, it will
				//just not be required
				sTmp = System.IO.Path.Combine(sPath, "CVAnalysis.mdb");
				bMdb = System.IO.File.Exists(sTmp);
				//without CVAnalysis.mdb, CVAnalysis.gdb is required
				if (!bMdb)
				{
					sTmp = System.IO.Path.Combine(sPath, "CVAnalysis.gdb");
					// CVAnalysis.gdb is checked as a directory, not a file, so Directory.Exists is
					// used.
					bMdb = System.IO.Directory.Exists(sTmp);
				}
			}
			catch (Exception e)
			{
				sFinalMsg = e.Message;
				sTmp = sTmp + System.Environment.NewLine + sFinalMsg;
				// The caller gets a fixed message. The exception text is only gathered into sTmp,
				// which is not returned.
				sMsg = "Exception while getting folder information.";
				return false;
			}

			// All four conditions must hold. Each failed one adds its own line to sMsg.
			bool bAll = bExists & bWritable & bMxd & bMdb;

			sMsg = "";
			if (!bAll)
			{
				if (!bExists)
				{
					sMsg = sMsg + "Not a valid directory." + System.Environment.NewLine;
				}
				if (!bWritable)
				{
					sMsg = sMsg + "Not a writable folder." + System.Environment.NewLine;
				}
				if (!bMxd)
				{
					sMsg = sMsg + "This folder does not contain CVAnalysis.mxd" + System.Environment.NewLine;
				}
				if (!bMdb)
				{
					sMsg = sMsg + "This folder does not contain CVAnalysis.mdb or CVAnalysis.gdb" + System.Environment.NewLine;
				}

			}

			return bAll;
		}
        /// <summary>
        /// Determines whether the specified directory is a valid reports folder
        /// </summary>
        /// <param name="sPath"></param>
        /// <returns></returns>
        public bool IsReportsFolder(string sPath, ref string sMsg)
        {
            //check that folder is an existing directory and has a subdirectory with a file named report.htm*
            //(can either be report.htm or report.html)
            bool bExists = false;
            bool bHtml = false;
            string sFinalMsg = null;
            string sTmp = null;

            try
            {
                sTmp = sPath;
                bExists = (System.IO.File.GetAttributes(sPath) & System.IO.FileAttributes.Directory) == System.IO.FileAttributes.Directory;
                bHtml = false;

                if (!bHtml)
                {
                    //find if there are any subdirectories with html files
                    if (bExists == true)
                    {
                        System.IO.DirectoryInfo dirInfo = new System.IO.DirectoryInfo(sPath);
                        foreach (DirectoryInfo sDirInfo in dirInfo.GetDirectories())
                        {
                            try
                            {
                                //may not be able to iterate folders due to security settings
                                if (sDirInfo.GetFiles("report.htm*").Length > 0)
                                {
                                    bHtml = true;
                                    break;
                                }
                            }
                            catch (Exception ex)
                            {
                                // A subfolder that cannot be read is skipped, and the scan moves
                                // on to the next one.
                                bHtml = false;
                            }
                        }
                    }
                }

            }
            catch (Exception e)
            {
                sFinalMsg = e.Message;
                sTmp = sTmp + System.Environment.NewLine + sFinalMsg;
                sMsg = "Exception while getting folder information.";
                return false;
            }

            bool bAll = bExists & bHtml;

            sMsg = "";
            if (!bAll)
            {
                if (!bExists)
                {
                    sMsg = sMsg + "Not a valid directory." + System.Environment.NewLine;
                }
                if (!bHtml)
                {
                    sMsg = sMsg + "Not a reports folder." + System.Environment.NewLine;
                }
            }
            return bAll;
        }
		#endregion
		#region "Events"
		private void treeFolders_BeforeExpand(System.Object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;

			// The local copy exists because a property cannot be passed by ref.
			TreeNode node = e.Node;
			ExpandNode(ref node);

			Cursor.Current = Cursors.Default;
		}

		private void treeFolders_AfterSelect(System.Object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			//show the selected folder
			txtFolder.Text = Convert.ToString(e.Node.Tag);
			_sFolder = Convert.ToString(e.Node.Tag);

            if (_Mode == ecv_FolderBrowserMode.Analyses)
            {
                // In Analyses mode only nodes with the analysis icon can be confirmed. AllFolders
                // and ReportDirectories leave btnOK as it was.
                if (e.Node.ImageIndex == 2)
                {
                    btnOK.Enabled = true;
                }
                else
                {
                    btnOK.Enabled = false;
                }
            }
            else if (_Mode == ecv_FolderBrowserMode.WritableNonAnalysisFolders)
			{
				// Only the plain folder icon enables OK, so drives, locked and analysis folders
				// are refused.
				if (e.Node.ImageIndex == 1)
				{
					btnOK.Enabled = true;
				}
				else
				{
					btnOK.Enabled = false;
				}
			}
			else if (_Mode == ecv_FolderBrowserMode.WritableFolders)
			{
				if (e.Node.ImageIndex == 1)
				{
					btnOK.Enabled = true;
				}
				else
				{
					btnOK.Enabled = false;
				}
			}
		}
		#endregion
        #region "Helper Functions"
        private bool ContainsAnalysis(ref DirectoryInfo folder)
		{
			string msg = null;

			return IsAnalysisFolder(folder.FullName, ref msg);
		}
        private bool ContainsReports(ref DirectoryInfo folder)
        {
            string msg = null;

            return IsReportsFolder(folder.FullName, ref msg);
        }
        private bool IsWritable(DirectoryInfo folder)
		{
			return !((folder.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly);
		}
		#endregion
		#region "Button Evants"
		/// <summary>
		/// Triggers a DialogResult OK and saves the currently selected folder to Folder
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnOK_Click(System.Object sender, System.EventArgs e)
		{
			// The text box is read, not the selected node, so a path typed by hand is returned as
			// entered. DialogResult.OK comes from btnOK's DialogResult property.
			_sFolder = txtFolder.Text;
			Close();
		}
		/// <summary>
		/// Triggers a DialogResult Cancel saves no value to Folder and closes the folder browser
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnCancel_Click(System.Object sender, System.EventArgs e)
		{
			_sFolder = null;
			Close();
		}
		/// <summary>
		/// Triggers the create new folder form and adds the folder to the folder list
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnNewFolder_Click(System.Object sender, System.EventArgs e)
		{
			FileInfo f = null;
			TreeNode root;
			string sFolderName = null;
			string sPath = null;

			//get the folder name
			sFolderName = Interaction.InputBox(CVResourceLoader.LoadString("msg_newfolder"), CVResourceLoader.LoadString("title_newfolder"), CVResourceLoader.LoadString("str_newfolder"), 0, -1);

			//the user cancelled, do nothing
			if (sFolderName.Length == 0)
			{
				return;
			}

			//generate the full folder name that will be created
			sPath = _sFolder + sFolderName;

			try
			{
				DirectoryInfo d = new DirectoryInfo(sPath);
				f = new FileInfo(sPath);

				if (d.Exists | f.Exists)
				{
					MessageBox.Show(this, CVResourceLoader.LoadString("err_fileorfolderexists"), CVResourceLoader.LoadString("title_newfoldererror"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, null, 300);
					return;
				}

				//create the directory
				System.IO.Directory.CreateDirectory(sPath);
			}
			catch (Exception ex)
			{
				MessageBox.Show(this, ex.Message, CVResourceLoader.LoadString("title_newfoldererror"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			//expand the folder
			root = treeFolders.Nodes[0];
			// The tree is walked again from the root. CheckForNewNodes along the way adds and
			// selects the new folder.
			ExpandToFolder(ref root, sPath);
		}
        #endregion
        #region "TreeView Events"
        /// <summary>
        /// If a node is an analysis folder, allow the user to double click to choose it
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void treeFolders_DoubleClick(object sender, System.EventArgs e)
		{
			Point p;
			p = new Point();

			// DoubleClick carries no node, so the node under the mouse is found from the cursor
			// position. The first click has already selected it and filled txtFolder.
			p = treeFolders.PointToClient(Control.MousePosition);

			TreeNode node = treeFolders.GetNodeAt(p);
			// Only nodes with the analysis icon accept on double click, whatever the mode.
			if (node != null && node.ImageIndex == 2)
			{
				DialogResult = DialogResult.OK;
				_sFolder = txtFolder.Text;
				Close();
			}
		}
        #endregion
        #region "Overrides"
        protected override void OnLoad(System.EventArgs e)
		{
			//show the strings passed in to the class
			lblMessage.Text = _sMessage;
			// This is shown until ExpandToFolder selects the start folder. AfterSelect then
			// replaces it with the node's tag.
			txtFolder.Text = _sStartFolder;

			//display the folders
			DisplayFolders();

		}
		#endregion
		#region "Folder Browse Shared Function"
		public static string Browse(System.Windows.Forms.IWin32Window owner, string inPath, ecv_FolderBrowserMode mode)
		{
			FolderBrowser f = new FolderBrowser();

			// Initialize form
			f.Mode = mode;
			// A null or missing path keeps the default start folder.
			if ((inPath != null) && (System.IO.Directory.Exists(inPath)))
			{
				f.StartFolder = inPath;
			}

			// Show FolderBrowser
			f.ShowDialog(owner);
			// Closing with the window's close box gives Cancel, so only btnOK or a double click on
			// an analysis returns a folder.
			if (f.DialogResult == DialogResult.OK)
			{
				return f.Folder;
			}
			else
			{
				return null;
			}
		}
		#endregion
	}
	#endregion
}
