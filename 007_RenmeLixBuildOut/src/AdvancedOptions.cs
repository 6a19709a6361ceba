/*
 * Lets the user choose, for each build-out value, whether it comes from the wizard or from a
 * land-use attribute. OnLoad fills the source combo and binds the grid to clones of the
 * ValueSources entries whose type is among the Values flags. OK copies each edited SourceName back
 * to the matching originals. Cancel leaves ValueSources unchanged, since only the clones were
 * edited. LandUseLayer, Values and ValueSources must be set before the form loads.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.BuildOut.Properties;

namespace RenmeLix.BuildOut
{
    /// <summary>
    /// Where each of the given build-out values comes from: the wizard's grids or an attribute of the
    /// land-use layer. OK writes the choices into ValueSources.
    /// </summary>
    public class AdvancedOptions : Form
    {
        internal Label lblInstructions;
        internal DataGrid grdSources;
        internal Button btnOK;
        internal Button btnCancel;
        private BODataGridComboBoxColumn _sourceColumn;
        /// <summary>
        /// Holds the edited clones, so ValueSources changes only on OK.
        /// </summary>
        private ValueParameterCollection _shown = new ValueParameterCollection();

        public AdvancedOptions()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.lblInstructions = new Label();
            this.grdSources = new DataGrid();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            ((System.ComponentModel.ISupportInitialize)(this.grdSources)).BeginInit();
            this.SuspendLayout();
            this.lblInstructions.SetBounds(8, 8, 424, 40);
            this.lblInstructions.Text = Resources.str_advancedinstructions;
            this.grdSources.Name = "grdSources";
            this.grdSources.SetBounds(8, 52, 424, 200);
            this.grdSources.CaptionVisible = false;
            this.btnOK.Name = "btnOK";
            this.btnOK.SetBounds(276, 262, 75, 23);
            this.btnOK.Text = Resources.btn_ok;
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Click += new EventHandler(this.btnOK_Click);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.SetBounds(357, 262, 75, 23);
            this.btnCancel.Text = Resources.btn_cancel;
            this.btnCancel.DialogResult = DialogResult.Cancel;
            DataGridTableStyle ts = new DataGridTableStyle();
            ts.MappingName = "ValueParameterCollection";
            ts.RowHeadersVisible = false;
            ts.AllowSorting = false;
            BODataGridStaticColumn nameCol = new BODataGridStaticColumn();
            nameCol.MappingName = "ValueName";
            nameCol.HeaderText = Resources.str_buildoutparameter;
            nameCol.Width = 200;
            _sourceColumn = new BODataGridComboBoxColumn();
            _sourceColumn.MappingName = "SourceName";
            _sourceColumn.HeaderText = Resources.str_parameterdatasource;
            _sourceColumn.Width = 200;
            ts.GridColumnStyles.Add(nameCol);
            ts.GridColumnStyles.Add(_sourceColumn);
            this.grdSources.TableStyles.Add(ts);
            this.ClientSize = new System.Drawing.Size(440, 294);
            this.Controls.AddRange(new Control[] { this.lblInstructions, this.grdSources, this.btnOK, this.btnCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.Name = "AdvancedOptions";
            this.Text = Resources.title_advancedoptions;
            ((System.ComponentModel.ISupportInitialize)(this.grdSources)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>The land-use layer whose attributes can be a value's source.</summary>
        public InputLayerParameter LandUseLayer { get; set; }

        public ValueParameterCollection ValueSources { get; set; }

        /// <summary>The values shown (flags).</summary>
        public ecv_BuildOutValueType Values { get; set; }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            _sourceColumn.ComboBox.Items.Add(Resources.str_FromBuildOutWizard);
            if (LandUseLayer != null && LandUseLayer.FeatureLayer != null)
            {
                foreach (object sField in LandUseLayer.GetAttributes(ecv_FieldNameType.FIELD_NAME))
                    _sourceColumn.ComboBox.Items.Add(sField);
            }
            _shown.Clear();
            foreach (ValueParameter vp in ValueSources)
            {
                // A row is shown when all of its type's bits are in Values. With Values = A | B, a
                // B entry passes and a C entry does not.
                if ((Values & vp.ValueType) == vp.ValueType)
                    _shown.Add((ValueParameter)vp.Clone());
            }
            grdSources.DataSource = _shown;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // the edited copies go back to the environment's value sources
            foreach (ValueParameter shown in _shown)
                foreach (ValueParameter vp in ValueSources)
                    if (vp.ValueType == shown.ValueType)
                        vp.SourceName = shown.SourceName;
        }
    }
}
