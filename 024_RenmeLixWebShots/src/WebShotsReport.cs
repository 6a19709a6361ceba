/*
 * Builds a WebShots web presentation on disk from the wizard's settings and the processed
 * analysis. MakeReport first checks that the key output files can be opened for writing, then runs
 * a WebShotsProcessor to get the analysis data. It then writes the main page from an embedded
 * template, the help page with its support files and images, and, when asked, copies of the linked
 * report folders. Last, it saves an XML data file whose sections are built one by one by the
 * private Create*Node helpers, each reading WSData and the processed data. The progress bar and
 * wait cursor are shown and hidden around these steps. Any failure is caught at the top: an error
 * is shown and null is returned, while open output files give the string "UNWRITABLE".
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Drawing;
using System.Diagnostics;

using RenmeLix.Analysis;

using RenmeLix.BasicUI;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

using RenmeLix.Utility;

namespace RenmeLix.WebShots
{
	public class WebShotsReport : CVReport
	{
        /// <summary>
        /// These folder names are used in two ways: as subfolder names on disk, and as the start of
        /// relative paths written into the XML (for example "images/&lt;logo&gt;" and
        /// "reports/..."). Changing one changes both, so the disk layout and the links stay in
        /// step.
        /// </summary>
        public static string ImageFolderName = "images";
        public static string ResourcesFolderName = "resources";
        public static string ReportsFolderName = "reports";

		/// <summary>
		/// Starts at 0 in the main constructor and is reached only through the Index and
		/// IndexString properties.
		/// </summary>
		private int _iElementIndex;
		private WebShotsWizard _Parent;
		private string _sReportName;
		private ecv_ReportType _sReportType;
		private WebShotsData _WebShotsData;
        /// <summary>
        /// The executing assembly, whose manifest resources GetStream and GetStreamImage read. Each
        /// constructor assigns it.
        /// </summary>
        System.Reflection.Assembly myAssembly;

        #region Constructors
        /// <summary>
        /// Chains to the main constructor with the WebShots report type. sReportName becomes the
        /// file name joined to the base folder in the path MakeReport returns.
        /// </summary>
        public WebShotsReport(ICVAnalysis analysis, WebShotsWizard Opener, WebShotsData WSData, string sReportName)
            : this(analysis, Opener, WSData, sReportName, ecv_ReportType.WebShots)
        {
            myAssembly = System.Reflection.Assembly.GetExecutingAssembly(); ;
        }
        /// <summary>
        /// Uses "WebShots.html" as the report name, and that name forms the path returned by
        /// MakeReport.
        /// </summary>
        public WebShotsReport(ICVAnalysis analysis, WebShotsWizard Opener, WebShotsData WSData)
            : this(analysis, Opener, WSData, "WebShots.html", ecv_ReportType.WebShots)
        {
            myAssembly = System.Reflection.Assembly.GetExecutingAssembly(); ;
        }
        /// <summary>
        /// Name of the XML data file. It is written into the resources folder, and it is one of the
        /// three files checked for being open before anything is written.
        /// </summary>
        private string _outputXmlFileName = "WebShotsElementsData.xml";
        /// <summary>
        /// Main constructor. The name and type go to the base report. The wizard is kept as the
        /// owner window for message boxes and error dialogs, and WSData supplies every folder,
        /// title and selection used later.
        /// </summary>
        public WebShotsReport(ICVAnalysis analysis, WebShotsWizard Opener, WebShotsData WSData, string sReportName, ecv_ReportType sReportType)
            : base(analysis, sReportName, sReportType)
        {
            _iElementIndex = 0;

            _Parent = Opener;
            _WebShotsData = WSData;
            _sReportName = sReportName;
            _sReportType = sReportType;

            myAssembly = System.Reflection.Assembly.GetExecutingAssembly(); ;
        }
        #endregion


        #region Properties
        /// <summary>
        /// The element index has no other use in the methods shown here.
        /// </summary>
        private int Index
        {
            set { _iElementIndex = value; }
            get { return _iElementIndex; }
        }

        /// <summary>
        /// Decimal text of the element index, for example "0" straight after construction.
        /// </summary>
        private string IndexString
        {
            get { return System.Convert.ToString(_iElementIndex); }
        }

        private WebShotsWizard Parent
        {
            get { return _Parent; }
        }

        private WebShotsData WSData
        {
            get { return _WebShotsData; }
        }

        private string ReportName
        {
            get { return _sReportName; }
        }
        #endregion


        #region Public Functions
        /// <summary>
        /// Passes the stored analysis, wizard, data, name and type to the main constructor, so the
        /// clone's element index starts again at 0.
        /// </summary>
        public override ICVReport Clone()
        {
            return new WebShotsReport(Analysis, _Parent, _WebShotsData, _sReportName, _sReportType);
        }

        /// <summary>
        /// Embedded resource names are the fixed prefix plus the given name, for example
        /// "WebShots.css" becomes "RenmeLix.WebShots.Web_Files.WebShots.css".
        /// GetManifestResourceStream returns null when no resource has that name.
        /// </summary>
        private Stream GetStream(string sResource)
        {
            return myAssembly.GetManifestResourceStream("RenmeLix.WebShots.Web_Files." + sResource);
        }

        /// <summary>
        /// Same lookup as GetStream, but under the Web_Images prefix.
        /// </summary>
        private Stream GetStreamImage(string sResource)
        {
            return myAssembly.GetManifestResourceStream("RenmeLix.WebShots.Web_Images." + sResource);
        }

        /// <summary>
        /// Public entry point that gives callers outside the class access to the protected
        /// MakeReport.
        /// </summary>
        public string MakeWSReport()
        {
            return MakeReport();
        }


        /// <summary>
        /// The Folder argument is ignored. The output location always comes from
        /// WSData.WebShotsFolder and WSData.WebShotsTitle.
        /// </summary>
        protected override string MakeReport(string Folder)
        {
            return MakeReport();
        }

        /// <summary>
        /// Make a WebShots report and HTML files using WebShot selections from the
        /// wizard and content from the HTML format report. This function can be used
        /// to set values and make reports from external applications such as VB.
        /// </summary>
        /// <returns></returns>
        protected string MakeReport()
        {
            // This outer try turns every failure, including the wrapped exceptions thrown by the
            // inner blocks, into an error dialog followed by a null return.
            try
            {
                WebShots analysisData = null;                

                HTMLReport pLayersReport = null;
                HTMLReport pMachineReport = null;

                string sBaseFolder;
                string sHTMLFolder;
                string sDataFolder;
                string sGeneralFolder;
                string sWSResourceFolder;
                string sReportFolder;

                System.IO.Stream pMachineStream = null;
                System.IO.Stream pMachineResourceStream = null;

                // Range of the second progress bar. It is recomputed below before that bar is
                // shown.
                int totalSteps = 1;

                // Any earlier bar is cleared first. The new bar's range 0..92 only has to cover
                // the Increment calls made by TestFile.
                RenmeLix.BasicUI.ProgressBar.HideProgressBar();
                RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Testing for open files", "Searching...", 0, 92, true);
                RenmeLix.BasicUI.WaitCursor.Show();
                Application.DoEvents();

                // TEST FOR FILES THAT MAY BE OPEN
                sBaseFolder = System.IO.Path.Combine(WSData.WebShotsFolder, WSData.WebShotsTitle);
                // The base folder is WebShotsFolder joined with WebShotsTitle. For example, folder
                // C:\Out and title Demo give C:\Out\Demo, with images, reports and resources below
                // it.
                sHTMLFolder = System.IO.Path.Combine(sBaseFolder, ImageFolderName);
                sGeneralFolder = System.IO.Path.Combine(sBaseFolder, ReportsFolderName);
                sWSResourceFolder = System.IO.Path.Combine(sBaseFolder, ResourcesFolderName);
                // The three checks are joined by a short-circuit OR, so checking stops at the
                // first file that cannot be opened. A missing file counts as writable.
                if (TestFile(sBaseFolder, "index.htm") == false ||
                    TestFile(sBaseFolder, "WebShots.html") == false ||
                    TestFile(sWSResourceFolder, this._outputXmlFileName) == false)
                {
                    // returns false if file is open, ArcGIS does not return an error on File.OpenWrite.
                    RenmeLix.BasicUI.WaitCursor.Clear();
                    // The message box is owned by the wizard and offers only OK. The method then
                    // returns the "UNWRITABLE" marker instead of a path, while failures caught
                    // further down return null.
                    RenmeLix.BasicUI.MessageBox.Show(Parent, WSResourceLoader.CreateString("msg_msg_FilesOpen", Environment.NewLine), WSResourceLoader.LoadString("msg_title_FilesOpen"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, null, 0, true);
                    return "UNWRITABLE";
                }
                // Hides the file-test bar before processing so the processor runs without that bar
                // on screen.
                RenmeLix.BasicUI.ProgressBar.HideProgressBar();

                // The processor gets the wizard and the settings. Its result supplies the
                // scenarios, WebShots, legend images and map scale that the XML sections read.
                WebShotsProcessor WSProcess = new WebShotsProcessor(Parent, WSData);

                analysisData = WSProcess.ProcessAnalysis();            

                //**************************
                // Process the WebShotsElementsData.xml file.
                totalSteps = 1;

                // totalSteps ends at 3, giving room for the two progress.Increment calls made
                // later in this method.
                totalSteps++;
                totalSteps++;

                RenmeLix.BasicUI.ProgressBar.HideProgressBar();
                RenmeLix.BasicUI.ProgressBar.ShowProgressBar("Processing WebShots Presentation", "Processing...", 0, totalSteps, true);
                // The instance is fetched after ShowProgressBar, so the Increment calls below go
                // to this new bar.
                RenmeLix.BasicUI.ProgressBar progress = RenmeLix.BasicUI.ProgressBar.Instance;
                RenmeLix.BasicUI.WaitCursor.Show();
                Application.DoEvents();
                
                try
                {
                    // If WebShots report was in the cvReports collection, it will cause the reports
                    // to be opened twice if they are not set to linked and re-written very first
                    // time they are opened.  This method prevents this by making sure this report is not
                    // in the report collection.
                    if (WSData.Analysis.Reports.Contains(WSData.WebShotsTitle))
                    {
                        WSData.Analysis.Reports.Remove(WSData.WebShotsTitle);
                    }

                    // The main page is written as WebShots.html in the base folder, and its
                    // content comes from the embedded template of the same name.
                    pMachineReport = new HTMLReport(sBaseFolder, "WebShots.html");

                    pMachineResourceStream = GetStream("WebShots.html");
                    pMachineReport.Template = pMachineResourceStream;

                    // This is the same path as sWSResourceFolder, base\resources. The help page
                    // and the XML file both go there.
                    sDataFolder = System.IO.Path.Combine(sBaseFolder, WebShotsReport.ResourcesFolderName);

                    // The help page uses the embedded WebShots_Help.htm as its template and is
                    // saved into the resources folder.
                    pLayersReport = new HTMLReport(sDataFolder, "WebShots_Help.htm");
                    pMachineStream = GetStream("WebShots_Help.htm");
                    pLayersReport.Template = pMachineStream;
                }
                catch (Exception ex)
                {
                    // A failure while loading a template is wrapped with a localized message. The
                    // outer catch then reports it.
                    throw new Exception(WSResourceLoader.LoadString("err_Report_MakeReport_LoadTemplate"), ex);
                }

                progress.Increment("...exporting application files");

                RenmeLix.BasicUI.WaitCursor.Show();
                Application.DoEvents();
                try
                {
                    progress.Increment("...constructing WebShots presentation");

                    RenmeLix.BasicUI.WaitCursor.Show();
                    Application.DoEvents();

                    #region Insert HTML tag content into WebShots.html

                    #region Resources folder.
                    //***********************************************************
                    // Make sure the resources folder exists.
                    if (!System.IO.Directory.Exists(sDataFolder))
                    {
                        // The folder must exist before the help report and the XML file are saved
                        // into it. CreateDirectory also creates any missing parent folders,
                        // including the base folder.
                        System.IO.Directory.CreateDirectory(sDataFolder);
                    }                    
                    #endregion

                    #region WebShotsTitle tags.
                    //***********************************************************
                    // WebShots title
                    pMachineReport.AddText(WSData.WebShotsTitle, "WebShotsTitle");
                    // The title text is placed at the "WebShotsTitle" tag of the main template
                    // before the page is saved.
                    pMachineReport.SaveReport();
                    #endregion

                    #region Application files
                    // These two embedded files are written straight into the base folder. Their
                    // names match the index.htm and WebShots.html files checked earlier.
                    WSResourceLoader.SaveResource("Web_Files.index.htm", System.IO.Path.Combine(sBaseFolder, "index.htm"));
                    WSResourceLoader.SaveResource("Web_Files.WebShots.swf", System.IO.Path.Combine(sBaseFolder, "WebShots.swf"));
                    #endregion

                    #endregion

                    #region LayersReport html.
                    // Styles, scripts and help sub-pages are attached to the help report from
                    // embedded streams before it is saved.
                    pLayersReport.AddFile("WebShots.css", this.GetStream("WebShots.css"));
                    pLayersReport.AddFile("AC_OETags.js", this.GetStream("AC_OETags.js"));

                    pLayersReport.AddFile("history.css", this.GetStream("history.css"));
                    pLayersReport.AddFile("history.js", this.GetStream("history.js"));
                    pLayersReport.AddFile("historyFrame.html", this.GetStream("historyFrame.html"));

                    pLayersReport.AddFile("WebShots_Help_Assumptions.htm", this.GetStream("WebShots_Help_Assumptions.htm"));
                    pLayersReport.AddFile("WebShots_Help_HowToUseWebShots.htm", this.GetStream("WebShots_Help_HowToUseWebShots.htm"));
                    pLayersReport.AddFile("WebShots_Help_WebShotsHelp.htm", this.GetStream("WebShots_Help_WebShotsHelp.htm"));
                    pLayersReport.AddFile("WebShots_Help_WhatAreWebShots.htm", this.GetStream("WebShots_Help_WhatAreWebShots.htm"));
                    pLayersReport.AddFile("WebShots_Help_WhatIsScenario.htm", this.GetStream("WebShots_Help_WhatIsScenario.htm"));

                    // Help images go to base\images, the same folder used for the logo images
                    // written by CreateGeneralInfoNode.
                    CopyHelpImages(sHTMLFolder);
                    #endregion

                    // Saved only after every support file has been attached above.
                    pLayersReport.SaveReport();

                    // Only reports marked Checked are copied. Each one goes from its Folder into
                    // reports\<Name>. CreateReportsNode applies the same flag and the same filter
                    // when it lists the links.
                    if (WSData.LinkToReports == true)
                    {
                        foreach (WSReportInfo reportInfo in WSData.GetReports(false))
                        {
                            if (reportInfo.Checked == true)
                            {
                                sReportFolder = System.IO.Path.Combine(sGeneralFolder, reportInfo.Name);
                                CopyDirectory(reportInfo.Folder, sReportFolder);
                            }
                        }
                    }                    

                    #region Process _myWebShotsElementsData.xml file.

                    // The document has a UTF-8 declaration and one WSData root. Its sections are
                    // appended in a fixed order: General, Scenarios, Assumptions, WebShotItems,
                    // Indicators, Charts, Map, Layers, Reports.
                    XmlDocument xmlDocument = new XmlDocument();
                    xmlDocument.AppendChild(xmlDocument.CreateXmlDeclaration("1.0", "utf-8", null));
                    XmlNode node = xmlDocument.CreateElement("WSData");
                    xmlDocument.AppendChild(node);

                    // Building the General section also saves the logo images into the images
                    // folder, so it has effects on disk as well as in the XML.
                    node.AppendChild(CreateGeneralInfoNode(xmlDocument, sHTMLFolder));

                    node.AppendChild(CreateScenariosNode(xmlDocument, analysisData));

                    node.AppendChild(CreateAssumptionsNode(xmlDocument, analysisData));

                    node.AppendChild(CreateWebShotItemsNode(xmlDocument));

                    node.AppendChild(CreateIndicatorsNode(xmlDocument, analysisData));

                    node.AppendChild(CreateChartsNode(xmlDocument, analysisData));

                    node.AppendChild(CreateMapNode(xmlDocument, analysisData));

                    node.AppendChild(CreateLegendsNode(xmlDocument, analysisData));
                    
                    // The reports folder name is passed as the prefix for the relative links,
                    // which matches where the checked reports were copied above.
                    node.AppendChild(CreateReportsNode(xmlDocument, WebShotsReport.ReportsFolderName));

                    // The path is joined with a literal backslash. The file name is the same one
                    // checked by TestFile at the start.
                    xmlDocument.Save(sWSResourceFolder + "\\" + _outputXmlFileName);
                    #endregion

                    GC.Collect();
                    RenmeLix.BasicUI.ProgressBar.HideProgressBar();
                }
                catch (Exception ex)
                {
                    // A failure while writing files or building the XML is wrapped with a
                    // localized message and passed to the outer catch.
                    throw new Exception(WSResourceLoader.LoadString("err_Report_MakeReport_ProcessHTML"), ex);
                }

                // The returned name is the one given to the constructor, while the template page
                // written above is always named WebShots.html. The two match only with the default
                // name.
                return System.IO.Path.Combine(sBaseFolder, this.ReportName);
            }
            catch (Exception e)
            {
                // The bar is hidden before the error dialog appears. Execution then falls through
                // to return null.
                RenmeLix.BasicUI.ProgressBar.HideProgressBar();
                CVError.ShowError(this.Parent, WSResourceLoader.LoadString("err_Report_MakeReport"), e);
            }

            return null;
        }

        // Copy the images needed by the help content to the xml images folder.
        private void CopyHelpImages(string sImageFolder)
        {
            // Each embedded image is loaded by its Web_Images resource name and saved under the
            // same file name in the given folder. Image.Save throws if the folder does not exist,
            // and that exception reaches MakeReport's inner catch.
            Bitmap image454tree = WSResourceLoader.LoadBitmap("Web_Images.454tree.png");
            image454tree.Save(System.IO.Path.Combine(sImageFolder, "454tree.png"));
            Bitmap imageAssumptions16 = WSResourceLoader.LoadBitmap("Web_Images.Assumptions-16.gif");
            imageAssumptions16.Save(System.IO.Path.Combine(sImageFolder, "Assumptions-16.gif"));
            Bitmap imageBack2Top = WSResourceLoader.LoadBitmap("Web_Images.Back2Top.gif");
            imageBack2Top.Save(System.IO.Path.Combine(sImageFolder, "Back2Top.gif"));
            Bitmap imageBack2Top_down = WSResourceLoader.LoadBitmap("Web_Images.Back2Top_down.gif");
            imageBack2Top_down.Save(System.IO.Path.Combine(sImageFolder, "Back2Top_down.gif"));
            Bitmap imageBack2Top_highlight = WSResourceLoader.LoadBitmap("Web_Images.Back2Top_highlight.gif");
            imageBack2Top_highlight.Save(System.IO.Path.Combine(sImageFolder, "Back2Top_highlight.gif"));
            Bitmap imageCharts16 = WSResourceLoader.LoadBitmap("Web_Images.Charts-16.gif");
            imageCharts16.Save(System.IO.Path.Combine(sImageFolder, "Charts-16.gif"));            
            Bitmap imageHand16 = WSResourceLoader.LoadBitmap("Web_Images.Hand-16.gif");
            imageHand16.Save(System.IO.Path.Combine(sImageFolder, "Hand-16.gif"));
            Bitmap imageHelp16 = WSResourceLoader.LoadBitmap("Web_Images.Help-16.gif");
            imageHelp16.Save(System.IO.Path.Combine(sImageFolder, "Help-16.gif"));
            Bitmap imageHelp_SlideBack = WSResourceLoader.LoadBitmap("Web_Images.Help_SlideBack.png");
            imageHelp_SlideBack.Save(System.IO.Path.Combine(sImageFolder, "Help_SlideBack.png"));
            Bitmap imageHelp_SlideFirst = WSResourceLoader.LoadBitmap("Web_Images.Help_SlideFirst.png");
            imageHelp_SlideFirst.Save(System.IO.Path.Combine(sImageFolder, "Help_SlideFirst.png"));
            Bitmap imageHelp_SlideLast = WSResourceLoader.LoadBitmap("Web_Images.Help_SlideLast.png");
            imageHelp_SlideLast.Save(System.IO.Path.Combine(sImageFolder, "Help_SlideLast.png"));
            Bitmap imageHelp_SlideNext = WSResourceLoader.LoadBitmap("Web_Images.Help_SlideNext.png");
            imageHelp_SlideNext.Save(System.IO.Path.Combine(sImageFolder, "Help_SlideNext.png"));
            Bitmap imageHelpButton = WSResourceLoader.LoadBitmap("Web_Images.HelpButton.png");
            imageHelpButton.Save(System.IO.Path.Combine(sImageFolder, "HelpButton.png"));
            Bitmap imageIE_ActiveContentAlert = WSResourceLoader.LoadBitmap("Web_Images.IE_ActiveContentAlert.gif");
            imageIE_ActiveContentAlert.Save(System.IO.Path.Combine(sImageFolder, "IE_ActiveContentAlert.gif"));
            Bitmap imageIndicators16 = WSResourceLoader.LoadBitmap("Web_Images.Indicators-16.gif");
            imageIndicators16.Save(System.IO.Path.Combine(sImageFolder, "Indicators-16.gif"));
            Bitmap imageInformation16 = WSResourceLoader.LoadBitmap("Web_Images.information-16.png");
            imageInformation16.Save(System.IO.Path.Combine(sImageFolder, "information-16.png"));
            Bitmap imageLegend16 = WSResourceLoader.LoadBitmap("Web_Images.Legend-16.png");
            imageLegend16.Save(System.IO.Path.Combine(sImageFolder, "Legend-16.png"));
            Bitmap imageLock = WSResourceLoader.LoadBitmap("Web_Images.lock.gif");
            imageLock.Save(System.IO.Path.Combine(sImageFolder, "lock.gif"));
            Bitmap imageMapnav_zoom_minus = WSResourceLoader.LoadBitmap("Web_Images.mapnav_zoom_minus.png");
            imageMapnav_zoom_minus.Save(System.IO.Path.Combine(sImageFolder, "mapnav_zoom_minus.png"));
            Bitmap imageMapnav_zoom_plus = WSResourceLoader.LoadBitmap("Web_Images.mapnav_zoom_plus.png");
            imageMapnav_zoom_plus.Save(System.IO.Path.Combine(sImageFolder, "mapnav_zoom_plus.png"));
            Bitmap imageMinus = WSResourceLoader.LoadBitmap("Web_Images.minus.gif");
            imageMinus.Save(System.IO.Path.Combine(sImageFolder, "minus.gif"));
            Bitmap imageMovearrows = WSResourceLoader.LoadBitmap("Web_Images.movearrows.png");
            imageMovearrows.Save(System.IO.Path.Combine(sImageFolder, "movearrows.png"));
            Bitmap imagePlus = WSResourceLoader.LoadBitmap("Web_Images.plus.gif");
            imagePlus.Save(System.IO.Path.Combine(sImageFolder, "plus.gif"));
            Bitmap imageReports16 = WSResourceLoader.LoadBitmap("Web_Images.Reports-16.gif");
            imageReports16.Save(System.IO.Path.Combine(sImageFolder, "Reports-16.gif"));
            Bitmap imageReportsButton = WSResourceLoader.LoadBitmap("Web_Images.ReportsButton.png");
            imageReportsButton.Save(System.IO.Path.Combine(sImageFolder, "ReportsButton.png"));
            Bitmap imageResize = WSResourceLoader.LoadBitmap("Web_Images.resize.png");
            imageResize.Save(System.IO.Path.Combine(sImageFolder, "resize.png"));
            Bitmap imageScenarios16 = WSResourceLoader.LoadBitmap("Web_Images.Scenarios-16.gif");
            imageScenarios16.Save(System.IO.Path.Combine(sImageFolder, "Scenarios-16.gif"));
            Bitmap imageCVLoading = WSResourceLoader.LoadBitmap("Web_Images.CVLoading.gif");
            imageCVLoading.Save(System.IO.Path.Combine(sImageFolder, "CVLoading.gif"));
        }

        /// <summary>
        /// Builds the General section: title, description and author, an optional lastUpdate, the
        /// optional built-in logo, and the optional custom graphic. Each logo found is saved into
        /// imageFolder as it is added.
        /// </summary>
        private XmlNode CreateGeneralInfoNode(XmlDocument doc, string imageFolder)
        {
            XmlNode node = doc.CreateElement("General");

            node.AppendChild(MakeXmlElement(doc, "title", WSData.WebShotsTitle));
            node.AppendChild(MakeXmlElement(doc, "description", WSData.AnalysisInformation.WSDescription));
            node.AppendChild(MakeXmlElement(doc, "author", WSData.WebShotsAuthor));
            if (WSData.IncludeDateTime)
            {
                // The stamp is the current local long date, a space, then the short time, both in
                // the current culture's format.
                node.AppendChild(MakeXmlElement(doc, "lastUpdate", System.DateTime.Now.ToLongDateString() + " " + System.DateTime.Now.ToShortTimeString()));
            }

            Image cvLogoImage = null;
            // The built-in logo's resource path comes from a localized string. Trimming means an
            // entry of only spaces counts as no logo.
            string path = WSResourceLoader.LoadString("str_CVLogo").Trim();
            string fileName = Path.GetFileName(path);
            // The logo is used only when the path is non-empty and a resource stream exists for
            // it. Otherwise cvLogoImage stays null and no cvLogo elements are written.
            if ((path != "") && (WSResourceLoader.GetStream(path) != null))
            {
                cvLogoImage = WSResourceLoader.LoadBitmap(path);
                // The first seven characters of the file name are dropped before saving. A name
                // shorter than seven characters makes String.Remove throw
                // ArgumentOutOfRangeException.
                fileName = fileName.Remove(0, 7);
            }
            if (cvLogoImage != null)
            {
                // The image is saved to disk and disposed. The XML stores the relative path with a
                // forward slash, for example "images/<name>".
                cvLogoImage.Save(System.IO.Path.Combine(imageFolder, fileName));
                cvLogoImage.Dispose();
                cvLogoImage = null;
                node.AppendChild(MakeXmlElement(doc, "cvLogo", (ImageFolderName + "/" + fileName)));
                node.AppendChild(MakeXmlElement(doc, "cvLogoTitle", WSResourceLoader.LoadString("str_CVLogoTitle")));
                node.AppendChild(MakeXmlElement(doc, "cvLogoLink", WSResourceLoader.LoadString("str_CVLogoURL")));
            }

            // Always written, as "True" or "False", whether or not a graphic is then found.
            node.AppendChild(MakeXmlElement(doc, "includeCustomGraphic", WSData.AddGraphic.ToString()));
            if (WSData.AddGraphic)
            {
                cvLogoImage = null;
                // The custom graphic is first tried as an embedded resource, with the same
                // seven-character trim. If that gives nothing, it is loaded from disk. fileName
                // comes from the untrimmed path, while the trimmed path is used for loading.
                path = WSData.PathToGraphic.Trim();
                fileName = Path.GetFileName(WSData.PathToGraphic);
                if (path != "")
                {
                    if (WSResourceLoader.GetStream(path) != null)
                    {
                        cvLogoImage = WSResourceLoader.LoadBitmap(path);
                        fileName = fileName.Remove(0, 7);
                    }
                    if (cvLogoImage == null)
                    {
                        try
                        {
                            // Any loading error leaves cvLogoImage null, so the logo, logoTitle
                            // and logoLink elements are simply left out.
                            cvLogoImage = Image.FromFile(path);
                        }
                        catch (Exception)
                        {
                            cvLogoImage = null;
                        }
                    }
                }
                if (cvLogoImage != null)
                {
                    cvLogoImage.Save(System.IO.Path.Combine(imageFolder, fileName));
                    cvLogoImage.Dispose();
                    cvLogoImage = null;
                    node.AppendChild(MakeXmlElement(doc, "logo", (ImageFolderName + "/" + fileName)));
                    node.AppendChild(MakeXmlElement(doc, "logoTitle", WSData.WebShotsImageTitle));
                    node.AppendChild(MakeXmlElement(doc, "logoLink", WSData.WebShotsImageURL));
                }
            }

            return node;
        }

        /// <summary>
        /// Writes one Scenario entry per scenario in the processed data, in that order. The
        /// description comes from the wizard when set, and falls back to the scenario's own
        /// description.
        /// </summary>
        private XmlNode CreateScenariosNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Scenarios");

            XmlNode scenarioNode;
            string description;

            foreach (ICVScenario scenario in analysisData.Scenarios)
            {
                scenarioNode = doc.CreateElement("Scenario");
                scenarioNode.AppendChild(MakeXmlElement(doc, "name", scenario.Name));
                
                description = "";
                if (WSData.Scenarios.Contains(scenario.Name) == true)
                {
                    description = WSData.Scenarios[scenario.Name].WSDescription;
                }
                // An override that is present but empty also falls back to the analysis
                // description.
                if (String.IsNullOrEmpty(description))
                {
                    description = scenario.Description;
                }
                scenarioNode.AppendChild(MakeXmlElement(doc, "description", description));

                node.AppendChild(scenarioNode);
            }

            return node;
        }

        /// <summary>
        /// Writes one Assumption entry for each assumption chosen for the report that still exists
        /// in the analysis. Each entry has a name, a description, units, the list of allowed
        /// values, and one default value per scenario.
        /// </summary>
        private XmlNode CreateAssumptionsNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Assumptions");

            XmlNode assumptionNode;
            string value;
            ArrayList valuesList;
            WSAssumption sourceWSAssumption;
            ICVAssumption sourceAssumption;
            ICVValue cvValue;
            string stringValue;
            string assumptionName;

            foreach (WSDescriptionComponent wsComponent in WSData.ReportAssumptions)
            {
                assumptionNode = doc.CreateElement("Assumption");

                assumptionName = wsComponent.ComponentName;
                // The name element is built before the lookup. When the assumption is missing,
                // this partly built node is simply dropped.
                assumptionNode.AppendChild(MakeXmlElement(doc, "name", assumptionName));

                sourceAssumption = WSData.Analysis.Assumptions[assumptionName];
                // As with charts, an assumption no longer in the analysis is skipped without any entry.
                if (sourceAssumption == null)
                {
                    continue;
                }

                // A wizard description made only of spaces counts as empty, and the analysis
                // description is used instead.
                if (wsComponent.WSDescription.Trim() != "")
                {
                    value = wsComponent.WSDescription.Trim();
                }
                else
                {
                    value = sourceAssumption.Description;
                }
                assumptionNode.AppendChild(MakeXmlElement(doc, "description", value));

                assumptionNode.AppendChild(MakeXmlElement(doc, "units", sourceAssumption.Units));

                // When the assumption has WebShot settings, its value list is joined with commas.
                // For example, items 1, 2 and 5 give "1,2,5". A null or empty list, or no settings
                // at all, gives "".
                sourceWSAssumption = WSData.WSAssumptions.Item(sourceAssumption);
                value = "";
                if (sourceWSAssumption != null)
                {
                    valuesList = sourceWSAssumption.UseValuesList;
                    if (valuesList != null)
                    {
                        if (valuesList.Count > 0)
                        {
                            foreach (string item in valuesList)
                            {
                                value += item + ",";
                            }
                            // Removes the comma left after the last item. This runs only when the
                            // list had at least one item, so the string is never empty here.
                            value = value.Remove((value.Length - 1));
                        }
                    }
                }
                assumptionNode.AppendChild(MakeXmlElement(doc, "values", value));

                value = "";
                // Default values follow the order of the processed scenarios. They come from the
                // WebShot defaults keyed by scenario name when settings exist, and otherwise from
                // the analysis value for each scenario.
                if (sourceWSAssumption != null)
                {
                    foreach (ICVScenario scenario in analysisData.Scenarios)
                    {
                        value += sourceWSAssumption.WebShotDefaultsHash[scenario.Name] + ",";
                    }
                }
                else
                {
                    foreach (ICVScenario scenario in analysisData.Scenarios)
                    {
                        cvValue = sourceAssumption.GetValue(scenario);
                        if (cvValue.ValueType == ecv_ValueType.Number)
                        {
                            // Numeric values are rounded to the assumption's Decimals by
                            // WebShotsProcessor.RoundCVValue. Other value types use their string
                            // form.
                            stringValue = (WebShotsProcessor.RoundCVValue(cvValue, sourceAssumption.Decimals).ToString());
                        }
                        else
                        {
                            stringValue = cvValue.AsString();
                        }
                        value += stringValue + ",";
                    }
                }
                // The trailing comma is removed only when the text is longer than one character.
                // "3,4," becomes "3,4", but a lone "," from a single empty value stays ",", and no
                // scenarios leaves "".
                if (value.Length > 1)
                {
                    value = value.Remove((value.Length - 1));
                }
                assumptionNode.AppendChild(MakeXmlElement(doc, "defaultvalues", value));

                node.AppendChild(assumptionNode);
            }

            return node;
        }

        /// <summary>
        /// Writes one Indicator entry per report indicator that still exists. Its data holds, for
        /// each scenario and each WebShot, the indicator value produced by each option of that
        /// WebShot.
        /// </summary>
        private XmlNode CreateIndicatorsNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Indicators");

            XmlNode indicatorNode;
            XmlNode dataNode;
            XmlNode scenarioValuesNode;
            XmlNode valueNode;
            XmlNode dataValuesNode;
            string value;
            ICVIndicator indicator;
            string assumptionValueString;
            string indicatorName;
            bool includeValue;
            WebShotIndicators webShotsIndicators;

            foreach (WSDescriptionComponent component in WSData.ReportIndicators)
            {
                indicatorName = component.ComponentName;
                indicator = WSData.Analysis.Indicators[indicatorName];
                // As with charts, an indicator no longer in the analysis is skipped without any entry.
                if (indicator == null)
                {
                    continue;
                }

                indicatorNode = doc.CreateElement("Indicator");

                indicatorNode.AppendChild(MakeXmlElement(doc, "name", indicatorName));

                // The wizard description is trimmed. When it is empty, the indicator's own
                // description is used.
                value = component.WSDescription.Trim();
                if (String.IsNullOrEmpty(value))
                {
                    value = indicator.Description;
                }
                indicatorNode.AppendChild(MakeXmlElement(doc, "description", value));

                indicatorNode.AppendChild(MakeXmlElement(doc, "units", indicator.Units));

                // Groups are ordered scenario first, then WebShot. For example, 2 scenarios and 3
                // WebShots give up to 6 scenarioAssumptionValues groups.
                dataNode = doc.CreateElement("data");

                foreach (ICVScenario scenario in analysisData.Scenarios)
                {
                    foreach (WebShot webshot in analysisData.WebShotsArray)
                    {
                        scenarioValuesNode = doc.CreateElement("scenarioAssumptionValues");
                        scenarioValuesNode.AppendChild(MakeXmlElement(doc, "scenarioName", scenario.Name));

                        // A WebShot with no assumption is written with an empty assumptionName
                        // instead of being skipped.
                        assumptionValueString = (webshot.Assumption != null) ? webshot.Assumption.Name : "";
                        scenarioValuesNode.AppendChild(MakeXmlElement(doc, "assumptionName", assumptionValueString));

                        dataValuesNode = doc.CreateElement("values");

                        // A group is kept only if at least one option has indicator values for
                        // this scenario. Options returning null are left out.
                        includeValue = false;
                        foreach (WebShotOption option in webshot.OptionsArray)
                        {
                            webShotsIndicators = option.GetIndicatorValues(scenario);
                            if (webShotsIndicators != null)
                            {
                                valueNode = doc.CreateElement("value");

                                valueNode.AppendChild(MakeXmlElement(doc, "assumptionValue", option.ValueString));

                                // Each option gives its own indicator value for the scenario.
                                value = webShotsIndicators.GetValue(indicator);
                                valueNode.AppendChild(MakeXmlElement(doc, "itemValue", value));

                                dataValuesNode.AppendChild(valueNode);

                                includeValue = true;
                            }
                        }

                        if (includeValue == true)
                        {
                            scenarioValuesNode.AppendChild(dataValuesNode);

                            dataNode.AppendChild(scenarioValuesNode);
                        }
                    }
                }
                // The data element is appended even when no group qualified, so every written
                // indicator has a data child.
                indicatorNode.AppendChild(dataNode);

                node.AppendChild(indicatorNode);
            }

            return node;
        }

        /// <summary>
        /// Writes one Chart entry per report chart that still exists. The data groups are built the
        /// same way as for indicators, but each item is a chart image path instead of a value.
        /// </summary>
        private XmlNode CreateChartsNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Charts");

            XmlNode chartNode;
            XmlNode dataNode;
            XmlNode scenarioValuesNode;
            XmlNode valueNode;
            XmlNode dataValuesNode;
            string value, itemValue;
            ICVChart chart;
            string assumptionValueString;
            string chartName;
            bool includeValue;

            foreach (WSDescriptionComponent component in WSData.ReportCharts)
            {
                chartName = component.ComponentName;
                chart = WSData.Analysis.Charts[chartName];

                if (chart != null)
                {
                    chartNode = doc.CreateElement("Chart");

                    // The chart's Title, not the component name used to look it up, is written as
                    // the name.
                    chartNode.AppendChild(MakeXmlElement(doc, "name", chart.Title));

                    value = component.WSDescription.Trim();
                    if (String.IsNullOrEmpty(value))
                    {
                        value = chart.Description;
                    }
                    chartNode.AppendChild(MakeXmlElement(doc, "description", value));

                    dataNode = doc.CreateElement("data");

                    foreach (ICVScenario scenario in analysisData.Scenarios)
                    {
                        foreach (WebShot webshot in analysisData.WebShotsArray)
                        {
                            scenarioValuesNode = doc.CreateElement("scenarioAssumptionValues");
                            scenarioValuesNode.AppendChild(MakeXmlElement(doc, "scenarioName", scenario.Name));

                            assumptionValueString = (webshot.Assumption != null) ? webshot.Assumption.Name : "";
                            scenarioValuesNode.AppendChild(MakeXmlElement(doc, "assumptionName", assumptionValueString));

                            dataValuesNode = doc.CreateElement("values");

                            includeValue = false;
                            foreach (WebShotOption option in webshot.OptionsArray)
                            {
                                // GetChartImages is called again to read the path. Both calls must
                                // return the same object for the check and the read to agree.
                                if (option.GetChartImages(scenario) != null)
                                {
                                    valueNode = doc.CreateElement("value");

                                    valueNode.AppendChild(MakeXmlElement(doc, "assumptionValue", option.ValueString));
                                    // itemValue holds the image path that the chart images object
                                    // reports for this chart.
                                    itemValue = option.GetChartImages(scenario).GetImagePath(chart);
                                    valueNode.AppendChild(MakeXmlElement(doc, "itemValue", itemValue));

                                    dataValuesNode.AppendChild(valueNode);

                                    includeValue = true;
                                }
                            }

                            if ( includeValue == true)
                            {
                                scenarioValuesNode.AppendChild(dataValuesNode);

                                dataNode.AppendChild(scenarioValuesNode);
                            }
                        }
                    }

                    chartNode.AppendChild(dataNode);

                    node.AppendChild(chartNode);
                }
            }

            return node;
        }

        /// <summary>
        /// Writes one Layer entry per legend image under a root named "Layers", in the order of the
        /// processed legend images.
        /// </summary>
        private XmlNode CreateLegendsNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Layers");
            XmlNode layerNode;

            string layerName;
            string layerDescription;
            ICVLayer layer;

            foreach (WSLegendItem webshot in analysisData.LegendImages)
            {
                // When the layer is found in the analysis, its name and description are used.
                // Otherwise the legend's own layer name is kept and the description is left empty.
                layer = WSData.Analysis.Layers[webshot.Layer.Name];

                if (layer != null)
                {
                    layerName = layer.Name;
                    layerDescription = layer.Description;
                }
                else
                {
                    layerName = webshot.Layer.Name;
                    layerDescription = "";
                }

                layerNode = doc.CreateElement("Layer");
                
                layerNode.AppendChild(MakeXmlElement(doc, "name", layerName));
                
                layerNode.AppendChild(MakeXmlElement(doc, "description", layerDescription));

                // The image file name is written exactly as the legend item reports it, with no
                // folder prefix added here.
                layerNode.AppendChild(MakeXmlElement(doc, "image", webshot.ImageFileName));

                node.AppendChild(layerNode);
            }

            return node;
        }

        /// <summary>
        /// Writes the map scale and units, then map image names grouped by scenario and WebShot in
        /// the same scenario-first order as the indicator data.
        /// </summary>
        private XmlNode CreateMapNode(XmlDocument doc, WebShots analysisData)
        {
            XmlNode node = doc.CreateElement("Map");
            // The scale is written with ToString, so its decimal format follows the current
            // culture.
            node.AppendChild(MakeXmlElement(doc, "scale", analysisData.MapImageScale.ToString()));
            node.AppendChild(MakeXmlElement(doc, "units", analysisData.MapImageUnits));

            XmlNode dataNode;
            XmlNode scenarioValuesNode;
            XmlNode valueNode;
            XmlNode dataValuesNode;
            string mapName;
            string assumptionName;
            bool includeValue;

            dataNode = doc.CreateElement("data");

            foreach (ICVScenario scenario in analysisData.Scenarios)
            {
                foreach (WebShot webshot in analysisData.WebShotsArray)
                {
                    scenarioValuesNode = doc.CreateElement("scenarioAssumptionValues");
                    scenarioValuesNode.AppendChild(MakeXmlElement(doc, "scenarioName", scenario.Name));

                    assumptionName = (webshot.Assumption != null) ? webshot.Assumption.Name : "";
                    scenarioValuesNode.AppendChild(MakeXmlElement(doc, "assumptionName", assumptionName));

                    dataValuesNode = doc.CreateElement("values");

                    includeValue = false;
                    foreach (WebShotOption option in webshot.OptionsArray)
                    {
                        mapName = option.GetMapImageName(scenario);
                        // Only options with a non-empty map image name for the scenario produce a
                        // value. A group with none is dropped.
                        if (!String.IsNullOrEmpty(mapName))
                        {
                            valueNode = doc.CreateElement("value");

                            valueNode.AppendChild(MakeXmlElement(doc, "assumptionValue", option.ValueString));
                            valueNode.AppendChild(MakeXmlElement(doc, "itemValue", mapName));

                            dataValuesNode.AppendChild(valueNode);

                            includeValue = true;
                        }
                    }

                    if (includeValue == true)
                    {
                        scenarioValuesNode.AppendChild(dataValuesNode);

                        dataNode.AppendChild(scenarioValuesNode);
                    }
                }
            }

            node.AppendChild(dataNode);

            return node;
        }

        /// <summary>
        /// Lists the checked linked reports with paths relative to the presentation. When linking
        /// is off, an empty Reports element is still written.
        /// </summary>
        private XmlNode CreateReportsNode(XmlDocument doc, string reportsFolder)
        {
            XmlNode node = doc.CreateElement("Reports");

            if (WSData.LinkToReports == true)
            {
                XmlNode reportNode;
                string path;
                DirectoryInfo reportDirectory;

                foreach (WSReportInfo report in WSData.GetReports(false))
                {
                    if (report.Checked == true)
                    {
                        reportNode = doc.CreateElement("report");

                        reportNode.AppendChild(MakeXmlElement(doc, "name", report.Name));

                        // The path is made relative by removing the report file's grandparent
                        // folder and adding the reports folder name in front. For example,
                        // D:\Work\Reports\Land\index.html gives \Land\index.html, which becomes
                        // reports/Land/index.html. The link points at the copy only when the
                        // report's folder name equals its Name, because the copy step uses Name as
                        // the destination.
                        reportDirectory = Directory.GetParent(report.Path);
                        reportDirectory = Directory.GetParent(reportDirectory.FullName);
                        path = report.Path.Replace(reportDirectory.FullName, "");
                        path = reportsFolder + path;
                        // Backslashes become forward slashes so the value can be used as a web
                        // link.
                        path = path.Replace("\\", "/");
                        reportNode.AppendChild(MakeXmlElement(doc, "path", path));

                        node.AppendChild(reportNode);
                    }
                }
            }

            return node;
        }

        /// <summary>
        /// Writes one webShotItem per entry in WSData.WebShotValues, in that order. The flags and
        /// the slide number are written with ToString, for example "True" and "3".
        /// </summary>
        private XmlNode CreateWebShotItemsNode(XmlDocument doc)
        {
            XmlNode node = doc.CreateElement("WebShotItems");
            XmlNode wsNode;
            foreach (WebShotItem item in WSData.WebShotValues)
            {
                wsNode = doc.CreateElement("webShotItem");
                wsNode.AppendChild(MakeXmlElement(doc, "scenarioName", item.ScenarioName));
                wsNode.AppendChild(MakeXmlElement(doc, "assumptionName", item.AssumptionName));
                wsNode.AppendChild(MakeXmlElement(doc, "assumptionValue", item.SettingString));
                wsNode.AppendChild(MakeXmlElement(doc, "description", item.Description));
                wsNode.AppendChild(MakeXmlElement(doc, "isSlideShow", item.SlideShow.ToString()));
                wsNode.AppendChild(MakeXmlElement(doc, "slideNumber", item.SlideNumber.ToString()));
                wsNode.AppendChild(MakeXmlElement(doc, "canExplore", item.Explore.ToString()));

                node.AppendChild(wsNode);
            }

            return node;
        }
        #endregion


        #region Private Functions

        /// <summary>
        /// The file name is the text after the last backslash, or the whole string if there is
        /// none. For example, C:\a\logo.png gives logo.png. The file is copied with overwrite only
        /// when the source exists, the target folder exists, and the source and target paths differ
        /// ignoring case. The name is returned in every case.
        /// </summary>
        protected string CopyImage(string sFromPath, string sToFolder)
        {
            string strFileName = null;
            int x = 0;

            x = sFromPath.LastIndexOf("\\");
            if (x >= 0)
            {
                strFileName = sFromPath.Substring(x + 1);
            }
            else
            {
                strFileName = sFromPath;
            }
            if( System.IO.File.Exists(sFromPath) &&
                System.IO.Directory.Exists(sToFolder) &&
                sFromPath.ToLower() != System.IO.Path.Combine( sToFolder, strFileName ).ToLower() )
            {
                System.IO.File.Copy(sFromPath, System.IO.Path.Combine(sToFolder, strFileName), true);
            }
            return strFileName;
        }

        /// <summary>
        /// Copies recursively: the destination is created if needed, subfolders are copied first,
        /// then files are copied with overwrite. The file and folder lists are read before the
        /// destination is created.
        /// </summary>
        private void CopyDirectory(string sSource, string sDestination)
        {
            ArrayList subDirectories = null;
            ArrayList files = null;
            string sNewFolder = null;
            string sBaseName = null;

            string[] fileList = Directory.GetFiles(sSource);
            string[] folderList = Directory.GetDirectories(sSource);

            if (!System.IO.Directory.Exists(sDestination))
            {
                System.IO.Directory.CreateDirectory(sDestination);
            }

            files = new ArrayList(fileList);
            subDirectories = new ArrayList(folderList);
            foreach (string subFolder in subDirectories)
            {
                sBaseName = GetBaseName(subFolder);

                // A subfolder whose base name comes back empty is skipped.
                if (sBaseName != "")
                {
                    sNewFolder = System.IO.Path.Combine(sDestination, sBaseName);
                    CopyDirectory(subFolder, sNewFolder);
                }
            }

            foreach (string file in files)
            {
                System.IO.File.Copy(file, System.IO.Path.Combine(sDestination, GetBaseName(file)), true);
            }
        }

        /// <summary>
        /// Returns the text after the last platform directory separator, for example C:\r\a.htm
        /// gives a.htm. With no separator it returns "", unlike CopyImage, which then uses the
        /// whole string.
        /// </summary>
        private string GetBaseName(string sFilePath)
        {
            int x = 0;
            string sSeparator = null;
            string sBaseName = "";
            char cSep = Path.DirectorySeparatorChar;

            sSeparator = cSep.ToString();
            x = sFilePath.LastIndexOf(sSeparator);
            if ( x >= 0 )
            {
                sBaseName = sFilePath.Substring(x + 1, sFilePath.Length - x - 1);
            }
            return sBaseName;
        }

        /// <summary>
        /// Returns true when the file does not exist or can be opened for writing. Returns false
        /// when opening throws, for example because another process holds the file, or when the
        /// stream cannot write. Each call also advances the progress bar.
        /// </summary>
        private bool TestFile(string sFolderPath, string sFileName)
        {
            string sTestFile;
            System.IO.FileStream outStream;

            try
            {
                sTestFile = System.IO.Path.Combine(sFolderPath, sFileName);

                RenmeLix.BasicUI.ProgressBar.Instance.Increment("...testing '" + sTestFile + "'");
                RenmeLix.BasicUI.WaitCursor.Show();
                Application.DoEvents();                

                if (System.IO.File.Exists(sTestFile))
                {
                    // File.OpenWrite opens an existing file without truncating it, so a successful
                    // check leaves the file's content unchanged.
                    outStream = System.IO.File.OpenWrite(sTestFile);
                    if (outStream.CanWrite == false)
                    {
                        return false;
                    }
                    else
                    {
                        outStream.Close();
                    }
                }
                else
                {
                    return true;
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Setting InnerText escapes markup characters such as &lt; and &amp;, so names and
        /// descriptions are stored as plain text.
        /// </summary>
        private XmlElement MakeXmlElement(XmlDocument doc, string name, string innerText)
        {
            XmlElement node = doc.CreateElement(name);
            node.InnerText = innerText;

            return node;
        }
        #endregion
    }
}
