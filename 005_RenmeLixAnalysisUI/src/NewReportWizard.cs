/*
 * Builds a three-page wizard dialog for a scenario detail report. Its Load handler fills the pages
 * with defaults for a new report, or from the stored fields of Report when the caller set it
 * before showing the form. On Finish, the page choices are written onto the report as string
 * fields: switches hold "true" or empty, and numbered lists name every assumption, indicator,
 * chart and layer attribute. A folder named after the report is then created under the analysis's
 * Reports folder and the report is written there. The form closes with OK only when all of this
 * succeeds; an empty name or an exception keeps the wizard open.
 */
using System;
using System.IO;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using RenmeLix.Analysis;
using RenmeLix.Utility;

using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Makes a scenario report of the analysis (or remakes Report, when set) from the report wizard
    /// pages: name and format, descriptions, alerts. Finish stores the choices in the report's
    /// fields and writes it into the analysis's Reports folder.
    /// </summary>
    public class NewReportWizard : Form
    {
        private ICVFormsManager _FormsMgr;
        private ICVReport _Report;
        private Wizard wzdReport;
        private WzdPg_ReportFormat pgFormat;
        private WzdPg_ReportAnalysisDesc pgDescriptions;
        private WzdPg_ReportListOfAlerts pgAlerts;

        public NewReportWizard(ICVFormsManager formsmgr)
        {
            // The forms manager is stored before InitializeComponent because the format page is
            // built from _FormsMgr.Analysis.Path.
            _FormsMgr = formsmgr;
            InitializeComponent();
        }

        /// <summary>
        /// The order in Pages.AddRange is the order the wizard steps through: format, then
        /// descriptions, then alerts.
        /// </summary>
        private void InitializeComponent()
        {
            this.wzdReport = new Wizard();
            this.pgFormat = new WzdPg_ReportFormat(_FormsMgr.Analysis.Path, _FormsMgr);
            this.pgDescriptions = new WzdPg_ReportAnalysisDesc();
            this.pgAlerts = new WzdPg_ReportListOfAlerts();
            this.wzdReport.SuspendLayout();
            this.SuspendLayout();

            this.wzdReport.Dock = DockStyle.Fill;
            this.wzdReport.Name = "wzdReport";
            this.wzdReport.HeaderImage = CVResourceLoader.LoadBitmap("45x45.gif");
            this.wzdReport.Pages.AddRange(new WizardPage[] { pgFormat, pgDescriptions, pgAlerts });
            this.wzdReport.FinishButtonClick += new EventHandler(wzdReport_FinishButtonClick);
            this.wzdReport.CancelButtonClick += new EventHandler(wzdReport_CancelButtonClick);

            this.ClientSize = new System.Drawing.Size(660, 460);
            this.Controls.Add(this.wzdReport);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NewReportWizard";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = CVResourceLoader.LoadString("title_newreport");
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
            this.Load += new EventHandler(NewReportWizard_Load);
            this.wzdReport.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The report made again with the wizard; null makes a new one.
        /// </summary>
        public ICVReport Report
        {
            get { return _Report; }
            set { _Report = value; }
        }

        private ICVAnalysis Analysis
        {
            get { return _FormsMgr.Analysis; }
        }

        /// <summary>
        /// Load runs after the caller has had a chance to set Report, so the choice between
        /// defaults and stored fields is made here and not in the constructor.
        /// </summary>
        private void NewReportWizard_Load(object sender, EventArgs e)
        {
            // The analysis description is filled in first, so a new report shows it; for an
            // existing report it is replaced only when a stored description exists.
            pgDescriptions.AnalysisDescription = Analysis.Description;
            if (_Report == null)
            {
                pgFormat.ReportName = Analysis.Reports.GetValidName(CVResourceLoader.LoadString("str_newreport"));
                pgFormat.IncludeTOC = true;
                pgFormat.IncludeTimeStamp = true;
                pgDescriptions.IncludeAnalysisDescription = true;
                pgDescriptions.IncludeScenarioDescriptions = true;
                pgAlerts.IncludeAlerts = true;
                pgAlerts.IncludeTriggeredAlerts = true;
                return;
            }
            pgFormat.ReportName = _Report.Name;
            pgFormat.ReportSummary = _Report.GetField("Summary");
            // A switch counts as on when its stored field is any non-empty text, which matches the
            // "true" or empty encoding that Flag writes.
            pgFormat.IncludeTOC = _Report.GetField("TOC") != "";
            pgFormat.IncludeGlossaryLinks = _Report.GetField("Glossary") != "";
            pgFormat.IncludeTimeStamp = _Report.GetField("DateTime") != "";
            if (_Report.GetField("TitleImage") != "") pgFormat.TitleImagePath = _Report.GetField("TitleImage");
            pgDescriptions.IncludeAnalysisDescription = _Report.GetField("AnalysisDescription") != "";
            // This field holds the description text itself rather than "true", so non-empty text
            // both switches the option on and puts that text on the page.
            if (_Report.GetField("AnalysisDescription") != "") pgDescriptions.AnalysisDescription = _Report.GetField("AnalysisDescription");
            pgDescriptions.IncludeScenarioDescriptions = _Report.GetField("ScenarioDescriptions") != "";
            pgAlerts.IncludeAlerts = _Report.GetField("Alerts") != "";
            pgAlerts.IncludeTriggeredAlerts = _Report.GetField("TriggeredAlerts") != "";
            pgAlerts.IncludeAllAlerts = _Report.GetField("AllAlerts") != "";
        }

        // A field that is switched on holds "true"; one switched off is empty.
        private static string Flag(bool b)
        {
            return b ? "true" : "";
        }

        // A list field as the report reads it: "<Name>s" holds the count, "<Name>0".. the names.
        private static void SetList(ICVReport report, string sName, System.Collections.IEnumerable components)
        {
            // Writes the list of components under numbered fields. For example, assumptions A, B
            // and C give Assumption0="A", Assumption1="B", Assumption2="C" and Assumptions="3"; an
            // empty collection writes only Assumptions="0". Each item must be an
            // ICVAnalysisComponent, or the cast in the foreach throws.
            int i = 0;
            foreach (ICVAnalysisComponent c in components)
                report.SetField(sName + i++, c.Name);
            report.SetField(sName + "s", i.ToString());
        }

        private void wzdReport_FinishButtonClick(object sender, EventArgs e)
        {
            // The name is trimmed, so a name made only of spaces counts as empty and is refused
            // below with the wizard still open.
            string sName = pgFormat.ReportName.Trim();
            if (sName.Length == 0)
            {
                MessageBox.ShowRes(this, "msg_entername", "title_newreport", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            try
            {
                // Without a Report, a new ScenarioDetail report is added to the analysis; an
                // existing report is renamed only when its trimmed name differs.
                ICVReport report = _Report;
                if (report == null)
                    report = Analysis.Reports.NewReport(sName, ecv_ReportType.ScenarioDetail);
                else if (report.Name != sName)
                    report.Name = sName;
                report.SetField("Summary", pgFormat.ReportSummary);
                report.SetField("TOC", Flag(pgFormat.IncludeTOC));
                report.SetField("Glossary", Flag(pgFormat.IncludeGlossaryLinks));
                report.SetField("DateTime", Flag(pgFormat.IncludeTimeStamp));
                report.SetField("TitleImage", pgFormat.TitleImagePath);
                report.SetField("AnalysisDescription", pgDescriptions.IncludeAnalysisDescription ? pgDescriptions.AnalysisDescription : "");
                report.SetField("ScenarioDescriptions", Flag(pgDescriptions.IncludeScenarioDescriptions));
                report.SetField("Alerts", Flag(pgAlerts.IncludeAlerts));
                // Triggered and all-alert lists are stored only when alerts are on overall. For
                // example, with Alerts off and Triggered checked, TriggeredAlerts is stored empty.
                report.SetField("TriggeredAlerts", Flag(pgAlerts.IncludeAlerts && pgAlerts.IncludeTriggeredAlerts));
                report.SetField("AllAlerts", Flag(pgAlerts.IncludeAlerts && pgAlerts.IncludeAllAlerts));
                // The wizard has no page to pick components: the report shows all of them, per scenario.
                report.SetField("ReportType", "Detail");
                report.SetField("IncludeScenarios", Flag(true));
                report.SetField("IncludeMaps", Flag(true));
                SetList(report, "Assumption", Analysis.Assumptions);
                SetList(report, "Indicator", Analysis.Indicators);
                SetList(report, "Chart", Analysis.Charts);
                // Attributes are flattened across layers into paired fields. For example, layer L
                // with attributes a and b, and layer M with attribute c, give
                // Layer0=L/Attribute0=a, Layer1=L/Attribute1=b, Layer2=M/Attribute2=c, and
                // Attributes="3".
                int iAttributes = 0;
                foreach (ICVLayer layer in Analysis.Layers)
                    foreach (ICVAttribute attribute in layer.Attributes)
                    {
                        report.SetField("Layer" + iAttributes, layer.Name);
                        report.SetField("Attribute" + iAttributes++, attribute.Name);
                    }
                report.SetField("Attributes", iAttributes.ToString());

                // The folder is <analysis path>\Reports\<report name>; CreateDirectory leaves an
                // existing folder as it is.
                string sFolder = Path.Combine(Path.Combine(Analysis.Path, "Reports"), sName);
                Directory.CreateDirectory(sFolder);
                report.CreateReport(sFolder);
                // Report is updated only after CreateReport returns, so after OK the caller can
                // read the report that was made.
                _Report = report;
            }
            catch (Exception ex)
            {
                // An exception from any of the steps above shows its message, with the stack trace
                // as detail. The return skips setting DialogResult, so the wizard stays open for
                // another try.
                MessageBox.Show(this, ex.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void wzdReport_CancelButtonClick(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
    }
}
