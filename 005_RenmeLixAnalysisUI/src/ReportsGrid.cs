/*
 * Lists an analysis's reports and webshots as clickable links in a scrollable panel, and lets the
 * user open, edit, create or delete them. On load, and after each change, CollectReports scans the
 * Reports subfolder of the analysis path and adds registered reports that have no folder match.
 * CollectWebShots scans the WebShots subfolder. DisplayReports then rebuilds the link rows from
 * both shared lists. Right-clicking a link stores it in _SelectedLink, and the context menu
 * handlers read it to act on the CVReportInfo or CVWebShotInfo in its Tag. The form also
 * re-inventories when the analysis raises a component added or removed event for a report, and
 * CVReportInfo carries one report's name, file path and date and performs opening and confirmed
 * deletion.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Collections;

using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    ///<summary>
    /// A report grid shows all of the reports and webshots associated with an analysis.
    /// From here, reports and webshots can be opened or deleted.  Also, reports can
    /// be edited.  A new report can be created.
    ///</summary>
    public class ReportsGrid : System.Windows.Forms.Form
    {
        /// <summary>
        /// The analysis whose folders are scanned. It is taken from the forms manager in the
        /// constructor and set to null when the form is disposed.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _Analysis;
        /// <summary>
        /// Supplies the analysis, the application window that owns the wizard and the edit message
        /// box, and the window handle passed to SetOwnerWindow.
        /// </summary>
        private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
        /// <summary>
        /// The link last right-clicked. The context menu handlers act on its Tag, and both delete
        /// handlers clear it once they finish with it.
        /// </summary>
        private System.Windows.Forms.LinkLabel _SelectedLink;
        /// <summary>
        /// CVReportInfo entries built by CollectReports and read by DisplayReports, which locks
        /// SyncRoot while enumerating them.
        /// </summary>
        private System.Collections.ArrayList _Reports = 
            System.Collections.ArrayList.Synchronized(new System.Collections.ArrayList());
        /// <summary>
        /// CVWebShotInfo entries built by CollectWebShots; only folders whose CVWebShotInfo reports
        /// IsValid are added.
        /// </summary>
        private System.Collections.ArrayList _WebShots = 
            System.Collections.ArrayList.Synchronized(new System.Collections.ArrayList());

        internal System.Windows.Forms.Label lblScreenTitle;
        internal System.Windows.Forms.Label lblOpenRecentAnalysis;
        internal System.Windows.Forms.Button btnNew;
        internal System.Windows.Forms.PictureBox pctGridType;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.Panel pnlRecentScroll;
        internal System.Windows.Forms.Panel pnlRecent;
        /// <summary>
        /// Scrolls pnlRecent one 20-pixel row per step. Its Maximum is the number of rows that end
        /// below the visible area, and with LargeChange 1 the Value can reach that Maximum.
        /// </summary>
        internal System.Windows.Forms.VScrollBar VScroll;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.ToolTip Tips;
        /// <summary>
        /// Shown when a report link is right-clicked; LinkMouseDown enables or disables the edit
        /// item for each report before showing it.
        /// </summary>
        internal System.Windows.Forms.ContextMenu ReportMenu;
        internal System.Windows.Forms.MenuItem mnuOpenReport;
        internal System.Windows.Forms.MenuItem mnuDeleteReport;
        internal System.Windows.Forms.MenuItem mnuEditReport;
        internal System.Windows.Forms.MenuItem mnuSep1;
        internal System.Windows.Forms.Label lblInfo;
        /// <summary>
        /// Shown when a webshot link is right-clicked; WSLinkMouseDown sets whether the open item
        /// is enabled.
        /// </summary>
        internal System.Windows.Forms.ContextMenu WebShotMenu;
        internal System.Windows.Forms.MenuItem mnuOpenWS;
        internal System.Windows.Forms.MenuItem mnuDeleteWS;

        private System.ComponentModel.IContainer components;

        public ReportsGrid(RenmeLix.Analysis.ICVFormsManager formsmgr)
        {
            _Analysis = formsmgr.Analysis;
            _FormsMgr = formsmgr;

            // Subscribing lets the grid re-inventory itself when reports are added to or removed
            // from the analysis. Dispose detaches the same two handlers.
            if (_Analysis != null)
            {
                _Analysis.ComponentAdded += new RenmeLix.Analysis.ComponentAddedEventHandler(_Analysis_ComponentAdded);
                _Analysis.ComponentRemoved += new RenmeLix.Analysis.ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
            }

            // Initialize must follow InitializeComponent because it sets images, tooltips and
            // titles on the controls created there.
            this.InitializeComponent();

            this.Initialize();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The handlers are detached so the analysis no longer refers to this form. Removing
            // with a new delegate works because delegate equality compares the target and the
            // method.
            if (_Analysis != null)
            {
                _Analysis.ComponentAdded -= new RenmeLix.Analysis.ComponentAddedEventHandler(_Analysis_ComponentAdded);
                _Analysis.ComponentRemoved -= new RenmeLix.Analysis.ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
            }

            if (disposing)
            {
                _Analysis = null;
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Generated Code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ReportsGrid));
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.lblOpenRecentAnalysis = new System.Windows.Forms.Label();
            this.pnlRecentScroll = new System.Windows.Forms.Panel();
            this.pnlRecent = new System.Windows.Forms.Panel();
            this.VScroll = new System.Windows.Forms.VScrollBar();
            this.btnNew = new System.Windows.Forms.Button();
            this.pctGridType = new System.Windows.Forms.PictureBox();
            this.btnHelp = new System.Windows.Forms.Button();
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.Tips = new System.Windows.Forms.ToolTip(this.components);
            this.ReportMenu = new System.Windows.Forms.ContextMenu();
            this.mnuOpenReport = new System.Windows.Forms.MenuItem();
            this.mnuEditReport = new System.Windows.Forms.MenuItem();
            this.mnuSep1 = new System.Windows.Forms.MenuItem();
            this.mnuDeleteReport = new System.Windows.Forms.MenuItem();
            this.lblInfo = new System.Windows.Forms.Label();
            this.WebShotMenu = new System.Windows.Forms.ContextMenu();
            this.mnuOpenWS = new System.Windows.Forms.MenuItem();
            this.mnuDeleteWS = new System.Windows.Forms.MenuItem();
            this.pnlRecentScroll.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
            this.lblScreenTitle.Location = new System.Drawing.Point(36, 8);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(352, 22);
            this.lblScreenTitle.TabIndex = 18;
            this.lblScreenTitle.Text = "Reports in [Analysis Name]";
            // 
            // lblOpenRecentAnalysis
            // 
            this.lblOpenRecentAnalysis.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblOpenRecentAnalysis.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            this.lblOpenRecentAnalysis.Location = new System.Drawing.Point(6, 68);
            this.lblOpenRecentAnalysis.Name = "lblOpenRecentAnalysis";
            this.lblOpenRecentAnalysis.Size = new System.Drawing.Size(136, 18);
            this.lblOpenRecentAnalysis.TabIndex = 15;
            this.lblOpenRecentAnalysis.Text = "View Report/WebShot:";
            // 
            // pnlRecentScroll
            // 
            this.pnlRecentScroll.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlRecentScroll.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.pnlRecentScroll.Controls.Add(this.pnlRecent);
            this.pnlRecentScroll.Controls.Add(this.VScroll);
            this.pnlRecentScroll.Location = new System.Drawing.Point(6, 88);
            this.pnlRecentScroll.Name = "pnlRecentScroll";
            this.pnlRecentScroll.Size = new System.Drawing.Size(430, 196);
            this.pnlRecentScroll.TabIndex = 16;
            //
            //pnlRecent
            //
            this.pnlRecent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlRecent.Location = new System.Drawing.Point(0, 0);
            this.pnlRecent.Name = "pnlRecent";
            this.pnlRecent.Size = new System.Drawing.Size(408, 180);
            this.pnlRecent.TabIndex = 109;
            // 
            // VScroll
            // 
            this.VScroll.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.VScroll.Enabled = false;
            this.VScroll.LargeChange = 1;
            this.VScroll.Location = new System.Drawing.Point(408, 0);
            this.VScroll.Name = "VScroll";
            this.VScroll.Size = new System.Drawing.Size(17, 192);
            this.VScroll.TabIndex = 108;
            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
            this.btnNew.Location = new System.Drawing.Point(36, 34);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(26, 28);
            this.btnNew.TabIndex = 17;
            // 
            // pctGridType
            // 
            this.pctGridType.Image = ((System.Drawing.Image)(resources.GetObject("pctGridType.Image")));
            this.pctGridType.Location = new System.Drawing.Point(2, 2);
            this.pctGridType.Name = "pctGridType";
            this.pctGridType.Size = new System.Drawing.Size(32, 32);
            this.pctGridType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctGridType.TabIndex = 44;
            this.pctGridType.TabStop = false;
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(66, 34);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(26, 28);
            this.btnHelp.TabIndex = 107;
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
            this.pctLogo.Location = new System.Drawing.Point(410, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(32, 32);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 108;
            this.pctLogo.TabStop = false;
            // 
            // ReportMenu
            // 
            this.ReportMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuOpenReport,
            this.mnuEditReport,
            this.mnuSep1,
            this.mnuDeleteReport});
            // 
            // mnuOpenReport
            // 
            this.mnuOpenReport.Index = 0;
            this.mnuOpenReport.Text = "Open Report";
            // 
            // mnuEditReport
            // 
            this.mnuEditReport.Index = 1;
            this.mnuEditReport.Text = "Edit Report...";
            // 
            // mnuSep1
            // 
            this.mnuSep1.Index = 2;
            this.mnuSep1.Text = "-";
            // 
            // mnuDeleteReport
            // 
            this.mnuDeleteReport.Index = 3;
            this.mnuDeleteReport.Text = "Delete Report";
            // 
            // lblInfo
            // 
            this.lblInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)); 
            this.lblInfo.Location = new System.Drawing.Point(6, 288);
            this.lblInfo.Name = "lblInfo";
            this.lblInfo.Size = new System.Drawing.Size(432, 23);
            this.lblInfo.TabIndex = 109;
            this.lblInfo.Text = "Right-click on a report or webshot for more options.";
            this.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // WebShotMenu
            // 
            this.WebShotMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuOpenWS,
            this.mnuDeleteWS});
            // 
            // mnuOpenWS
            // 
            this.mnuOpenWS.Index = 0;
            this.mnuOpenWS.Text = "Open WebShot";
            // 
            // mnuDeleteWS
            // 
            this.mnuDeleteWS.Index = 1;
            this.mnuDeleteWS.Text = "Delete WebShot";
            // 
            // ReportsGrid
            //
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(241)))), ((int)(((byte)(246)))), ((int)(((byte)(253)))));
            this.ClientSize = new System.Drawing.Size(442, 310);
            this.Controls.Add(this.lblInfo);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.pctGridType);
            this.Controls.Add(this.lblScreenTitle);
            this.Controls.Add(this.lblOpenRecentAnalysis);
            this.Controls.Add(this.pnlRecentScroll);
            this.Controls.Add(this.btnNew);
            this.MinimumSize = new System.Drawing.Size(450, 200);
            this.Name = "ReportsGrid";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Reports in [Analysis Name]";
            this.pnlRecentScroll.ResumeLayout(false);
            this.ResumeLayout(false);

            this.btnNew.Click += new System.EventHandler(this.btnNew_Click);
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            this.VScroll.ValueChanged += new System.EventHandler(this.VScroll_ValueChanged);
            this.pnlRecent.SizeChanged += new System.EventHandler(this.pnlRecent_SizeChanged);
            this.mnuDeleteReport.Click += new EventHandler(mnuDeleteReport_Click);
            this.mnuDeleteWS.Click += new EventHandler(mnuDeleteWS_Click);
            this.mnuOpenReport.Click += new EventHandler(mnuOpenReport_Click);
            this.mnuOpenWS.Click += new EventHandler(mnuOpenWS_Click);
            this.mnuEditReport.Click += new EventHandler(mnuEditReport_Click);

        }
        #endregion
        #region Initialization
        /// <summary>
        /// Private accessor for _Analysis, used by the collection, edit and menu code.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis Analysis {
            get {return _Analysis;}
        }

        private void Initialize()
        {
            // Colour, icon and images from CVResourceLoader replace the ones that
            // InitializeComponent loaded from the form's resources.
            this.BackColor = CVResourceLoader.GetColor("formbg");
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");

            this.pctGridType.Image = CVResourceLoader.LoadBitmap("Reports-32.gif");
            this.pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif");
            this.btnNew.Image = CVResourceLoader.LoadBitmap("New-16.gif");
            this.btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
            this.Tips.SetToolTip(this.btnNew, CVResourceLoader.LoadString("tip_newreport"));
            this.Tips.SetToolTip(this.btnHelp, CVResourceLoader.LoadString("tip_help"));
            // The window title and the on-screen heading share one string, built from the
            // title_reportsin resource and the analysis name, which replaces the placeholder text.
            this.Text = CVResourceLoader.CreateString("title_reportsin", this.Analysis.Name);
            this.lblScreenTitle.Text = this.Text;
        }
        #endregion
        #region Reports and WebShots
        /// <summary>
        /// Gathers the reports information for this analysis.
        /// Reports are returned from the analysis's reports folder.
        /// </summary>
        private void CollectReports()
        {
            // Works in two passes. First, each subfolder of Reports that holds a file matching
            // Report.htm* becomes an entry dated by that file's creation time. Then each report
            // registered in Analysis.Reports that the first pass did not match is added as well,
            // so a report without a finished file still shows.
            string sName = null;
            string sPath = null;
            FileInfo[] efolders = null;
            FileInfo fi = null;
            // Holds the registered report objects matched in the first pass. The second pass
            // checks it so that no report is listed twice.
            ArrayList dict = new ArrayList();
            RenmeLix.Analysis.ICVReport report = null;
            DateTime dt = System.DateTime.MinValue;

            sPath = System.IO.Path.Combine(Analysis.Path, "Reports");
            System.IO.DirectoryInfo di = new DirectoryInfo(sPath);
            // The Reports folder must exist. GetDirectories on a missing directory throws
            // DirectoryNotFoundException, and this method does not catch it.
            DirectoryInfo[] folderinfo = di.GetDirectories();

            // The list is cleared only after the listing succeeds, so a throwing listing leaves
            // the previous entries in place.
            _Reports.Clear();
            foreach(DirectoryInfo folder in folderinfo)
            {
                // A failure on one folder skips only that folder; the loop goes on with the next
                // one.
                try
                {
                    // The trailing wildcard matches both Report.htm and Report.html. When several
                    // files match, only the first one returned is used.
                    efolders = folder.GetFiles("Report.htm*");

                    // We are reporting a sub-folder because it has a report.
                    if( efolders.Length > 0)
                    { 
                        fi = efolders[0];
                        _Reports.Add(new CVReportInfo(Analysis, folder.Name, fi.FullName, fi.CreationTime));
                        // Looks up the registered report by folder name and records it in dict, so
                        // the second pass can skip it.
                        report = Analysis.Reports[folder.Name];
                        dict.Add(report);
                    }
                }
                catch (Exception e)
                {
                }
            }

            //In some cases, we may have created a report folder but not completed
            //a report.  In a re-open, we need to pick up the folder as a report
            //so that the user can delete it.
            foreach(RenmeLix.Analysis.ICVReport rpt in this.Analysis.Reports)
            {
                report = rpt;
                if(dict.Contains(rpt) == false)
                {
                    sName = System.IO.Path.Combine(sPath, rpt.Name);
                    // The current time is the fallback date when no Report.htm is found, so such
                    // an entry shows today's date.
                    dt = System.DateTime.Now;

                    try
                    {
                        if(System.IO.Directory.Exists(sName))
                        {
                            System.IO.DirectoryInfo repfolder =
                                new DirectoryInfo(sName);
                            // This pass looks only for the exact name Report.htm, not the wildcard
                            // pattern used in the first pass.
                            efolders = repfolder.GetFiles("Report.htm");
                            if(efolders.Length > 0)
                            {
                                fi = efolders[0];
                                dt = fi.CreationTime;
                            }
                        }
                    }
                    catch(Exception e)
                    {
                    }

                    // The path always points at Report.htm inside the report folder, whether or
                    // not the file exists. Folder later strips the file name to find the directory
                    // that Delete removes.
                    _Reports.Add(new CVReportInfo(Analysis, rpt.Name,
                        System.IO.Path.Combine(sName, "Report.htm"), dt));
                }
            }
        }

        /// <summary>
        /// Gathers the webshots folders in the weshots folder.
        /// </summary> 
        private void CollectWebShots()
        {
            CVWebShotInfo ws = null;
            string sPath = null;

            // A missing WebShots folder is tolerated here. The method then returns without
            // clearing _WebShots, so any earlier entries remain.
            sPath = System.IO.Path.Combine(Analysis.Path, "WebShots");
            if(System.IO.Directory.Exists(sPath))
            {
                System.IO.DirectoryInfo di = new DirectoryInfo(sPath);
                DirectoryInfo[] folderinfo = di.GetDirectories();
                _WebShots.Clear();
                foreach(DirectoryInfo folder in folderinfo)
                {
                    try
                    {
                        // A subfolder counts as a webshot only if it holds a file matching
                        // index.htm*. It is then kept only when CVWebShotInfo reports it valid.
                        FileInfo[] files = folder.GetFiles("index.htm*");

                        // We are reporting a sub-folder because it has an 'index.htm'
                        if(files.Length > 0)
                        {
                            ws = new CVWebShotInfo(this.Analysis, folder.Name);
                            if(ws.IsValid == true)
                                _WebShots.Add(ws);
                        }
                    }
                    catch(Exception e)
                    {
                    }
                }
            }
        }
        #endregion
        #region Display Reports
        /// <summary>
        /// Displays previously collected reports and webshots.
        /// </summary>
        private void DisplayReports()
        {
            // Counts rows whose bottom edge lies below the height of pnlRecentScroll; the count
            // becomes the scroll bar Maximum.
            int RowCount = 0;
            // Running y position. Each row is 20 pixels high and starts where the previous row
            // ended, with reports first and webshots after them.
            int TopLoc = 0;
            System.Windows.Forms.LinkLabel lbl = null;
            System.Windows.Forms.LinkLabel ws = null;
            System.Windows.Forms.Label dt = new System.Windows.Forms.Label();

            //Display the reports.
            this.pnlRecent.Controls.Clear();
            if(_Reports.Count > 0)
            {
                // Locking SyncRoot keeps other users of the synchronized list from changing it
                // during the enumeration.
                lock(_Reports.SyncRoot)
                    foreach(CVReportInfo report in _Reports)
                    {
                        lbl = new LinkLabel();
                        // The Tag carries the CVReportInfo that LinkClicked and the report menu
                        // handlers cast back.
                        lbl.Tag = report;
                        lbl.Text = report.Name;
                        dt = new Label();
                        dt.Text = report.CreateDate.ToShortDateString();
                        lbl.Location = new System.Drawing.Point(0, TopLoc);
                        // The link takes the panel width less 102 pixels, and the date label
                        // starts 2 pixels to its right and fills the rest. For example, a panel
                        // 408 wide gives a 306-pixel link and a date label at x 308 that is 100
                        // pixels wide.
                        lbl.Size = new System.Drawing.Size(pnlRecent.Width - 102, 20);
                        lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

                        dt.Location = new System.Drawing.Point(lbl.Right + 2, TopLoc);
                        dt.Size = new System.Drawing.Size(pnlRecent.Width - dt.Left, 20);
                        dt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
                        TopLoc = lbl.Bottom;
                        // Example: with pnlRecentScroll 196 high, rows end at 20, 40 and so on.
                        // The tenth row ends at 200, which exceeds 196, so RowCount becomes 1, and
                        // each later row adds one more.
                        if(TopLoc > pnlRecentScroll.Height)
                            RowCount += 1;
                        this.pnlRecent.Controls.AddRange(new System.Windows.Forms.Control[] {lbl, dt});

                        // Each rebuild attaches handlers to fresh controls; the earlier links were
                        // removed from the panel by Controls.Clear above.
                        lbl.LinkClicked += new LinkLabelLinkClickedEventHandler(LinkClicked);
                        lbl.MouseDown += new MouseEventHandler(LinkMouseDown);
                    } // Next report
            }

            //Display the WebShots.
            if(this._WebShots.Count > 0)
            {
                lock(_WebShots.SyncRoot)
                    foreach(CVWebShotInfo webshot in _WebShots)
                    {
                        // Webshot rows have no date label, so they use only the link column.
                        ws = new LinkLabel();
                        ws.Tag = webshot;
                        ws.Text = webshot.Title;
                        ws.Location = new System.Drawing.Point(0, TopLoc);
                        ws.Size = new Size(pnlRecent.Width - 102, 20);
                        ws.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
                        TopLoc = ws.Bottom;
                        if(TopLoc > pnlRecentScroll.Height)
                            RowCount += 1;
                        this.pnlRecent.Controls.AddRange(new System.Windows.Forms.Control[] { ws});

                        // Webshot links get their own handlers because their Tag holds a
                        // CVWebShotInfo, not a CVReportInfo.
                        ws.LinkClicked += new LinkLabelLinkClickedEventHandler(WSLinkClicked);
                        ws.MouseDown += new MouseEventHandler(WSLinkMouseDown);
                    } // Next webshot
            }

            //Set the panel height and enable the scroll bar.
            this.pnlRecent.Height = TopLoc;
            // When no row overflows, the panel goes back to the top and scrolling is turned off.
            if(RowCount == 0)
            {
                this.pnlRecent.Top = 0;
                VScroll.Enabled = false;
            }
            else
            {
                //Adjust old value if necessary.
                if(VScroll.Value.CompareTo(RowCount) > 0)
                    VScroll.Value = RowCount;
                // Value is brought down to RowCount before Maximum is set, so it stays within
                // range. For example, a value of 5 with 3 overflowing rows becomes 3.
                VScroll.Maximum = RowCount;
                VScroll.Enabled = true;
            }
        }
        /// <summary>
        /// Start the new report wizard.
        /// </summary>
        private void NewReport()
        {
            // The wizard is modal, so the re-inventory below runs only after it closes and picks
            // up whatever it changed.
            NewReportWizard wizard = new NewReportWizard(_FormsMgr);
            wizard.ShowDialog(_FormsMgr.AppWindow);

            //Re-inventory the reports and webshots.
            CollectReports();
            CollectWebShots();
            DisplayReports();
        }
        /// <summary> Displays help for the Reports Grid
        /// </summary>
        private void OnHelp(int iTopic)
        {
            // Shows the help topic with the given number; btnHelp_Click passes 108.
            CVHtmlHelper.DisplayTopic(iTopic);
        }

        /// <summary>
        /// Start the report wizard on an existing report.
        /// </summary>
        private void EditReport(CVReportInfo rptInfo)
        {
            // Looks up the registered report by name and opens the wizard on it. Any exception
            // from the lookup, the wizard or the refresh is shown as the report not being found.
            string sName = rptInfo.Name;
            RenmeLix.Analysis.ICVReport report = null;
            try
            {
                report = this.Analysis.Reports[sName];
                // A null lookup result does nothing and shows no message.
                if (report != null)
                {
                    NewReportWizard wizard = new NewReportWizard(_FormsMgr);
                    wizard.Report = report;
                    wizard.ShowDialog(_FormsMgr.AppWindow);

                    //Re-inventory the reports and webshots.
                    CollectReports();
                    CollectWebShots();
                    DisplayReports();
                }
            }
            catch (Exception)
            {
                RenmeLix.BasicUI.MessageBox.Show(this,
                    "Report '" + sName + "' not found for this analysis.",
                    "Edit Report",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        #endregion
        #region Events
        /// <summary>
        /// Collect reports and then display them here.
        /// </summary>
        protected override void OnLoad(System.EventArgs e)
        {
            // The form is tied to the application window by its handle before the lists are built;
            // OnClosing removes that owner link.
            GUIHelper.SetOwnerWindow(this, _FormsMgr.AppWindowHandle);
            this.CollectReports();
            this.CollectWebShots();
            this.DisplayReports();

            // base.OnLoad runs last, so subscribers to the Load event see a grid that is already
            // filled.
            base.OnLoad(e);
        }
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            GUIHelper.ClearOwner(this);
            base.OnClosing(e);
        }
        /// <summary>
        /// Open whatever report or webshot we just clicked on.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            LinkLabel lbl = null;
            CVReportInfo info = null;
            // This handler is attached only to report links in DisplayReports, so the Tag cast to
            // CVReportInfo matches.
            lbl = (LinkLabel)sender;
            info = (CVReportInfo)lbl.Tag;
            info.Open();
        }
        private void LinkMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                CVReportInfo info = null;
                RenmeLix.Analysis.ICVAnalysis analysis = this.Analysis;
                RenmeLix.Analysis.ICVReport rpt = null;
                // Storing the link lets the menu item handlers act on it after the menu has
                // closed.
                this._SelectedLink = (LinkLabel)sender;
                if (this._SelectedLink != null && this._SelectedLink.Tag != null)
                {
                    info = (CVReportInfo)this._SelectedLink.Tag;
                    // Edit is enabled only for a report still registered in the analysis whose
                    // type is ScenarioDetail. Entries that exist only as folders can still be
                    // opened or deleted.
                    if (analysis.Reports.Contains(info.Name))
                    {
                        rpt = analysis.Reports[info.Name];
                        if (rpt.ReportType == RenmeLix.Analysis.ecv_ReportType.ScenarioDetail ||
                            rpt.ReportType == RenmeLix.Analysis.ecv_ReportType.ScenarioDetail ||
                            rpt.ReportType == RenmeLix.Analysis.ecv_ReportType.ScenarioDetail)
                            this.mnuEditReport.Enabled = true;
                        else
                            this.mnuEditReport.Enabled = false;
                    }
                    else
                        this.mnuEditReport.Enabled = false;

                    // The menu appears at the mouse position, measured relative to the clicked
                    // link.
                    this.ReportMenu.Show((LinkLabel)sender, new System.Drawing.Point(e.X, e.Y));
                }
            }
        }
        /// <summary>
        /// Open whatever report or webshot we just clicked on.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void WSLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            LinkLabel lbl = null;
            CVWebShotInfo info = null;
            lbl = (LinkLabel)sender;
            // This handler is attached only to webshot links, so the Tag cast to CVWebShotInfo
            // matches.
            info = (CVWebShotInfo)lbl.Tag;
            info.Open();
        }

        private void WSLinkMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                RenmeLix.Analysis.ICVAnalysis analysis = this.Analysis;
                this._SelectedLink = (LinkLabel)sender;
                if (this._SelectedLink != null && this._SelectedLink.Tag != null)
                {
                    // A webshot that is no longer valid can still be deleted but not opened.
                    if (((CVWebShotInfo)this._SelectedLink.Tag).IsValid)
                    {
                        this.mnuOpenWS.Enabled = true;
                        this.mnuDeleteWS.Enabled = true;
                    }
                    else
                    {
                        this.mnuOpenWS.Enabled = false;
                        this.mnuDeleteWS.Enabled = true;
                    }
                    this.WebShotMenu.Show((LinkLabel)sender, new System.Drawing.Point(e.X, e.Y));
                }
            }
        }

        /// <summary> Creates a new report.
        /// </summary>
        private void btnNew_Click(object sender, System.EventArgs e)
        {
            NewReport();
        }

        /// <summary> Handles the HELP button
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            OnHelp(108);
        } // btnHelp_Click

        private void VScroll_ValueChanged(object sender, EventArgs e)
        {
            // Each scroll step moves the panel up by one 20-pixel row, matching the fixed row
            // height in DisplayReports. For example, a value of 3 sets Top to -60.
            pnlRecent.Top = -(VScroll.Value * 20);
        }

        /// <summary>
        /// Runs when the form resize stretches the anchored panel, and also when DisplayReports
        /// sets its Height. Links get the width less 102, date labels move to 100 pixels from the
        /// right edge, and the overflow count and scroll bar are recomputed in the same way as in
        /// DisplayReports.
        /// </summary>
        private void pnlRecent_SizeChanged(object sender, EventArgs e)
        {
            int cnt = 0;
            foreach(Control ctrl in pnlRecent.Controls)
            {
                // LinkLabel derives from Label, so it has to be tested first; otherwise links
                // would be moved like date labels.
                if(ctrl is LinkLabel)
                {
                    ctrl.Width = pnlRecent.Width - 102;
                    if(ctrl.Bottom > pnlRecentScroll.Height)
                        cnt += 1;
                }
                else if(ctrl is Label)
                    ctrl.Left = pnlRecent.Width - 100;
            }

            //Reset scrolling if recordsets == 0
            if(cnt == 0)
            {
                pnlRecent.Top = 0;
                VScroll.Enabled = false;
            }
            else
            {
                //Adjust old value if necessary.
                if(VScroll.Value.CompareTo(cnt) > 0)
                    VScroll.Value = cnt;
                VScroll.Maximum = cnt;
                VScroll.Enabled = true;
            }
        }

        /// <summary> Deletes a report from the reports folder.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuDeleteReport_Click(object sender, EventArgs e)
        {
            CVReportInfo info = null;
            bool Deleted = false;

            if(_SelectedLink != null && _SelectedLink.Tag != null)
            {
                info = (CVReportInfo)_SelectedLink.Tag;

                // The flag marks a report that is not registered in the analysis. Only for such a
                // report does this handler re-inventory the grid itself.
                if (!Analysis.Reports.Contains(info.Name))
                {
                    Deleted = true;
                }

                // Delete asks the user to confirm. False means the folder could not be removed,
                // and the message then names that folder. Declining also returns true, so an
                // unregistered entry is re-inventoried even when nothing was removed.
                if(info.Delete() == false)
                {
                    RenmeLix.BasicUI.MessageBox.Show(this,
                        CVResourceLoader.CreateString("msg_cantdeletereport", info.Folder),
                        CVResourceLoader.LoadString("title_deletereport"),
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                        MessageBoxDefaultButton.Button1, null, 400, true);
                    return;
                }

                // Do this so that UI shows his processing.
                Application.DoEvents();

                // Update grid only is he did a hard delete.
                if(Deleted == true)
                {
                    this.CollectReports();
                    this.CollectWebShots();
                    this.DisplayReports();
                }
                // The selection is cleared whether or not the grid was rebuilt.
                this._SelectedLink = null;
            }
        }

        /// <summary> Deletes a WebShot from the WebShots folder, after prompting.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuDeleteWS_Click(object sender, EventArgs e)
        {
            CVWebShotInfo info = null;
            bool Deleted = false;
            
            if (_SelectedLink != null && _SelectedLink.Tag != null)
            {
                info = (CVWebShotInfo)_SelectedLink.Tag;

                // A webshot whose folder is already gone skips the prompt and counts as deleted,
                // so the refresh below drops its row.
                if (!info.FolderExists)
                {
                    Deleted = true;
                }

                // The short-circuit && shows the confirmation only when the folder still exists,
                // and deletes only on a Yes answer.
                if (Deleted == false &&
                    RenmeLix.BasicUI.MessageBox.Show(this, 
                   RenmeLix.Utility.CVResourceLoader.CreateString("msg_msg_ConfirmWSDelete",
                   info.Title, info.Folder, System.Environment.NewLine),
                   RenmeLix.Utility.CVResourceLoader.LoadString("msg_title_ConfirmWSDelete"),
                   MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                   MessageBoxDefaultButton.Button1, null, 0, true) == DialogResult.Yes)
                {
                    // A failed delete reuses the report-deletion message and title resources,
                    // naming the webshot folder.
                    if(info.Delete() == false)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this,
                            CVResourceLoader.CreateString("msg_cantdeletereport", info.Folder),
                            CVResourceLoader.LoadString("title_deletereport"),
                            MessageBoxButtons.OK, MessageBoxIcon.Asterisk,
                            MessageBoxDefaultButton.Button1, null, 400, true);
                    }
                    else // we deleted it.
                    {
                        Deleted = true;
                    }
                }

                // Update grid only if we deleted it or it was already removed.
                if (Deleted == true)
                {
                    // Do this so that UI shows his processing.
                    Application.DoEvents();

                    // The full re-inventory rebuilds every row. The selection is cleared because
                    // its control has been removed from the panel.
                    this.CollectReports();
                    this.CollectWebShots();
                    this.DisplayReports();
                    this._SelectedLink = null;
                }
            }
        }

        /// <summary> Opens a report by popping up a browser window for it.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuOpenReport_Click(object sender, EventArgs e)
        {
            CVReportInfo info = null;
            if(_SelectedLink != null && _SelectedLink.Tag != null)
            {
                info = (CVReportInfo)_SelectedLink.Tag;
                info.Open();
            }
        }

        /// <summary> Opens a WebShot by popping up a browser for it.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuOpenWS_Click(object sender, EventArgs e)
        {
            CVWebShotInfo info = null;
            if (_SelectedLink != null && _SelectedLink.Tag != null)
            {
                info = (CVWebShotInfo)_SelectedLink.Tag;
                info.Open();
            }
        }

        /// <summary> Edits a report.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mnuEditReport_Click(object sender, EventArgs e)
        {
            CVReportInfo info = null;
            if (_SelectedLink != null && _SelectedLink.Tag != null)
            {
                info = (CVReportInfo)_SelectedLink.Tag;
                // EditReport handles lookup failures itself, so this handler only passes on the
                // selected entry.
                EditReport(info);
            }
        }
        #endregion

        #region Table_Events

        private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            // Only Report components trigger a refresh; any other component type is ignored.
            if (e.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Report)
            {
                this.CollectReports();
                this.CollectWebShots();
                this.DisplayReports();
            }
        }

        private void _Analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            // Mirrors the added handler, so a report removed from the analysis disappears from the
            // grid on the next rebuild.
            if (e.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Report)
            {
                this.CollectReports();
                this.CollectWebShots();
                this.DisplayReports();
            }
        }

        #endregion

    }

    /// <summary>
    /// Information about a report.
    /// </summary>
    public class CVReportInfo
    {
        /// <summary>
        /// Report name, taken from the report folder name or the registered report name; it is the
        /// key used with Analysis.Reports.
        /// </summary>
        private string _sName;
        /// <summary>
        /// Full path of the report file, such as Reports/Sales/Report.htm under the analysis path.
        /// Folder and Delete derive the directory from it.
        /// </summary>
        private string _sPath;
        /// <summary>
        /// Creation time of the report file, or the time the entry was built when no file was
        /// found.
        /// </summary>
        private DateTime _Created;
        /// <summary>
        /// Used by Delete to reach the application window for the prompt and to unregister the
        /// report.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _Analysis;

        /// <summary>
        /// Contructor.
        /// </summary>
        /// <param name="sName"></param>
        /// <param name="sPath"></param>
        public CVReportInfo(RenmeLix.Analysis.ICVAnalysis analysis, string sName, string sPath, DateTime dCreated)
        {
            _sName = sName;
            _sPath = sPath;
            _Created = dCreated;
            _Analysis = analysis;
        }
        /// <summary>
        /// Return the date this report was created.
        /// </summary>
        public DateTime CreateDate
        {
            get { return _Created; }
        }
        /// <summary>
        /// Return the report name.
        /// </summary>
        public string Name
        {
            get { return _sName; }
        }

        /// <summary>
        /// Return the path to the report file.
        /// </summary>
        public string Path
        {
            get { return _sPath; }
        }

        /// <summary>
        /// Returns the report folder (removes the 'report.htm' part of the path.
        /// </summary>
        public string Folder
        {
            get 
            {
                // Example: a path ending in Reports/Sales/Report.htm gives the path up to
                // Reports/Sales. A path with no separator gives an empty string, which Delete
                // treats as nothing to remove.
                string sFolder = "";
                int idx = 0;
                idx = _sPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar);
                if (idx >= 0)
                    sFolder = _sPath.Substring(0, idx);
                return sFolder;
            }
        }

        /// <summary>
        /// Open the report.
        /// </summary>
        public void Open()
        {
            // Process.Start hands the path to the shell, which opens the file with the program
            // associated with its extension. Any failure, such as a missing file, becomes an error
            // message instead of an exception.
            try 
            { System.Diagnostics.Process.Start(this._sPath); }
            catch(Exception e)
            {
                MessageBox.Show("Unable to open report.  Some report files may be missing.", "Open Report",
                MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Delete the report folder and unregister the report, after prompting the user.
        /// </summary>
        /// <returns></returns>
        public bool Delete()
        {
            string sFolder = null;

            // The folder is read before prompting, so the confirmation names the directory that
            // the recursive delete would remove.
            sFolder = this.Folder;

            if(RenmeLix.BasicUI.MessageBox.Show(this._Analysis.Application.FormsManager.AppWindow,
                CVResourceLoader.CreateString("msg_confirmreportdelete", this.Name, this.Folder),
                CVResourceLoader.LoadString("title_deletereport"),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                MessageBoxDefaultButton.Button1, null, 400, true) == DialogResult.Yes)
            {
                // Delete the folder, contents, everything!
                try
                {
                    // The recursive delete removes the folder and everything in it. An empty
                    // folder string skips the delete and goes straight to unregistering.
                    if (sFolder.Length > 0)
                        System.IO.Directory.Delete(sFolder, true);
                }
                catch (DirectoryNotFoundException)
                {
                    // The folder is already gone, so only the entry is left to remove.
                }
                catch (Exception e)
                {
                    // Any other exception, such as access being denied or a file being in use,
                    // ends here with false, which mnuDeleteReport_Click turns into a message
                    // naming the folder.
                    return false;
                }
                // Reached only when the folder is gone, so a failed delete keeps the report.
                try
                {
                    // Unregister the report from the analysis.
                    ((RenmeLix.Analysis.ICVCollection)_Analysis.Reports).Remove(this.Name);
                }
                catch (Exception e)
                {
                }
            } // end if deletion is confirmed.
            // The result is true when the user declines; only a failed folder delete gives false.
            return true;

        } // CVreportInfo - Delete

    } // CVReportInfo

} // Namespace: RenmeLix.AnalysisUI
