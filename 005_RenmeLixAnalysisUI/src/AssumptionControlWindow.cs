using System;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// The assumption controls: one CVAssumptionRow (slider, list or check box) for each assumption
    /// shown, set for the scenario chosen at the top. Changing a control changes the assumption in
    /// that scenario. Organize picks the assumptions shown; at first every assumption is. A window
    /// made before an analysis opened (the docked copy made at ArcMap's start) shows the one loaded;
    /// scenarios added or deleted later are listed at the top.
    /// </summary>
    public class AssumptionControlWindow : Form
    {
        private ICVFormsManager _FormsMgr;
        private ICVAnalysis _Analysis;
        private ArrayList _Displayed = null;
        private ScenarioComboBox cboScenario;
        private Button btnOrganize;
        private Panel pnlRows;

        public AssumptionControlWindow(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            _Analysis = formsmgr.Analysis;
            InitializeComponent();
            if (formsmgr.Extension != null) formsmgr.Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(Extension_AnalysisLoaded);
            Extension_AnalysisLoaded(this, new AnalysisEventArgs(_Analysis));
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Text = CVResourceLoader.LoadString("title_assumptioncontrols");
            this.Name = "AssumptionControlWindow";
            this.ClientSize = new System.Drawing.Size(420, 360);
            this.BackColor = CVResourceLoader.GetColor("formbg");
            this.Icon = CVResourceLoader.LoadIcon("CV.ico");

            Panel pnlTop = new Panel();
            pnlTop.Dock = DockStyle.Top;
            pnlTop.Height = 30;
            cboScenario = new ScenarioComboBox();
            cboScenario.Name = "cboScenario";
            cboScenario.DropDownStyle = ComboBoxStyle.DropDownList;
            cboScenario.SetBounds(4, 4, 220, 21);
            cboScenario.SelectedIndexChanged += new EventHandler(cboScenario_SelectedIndexChanged);
            btnOrganize = new Button();
            btnOrganize.Text = CVResourceLoader.LoadString("btn_organize");
            btnOrganize.SetBounds(232, 3, 90, 23);
            btnOrganize.Click += new EventHandler(btnOrganize_Click);
            pnlTop.Controls.Add(cboScenario);
            pnlTop.Controls.Add(btnOrganize);

            pnlRows = new Panel();
            pnlRows.Dock = DockStyle.Fill;
            pnlRows.AutoScroll = true;

            this.Controls.Add(pnlRows);
            this.Controls.Add(pnlTop);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The assumptions shown, in their order.
        /// </summary>
        public ICollection DisplayedAssumptions
        {
            get
            {
                ArrayList list = new ArrayList();
                foreach (Control ctrl in pnlRows.Controls)
                {
                    if (ctrl is CVAssumptionRow) list.Insert(0, ((CVAssumptionRow)ctrl).Assumption);
                }
                return list;
            }
        }

        /// <summary>
        /// Shows the given assumptions (null: all of the analysis).
        /// </summary>
        public void ShowAssumptions(ICollection assumptions)
        {
            _Displayed = assumptions == null ? null : new ArrayList(assumptions);
            if (_Analysis == null) return;
            FillScenarios();
            pnlRows.SuspendLayout();
            foreach (Control ctrl in new ArrayList(pnlRows.Controls))
            {
                pnlRows.Controls.Remove(ctrl);
                ctrl.Dispose();
            }
            ICVScenario scenario = SelectedScenario;
            foreach (object item in (_Displayed == null ? (ICollection)_Analysis.Assumptions : _Displayed))
            {
                ICVAssumption assumption = item as ICVAssumption;
                if (assumption == null) continue;
                CVAssumptionRow row = new CVAssumptionRow(_FormsMgr, assumption);
                row.Dock = DockStyle.Top;
                // The slider's own height (44) and the row's divider line.
                row.Height = 45;
                // The scenario first: a choice assumption's list reads its value in the scenario.
                if (scenario != null) row.Scenario = scenario;
                row.Assumption = assumption;
                row.DelayedAssumptionUpdate += new CVAssumptionRow.DelayedAssumptionUpdateEventHandler(row_DelayedAssumptionUpdate);
                row.AssumptionValueChanged += new CVAssumptionRow.AssumptionValueChangedEventHandler(row_AssumptionValueChanged);
                pnlRows.Controls.Add(row);
                // Docked to the top, a row added later sits above the earlier ones.
                row.BringToFront();
            }
            pnlRows.ResumeLayout();
        }

        /// <summary>
        /// Sets every control to its assumption's value in the scenario.
        /// </summary>
        public void ShowScenario(ICVScenario scenario)
        {
            cboScenario.Text = scenario.Name;
            foreach (Control ctrl in pnlRows.Controls)
            {
                if (ctrl is CVAssumptionRow) ((CVAssumptionRow)ctrl).Scenario = scenario;
            }
        }

        /// <summary>
        /// Lets the user choose the assumptions shown.
        /// </summary>
        public void Organize()
        {
            SelectAssumption dlg = new SelectAssumption(_FormsMgr);
            dlg.MultiSelect = true;
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                ArrayList list = new ArrayList();
                foreach (string sName in dlg.AssumptionNames) list.Add(_Analysis.Assumptions[sName]);
                ShowAssumptions(list);
            }
            dlg.Dispose();
        }

        private ICVScenario SelectedScenario
        {
            get
            {
                if (cboScenario.Text.Length > 0) return _Analysis.Scenarios[cboScenario.Text];
                if (_Analysis.ActiveMapIsScenario) return _Analysis.Scenarios[_Analysis.ActiveMapName];
                return _Analysis.Scenarios.BaseScenario;
            }
        }

        private void FillScenarios()
        {
            string sSelected = cboScenario.Text;
            cboScenario.Items.Clear();
            foreach (ICVScenario scenario in _Analysis.Scenarios) cboScenario.Items.Add(scenario.Name);
            if (!cboScenario.Items.Contains(sSelected)) sSelected = "";
            cboScenario.Text = sSelected.Length > 0 ? sSelected : SelectedScenario == null ? "" : SelectedScenario.Name;
        }

        private void cboScenario_SelectedIndexChanged(object sender, EventArgs e)
        {
            ICVScenario scenario = SelectedScenario;
            if (scenario != null) ShowScenario(scenario);
        }

        private void btnOrganize_Click(object sender, EventArgs e)
        {
            Organize();
        }

        /// <summary>
        /// The value set in a row's control is written to the assumption in the row's scenario, and
        /// the analysis updates for it (AssumptionChanged, as the callers that set an assumption do).
        /// A control that only shows the stored value again (another scenario chosen, the assumption
        /// changed) writes the same value, and nothing is updated. Mono's track bar reports a click on
        /// its channel from a timer thread; the update is made on the window's thread.
        /// </summary>
        private void row_AssumptionValueChanged(object sender)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new CVAssumptionRow.AssumptionValueChangedEventHandler(row_AssumptionValueChanged), sender);
                return;
            }
            CVAssumptionRow row = (CVAssumptionRow)sender;
            if (row.Scenario == null || row.Assumption.IsFixed) return;
            string sOld = row.Assumption.GetValue(row.Scenario).AsString();
            row.UpdateAssumptionValue();
            if (row.Assumption.GetValue(row.Scenario).AsString() != sOld) _Analysis.AssumptionChanged(row.Assumption, row.Scenario);
        }

        private void row_DelayedAssumptionUpdate(object sender, ICVAssumption assumption, ICVScenario scenario)
        {
            _Analysis.AssumptionChanged(assumption, scenario);
        }

        private void Extension_AnalysisLoaded(object sender, AnalysisEventArgs e)
        {
            if (_Analysis != null)
            {
                _Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
                _Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
            }
            _Analysis = e.Analysis;
            if (_Analysis != null)
            {
                _Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);
                _Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
            }
            ShowAssumptions(null);
        }

        private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
        {
            if (e.Component is ICVScenario || _Displayed == null && e.Component is ICVAssumption) ShowAssumptions(_Displayed);
        }

        private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
        {
            if (!(e.Component is ICVAssumption || e.Component is ICVScenario)) return;
            if (_Displayed != null) _Displayed.Remove(e.Component);
            ShowAssumptions(_Displayed);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _FormsMgr.Extension != null) _FormsMgr.Extension.AnalysisLoaded -= new AnalysisLoadedEventHandler(Extension_AnalysisLoaded);
            if (disposing && _Analysis != null)
            {
                _Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);
                _Analysis.ComponentRemoved -= new ComponentRemovedEventHandler(_Analysis_ComponentRemoved);
                _Analysis = null;
            }
            base.Dispose(disposing);
        }
    }
}
