/*
 * A modal dialog for choosing the maximum weight each record may have. The constructor keeps the
 * layer, and OnLoad fills a sorted combo box with that layer's numeric attributes, then shows the
 * current MaxWeight text in it. The user either picks an attribute or types a number. OK checks
 * the entry, copies the combo text into MaxWeight and closes with DialogResult.OK, so callers read
 * MaxWeight only after ShowDialog returns OK.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

using ESRI.ArcGIS.Geodatabase;

namespace Fenberia.Optimizer
{

public class AdvancedSettings : System.Windows.Forms.Form
{
    private RenmeLix.Analysis.ICVLayer _Layer;

    /// <summary>
    /// Holds either a typed number or an attribute's display text; "1" gives the default 0-to-1
    /// range described on the form.
    /// </summary>
    private string _MaxWeight = "1";

    public AdvancedSettings(RenmeLix.Analysis.ICVLayer layer)
    {
        // This call is required by the Windows Form Designer.
        InitializeComponent();
        _Layer = layer;
    }

    #region " Windows Form Designer generated code "

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    private System.ComponentModel.IContainer components;

    //NOTE: The following procedure is required by the Windows Form Designer
    //It can be modified using the Windows Form Designer.  
    //Do not modify it using the code editor.
    internal System.Windows.Forms.ComboBox cboMaxWeight;
    internal System.Windows.Forms.Label Label16;
    internal System.Windows.Forms.Button btnOK;
    internal System.Windows.Forms.Button btnCancel;
    internal System.Windows.Forms.Label Label1;
    [System.Diagnostics.DebuggerStepThrough()]
    private void InitializeComponent()
    {
        this.cboMaxWeight = new System.Windows.Forms.ComboBox();
        this.Label16 = new System.Windows.Forms.Label();
        this.btnOK = new System.Windows.Forms.Button();
        this.btnCancel = new System.Windows.Forms.Button();
        this.Label1 = new System.Windows.Forms.Label();
        SuspendLayout();
        //
        //cboMaxWeight
        //
        this.cboMaxWeight.Location = new System.Drawing.Point(112, 60);
        this.cboMaxWeight.Name = "cboMaxWeight";
        this.cboMaxWeight.Size = new System.Drawing.Size(144, 21);
        this.cboMaxWeight.TabIndex = 15;
        this.cboMaxWeight.Sorted = true;
        //
        //Label16
        //
        this.Label16.Location = new System.Drawing.Point(4, 4);
        this.Label16.Name = "Label16";
        this.Label16.Size = new System.Drawing.Size(408, 56);
        this.Label16.TabIndex = 16;
        this.Label16.Text = @"By default, the weight for each record will be between 0 and 1.  This range is suitable for most problems, but you can use a different range if you wish.  You may specify the maximum weight, or select an attribute that contains the maximum weight for each record.";
        //
        //btnOK
        //
        this.btnOK.Anchor = AnchorStyles.Bottom;
        this.btnOK.Location = new System.Drawing.Point(132, 104);
        this.btnOK.Name = "btnOK";
        this.btnOK.TabIndex = 17;
        this.btnOK.Text = "OK";
        //
        //btnCancel
        //
        this.btnCancel.Anchor = AnchorStyles.Bottom;
        this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.btnCancel.Location = new System.Drawing.Point(212, 104);
        this.btnCancel.Name = "btnCancel";
        this.btnCancel.TabIndex = 18;
        this.btnCancel.Text = "Cancel";
        //
        //Label1
        //
        this.Label1.Location = new System.Drawing.Point(4, 64);
        this.Label1.Name = "Label1";
        this.Label1.Size = new System.Drawing.Size(108, 16);
        this.Label1.TabIndex = 19;
        this.Label1.Text = "Maximum weight:";
        //
        //AdvancedSettings
        //
        this.AcceptButton = this.btnOK;
        this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
        this.CancelButton = this.btnCancel;
        this.ClientSize = new System.Drawing.Size(418, 134);
        this.Controls.Add(this.Label1);
        this.Controls.Add(this.btnCancel);
        this.Controls.Add(this.btnOK);
        this.Controls.Add(this.cboMaxWeight);
        this.Controls.Add(this.Label16);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "AdvancedSettings";
        this.Text = "AdvancedSettings";
        ResumeLayout(false);
        this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
        }

    #endregion

    private void Initialize()
    {  
        Icon = RenmeLix.Utility.CVResourceLoader.LoadIcon("CV.ico");
    }

    /// <summary>
    /// Wraps each item with its Name in an ObjectComboItem and selects the first entry; an empty
    /// collection leaves the box empty with nothing selected.
    /// </summary>
    private void ListComponents(ICollection items, ComboBox cbo)
    {
        
        cbo.Items.Clear();
        foreach (ICVAnalysisComponent comp in items)
        {
            cbo.Items.Add(new ObjectComboItem(comp, comp.Name));
        }
        if (cbo.Items.Count > 0)
        {
            cbo.SelectedIndex = 0;
        }

    }

    /// <summary>
    /// Keeps only Double, Single, SmallInteger and Integer attributes, in input order; an empty
    /// input gives an empty list.
    /// </summary>
    private ICollection GetNumericFields(ICollection fields)
    {
        ArrayList retcol = new ArrayList();

        foreach (ICVAttribute fld in fields)

        {
            if ((fld.DataType == ecv_FieldType.Double) || (fld.DataType == ecv_FieldType.Single) || (fld.DataType == ecv_FieldType.SmallInteger) || (fld.DataType == ecv_FieldType.Integer))
            {
                retcol.Add(fld);
            }              
        }
        return retcol;
    }

    public string MaxWeight
    {
        get
        {
            return _MaxWeight;
        }
        set
        {
            _MaxWeight = value;
        }
    }

    private void OnHelp(string topic)
    {
        CVHtmlHelper.DisplayTopic(topic);
    }

    protected override void OnLoad(EventArgs e)
    {
   
        // load number stuff.
        RenmeLix.Analysis.ICVLayer layer = null;
        ICollection numfields = null;
        layer = _Layer;
        numfields = GetNumericFields(layer.Attributes);
        ListComponents(numfields, cboMaxWeight);
        // Set after the list is filled so the stored value replaces the first attribute that
        // ListComponents selected.
        cboMaxWeight.Text = _MaxWeight;
        
    }

    private void btnOK_Click(object sender, System.EventArgs e)
    {
        try
        {
            // The number is parsed only when no list item is selected, because a selected
            // attribute needs no check. Typing "0" shows the warning, while "abc" makes Parse
            // throw and reaches the catch below.
            if (cboMaxWeight.SelectedIndex < 0 && double.Parse(cboMaxWeight.Text) <= 0.0)
            {
                MessageBox.Show("The maxmimum weight must be greater than zero.", "Optimizer Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            _MaxWeight = cboMaxWeight.Text;

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }
        catch (Exception)
        {
            MessageBox.Show("'" + cboMaxWeight.Text + "' is not a valid maximum weight value.", "Optimizer Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
    }

}
}
