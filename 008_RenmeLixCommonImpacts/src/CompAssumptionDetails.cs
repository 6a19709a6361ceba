/*
 * Edits one assumption's numeric parameters, description and list of source references in a
 * dialog, and also defines a DataGrid check-box column for layer items. The constructor clones the
 * caller's item, the text boxes bind to that clone, and the grid binds to an ArrayList copy of its
 * references. The caller's item is written only in the OK handler, after validation passes and an
 * edit has been recorded. A second clone reset to system defaults supplies comparison values kept
 * in control Tags. On load and whenever a box loses focus, values that differ from these are
 * italicized and get a tooltip showing the default, and a marker string is added to or removed
 * from the description. The column class allows editing only for rows whose layer geometry is
 * valid, and paints read-only or invalid rows gray.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.BasicUI;


namespace RenmeLix.CommonImpacts
{
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
  /// <summary>
  /// Dialog for editing the properties and source references of an assumption.
  /// </summary>
  public class CompAssumptionDetails : CVBasicForm
  {
    /// <summary>
    /// Working copy that all bindings write into; its Parameters object is handed to _item on save.
    /// </summary>
    private RenmeLix.CommonImpacts.CIAssumptionProperty _itemClone;
    /// <summary>
    /// Caller's item, assigned to only in btnOK_Click.
    /// </summary>
    private RenmeLix.CommonImpacts.CIAssumptionProperty _item;
    private CVBasicTitleLabel lblTitle;
    private System.ComponentModel.IContainer components;
    private GroupBox grpValues;
    private GroupBox grpSources;
    internal TextBox txtDecimalPlaces;
    internal Label lblDecimalPlaces;
    internal TextBox txtIncrement;
    internal TextBox txtMaximum;
    internal Label lblMaximum;
    internal TextBox txtMinimum;
    internal TextBox txtUnits;
    internal TextBox txtDefaultValue;
    internal Label lblDefaultValue;
    internal Label lblIncrement;
    internal Label lblMinimum;
    internal Label lblUnits;
    private DataGridView dgvSources;
    private Button btnCancel;
    private Button btnOK;
    private BindingSource srcReferences;
    /// <summary>
    /// Editable list behind the grid, seeded from the clone's references and turned back into a
    /// typed array on save.
    /// </summary>
    private ArrayList _referenceList;
    /// <summary>
    /// Set by any text change and any grid row add, remove or value change; if still false at OK,
    /// the dialog closes with DialogResult.Cancel and writes nothing back.
    /// </summary>
    private bool _edited;
    /// <summary>
    /// If the bitmap fails to load, this stays null, the two sizes stay 0, and the row-header image
    /// is not drawn.
    /// </summary>
    private Image _newRowImage;
    private int _newRowImgW;
    private int _newRowImgH;
    /// <summary>
    /// Width cap applied after the columns auto-size to their contents.
    /// </summary>
    private int _maxColW = 200;
    private TextBox txtDescription;
    private Label lblDescription;
    /// <summary>
    /// Text appended to the description while any value box differs from its system default.
    /// </summary>
    private string _notDefaultStr;
    /// <summary>
    /// These three names serve as both header text and cell lookup keys in
    /// MarkDGVRowDefaultSettings.
    /// </summary>
    private string _colNameUrl = "URL";
    private string _colNameTitle = "Title";
    private string _colNameDesc = "Description";
    private ToolTip toolTip1;

    
    /// <summary>
    /// Constructor
    /// </summary>
    public CompAssumptionDetails( CIAssumptionProperty assumptionItem, string notDefaultString ) : base()
    {
      InitializeComponent();
      _item = assumptionItem;
      _itemClone = assumptionItem.Clone();
      _notDefaultStr = notDefaultString;

      // Must run after InitializeComponent because it binds and configures the designer-created
      // controls.
      Initialize();
    }

    /// <summary> 
    /// Sets up data bindings, default value tags and the references grid
    /// </summary>
    private void Initialize()
    {
      this.Icon = CIResourceLoader.LoadIcon("CV.ico");
      // Stays Cancel unless btnOK_Click saves an edit.
      this.DialogResult = DialogResult.Cancel;
      this.lblTitle.Text = "Properties for " + _itemClone.Name;
      //Set up bindings for the parameters
      this.txtDecimalPlaces.DataBindings.Add("Text", _itemClone.Parameters, "Decimals");
      this.txtDefaultValue.DataBindings.Add("Text", _itemClone.Parameters, "AssumptionValue");
      this.txtIncrement.DataBindings.Add("Text", _itemClone.Parameters, "Increment");
      this.txtMaximum.DataBindings.Add("Text", _itemClone.Parameters, "MaxValue");
      this.txtMinimum.DataBindings.Add("Text", _itemClone.Parameters, "MinValue");
      this.txtUnits.DataBindings.Add("Text", _itemClone.Parameters, "Units");
      this.txtDescription.DataBindings.Add("Text", _itemClone, "Description");

      //Properties of the original item before the user made any changes
      //If value doesn't match the user item, it will be highlighted in a different font
      CIAssumptionProperty origItem = _itemClone.Clone();
      origItem.RestoreSystemDefaults();
      // Each Tag holds the default that MarkControlDefaultSettings and AllValuesAreDefault compare
      // against through Tag.ToString().
      this.txtDecimalPlaces.Tag = origItem.Parameters.Decimals;
      this.txtDefaultValue.Tag = origItem.Parameters.AssumptionValue;
      this.txtIncrement.Tag = origItem.Parameters.Increment;
      this.txtMaximum.Tag = origItem.Parameters.MaxValue;
      this.txtMinimum.Tag = origItem.Parameters.MinValue;
      this.txtDescription.Tag = origItem.Description;

      // Units gets no Tag, so it is never marked as changed and never affects AllValuesAreDefault.
      this.txtUnits.ReadOnly = true;
      // txtDescription also sits in grpValues, so it gets the same TextChanged and LostFocus
      // handlers as the numeric boxes.
      foreach( Control child in this.grpValues.Controls ) {
        TextBox childAsTextBox = child as TextBox;
        if (childAsTextBox != null) {
          childAsTextBox.TextChanged += new EventHandler(this.txt_TextChanged);
          childAsTextBox.LostFocus += new EventHandler( this.textBox_LostFocus );
        }
      }
      this.toolTip1.SetToolTip(txtUnits, this.txtUnits.Text);

      // A separate list lets grid additions and removals happen without touching the clone's
      // reference array until save.
      _referenceList = new ArrayList(_itemClone.SourceReferences);
      srcReferences.DataSource = _referenceList;
      srcReferences.AllowNew = true;

      // Turning off auto-generation limits the grid to the three columns below; each
      // DataPropertyName maps to a CIAssumptionReference property.
      this.dgvSources.AutoGenerateColumns = false;
      this.dgvSources.DataSource = this.srcReferences;
      this.dgvSources.AllowUserToAddRows = true;
      this.dgvSources.AllowUserToDeleteRows = true;
      this.dgvSources.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
      int index = dgvSources.Columns.Add(new DataGridViewTextBoxColumn());
      this.dgvSources.Columns[index].DataPropertyName = "URL";
      this.dgvSources.Columns[index].HeaderText = _colNameUrl;
      this.dgvSources.Columns[index].Name = _colNameUrl;
      this.dgvSources.Columns[index].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
      index = dgvSources.Columns.Add(new DataGridViewTextBoxColumn());
      this.dgvSources.Columns[index].DataPropertyName = "LinkTitle";
      this.dgvSources.Columns[index].HeaderText = _colNameTitle;
      this.dgvSources.Columns[index].Name = _colNameTitle;
      this.dgvSources.Columns[index].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
      index = dgvSources.Columns.Add(new DataGridViewTextBoxColumn());
      this.dgvSources.Columns[index].DataPropertyName = "LinkDescription";
      this.dgvSources.Columns[index].HeaderText = _colNameDesc;
      this.dgvSources.Columns[index].Name = _colNameDesc;
      this.dgvSources.Columns[index].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;

      // Auto-sizing has already measured the columns here. For example, a URL column measured at
      // 350 px is fixed at 200 px, while narrower columns keep auto-sizing.
      foreach( DataGridViewColumn col in this.dgvSources.Columns ) {
        if (col.Width > _maxColW) {
          col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
          col.Width = _maxColW;
        }
      }

      _newRowImage = CIResourceLoader.LoadBitmap("New-16.gif");
      if (_newRowImage != null) {
        _newRowImgH = _newRowImage.Height;
        _newRowImgW = _newRowImage.Width;
      }
      this.dgvSources.RowPostPaint += new DataGridViewRowPostPaintEventHandler( this.dgvSources_RowPostPaint );

      this.dgvSources.CellValueChanged += new DataGridViewCellEventHandler(this.dgvSources_CellValueChanged);
      this.dgvSources.RowsAdded += new DataGridViewRowsAddedEventHandler(this.dgvSources_RowsAdded);
      this.dgvSources.RowsRemoved += new DataGridViewRowsRemovedEventHandler(this.dgvSources_RowsRemoved);
      this.dgvSources.DataError += new DataGridViewDataErrorEventHandler( this.dgvSources_DataError );
      // The default references array is kept in the grid's Tag and matched to rows by position in
      // MarkDGVRowDefaultSettings.
      this.dgvSources.Tag = origItem.SourceReferences;
    }


    /// <summary>
    /// Marks any value that has been altered from its default value by setting the font to italic
    /// </summary>
    protected override void OnLoad(EventArgs e)
    {
      // Runs before base.OnLoad, so the fonts and tooltips are set before the form first shows.
      this.MarkControlDefaultSettings(this.txtDefaultValue);
      this.MarkControlDefaultSettings(this.txtIncrement);
      this.MarkControlDefaultSettings(this.txtDecimalPlaces);
      this.MarkControlDefaultSettings(this.txtMinimum);
      this.MarkControlDefaultSettings(this.txtMaximum);
      this.MarkControlDefaultSettings(this.txtDescription);
      this.MarkDGVDefaultSettings();
      base.OnLoad(e);
    }
    /// <summary>
    /// Compares the control's text with its Tag, then keeps the description marker in step with
    /// AllValuesAreDefault. Changing txtDescription.Text fires TextChanged, so this can set _edited
    /// even during load. The recursive call ends because the Contains test is false after the
    /// replace and true after the append.
    /// </summary>
    private void MarkControlDefaultSettings(Control cntrl)
    {
      bool allValuesAreDefault = this.AllValuesAreDefault();
      // A null Tag, as on Units, always yields the regular font.
      if ((cntrl.Tag != null) && (cntrl.Text != cntrl.Tag.ToString())) {
        //parameters have been changed from default
        cntrl.Font = new Font(cntrl.Font, FontStyle.Italic);
        this.toolTip1.SetToolTip(cntrl, "System Default: " + cntrl.Tag.ToString());
      }
      else {
        //this value has not been changed from the default
        cntrl.Font = new Font(cntrl.Font, FontStyle.Regular);
        this.toolTip1.SetToolTip(cntrl, "");
      }
      // For example, Maximum "150" against Tag 100 makes this false, so the marker is appended;
      // restoring "100" removes it again.
      if (allValuesAreDefault) {
        if (this.txtDescription.Text.Contains(_notDefaultStr) ) {
          this.txtDescription.Text = this.txtDescription.Text.Replace(this._notDefaultStr, "");
          this.MarkControlDefaultSettings(this.txtDescription);
        }
      }
      else {
        if (!txtDescription.Text.Contains(_notDefaultStr)) {
          this.txtDescription.Text += this._notDefaultStr;
          this.MarkControlDefaultSettings(this.txtDescription);
        }
      }
    }

    /// <summary>
    /// Skips the description and any box without a Tag, and stops at the first text that differs
    /// from its Tag's string.
    /// </summary>
    private bool AllValuesAreDefault()
    {
      bool allValuesAreDefault = true;
      foreach( Control child in this.grpValues.Controls ) {
        if (child is TextBox && child != this.txtDescription && child.Tag != null && child.Text != child.Tag.ToString()) {
          allValuesAreDefault = false;
          break;
        }
      }
      return allValuesAreDefault;
    }

    private void MarkDGVDefaultSettings()
    {
      // Rows.Count includes the new-row placeholder, since user row adds are allowed.
      for (int i = 0; i < dgvSources.Rows.Count; i++) {
        this.MarkDGVRowDefaultSettings(i);
      }
    }
    private void MarkDGVRowDefaultSettings(int rowIndex)
    {
      CIAssumptionReference[] srcs = this.dgvSources.Tag as CIAssumptionReference[];
      if (srcs != null) {
        DataGridViewRow row = this.dgvSources.Rows[rowIndex];
        // Rows past the end of the defaults array were added by the user; they are compared with
        // "n/a", so any value they hold shows as changed.
        if (rowIndex < srcs.Length) {
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameUrl], srcs[rowIndex].URL);
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameTitle], srcs[rowIndex].LinkTitle);
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameDesc], srcs[rowIndex].LinkDescription);
        }
        else {
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameUrl], "n/a");
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameTitle], "n/a");
          this.MarkDGVCellDefaultSettings(row.Cells[this._colNameDesc], "n/a");
        }
      }
    }
    private void MarkDGVCellDefaultSettings(DataGridViewCell cell, string defaultText)
    {
      // A new italic Font is built on every call from the grid's default cell font.
      Font editableFont = new Font(this.dgvSources.DefaultCellStyle.Font, FontStyle.Italic);
      if (cell.Value != null) {
        if (cell.Value.ToString() != defaultText)  {
          cell.Style.Font = editableFont;
          cell.ToolTipText = "System Default: " + defaultText;
        }
        else {
          cell.Style.Font = this.dgvSources.DefaultCellStyle.Font;
          cell.ToolTipText = "";
        }
      }
      else {
        // The empty new-row placeholder is never marked.
        if (cell.RowIndex == this.dgvSources.NewRowIndex) {
          cell.Style.Font = this.dgvSources.DefaultCellStyle.Font;
          cell.ToolTipText = "";
        }
        else {
          // An empty cell in an existing row counts as changed only when the default it replaced
          // was non-empty.
          if (!string.IsNullOrEmpty(defaultText)) {
            cell.Style.Font = editableFont;
            cell.ToolTipText = "System Default: " + defaultText;
          }
          else {
            cell.Style.Font = this.dgvSources.DefaultCellStyle.Font;
            cell.ToolTipText = "";
          }
        }
      }
    }

    /// <summary>
    /// Draws the new-row image in the row header of the new row
    /// </summary>
    private void dgvSources_RowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
    {
      if (this.dgvSources.Rows[e.RowIndex].IsNewRow && _newRowImage != null) {
        // Skips drawing when the image does not fit the header width minus a 2-px margin or the
        // row height; a 16-px image fits the 30-px header.
        if ( _newRowImgW > dgvSources.RowHeadersWidth - 2 )
          return;
        if ( _newRowImgH > e.RowBounds.Height )
          return;

        // Integer centering: with a 22-px row and a 16-px image, 11 - 8 = 3 px below the row top,
        // offset by RowBounds.Y.
        int y = Convert.ToInt32( e.RowBounds.Height / 2 - _newRowImgH / 2 );
        y += e.RowBounds.Y;
        int x = _newRowImgW;
        int h = _newRowImgH;
        Rectangle rec = new Rectangle( e.RowBounds.X + 2, y, x, h );

        e.Graphics.DrawImageUnscaledAndClipped( _newRowImage, rec );
        // Paints the header's foreground content after the image, on top of it.
        e.PaintHeader( DataGridViewPaintParts.ContentForeground );
      }
    }

    /// <summary>
    /// Handling DataError with an empty body stops the grid from showing its default error dialog
    /// for bad cell values.
    /// </summary>
    private void dgvSources_DataError(object sender, DataGridViewDataErrorEventArgs e)
    {
    }
    /// <summary>
    /// Removing a row shifts the later row indexes against the defaults array, so every row is
    /// re-marked.
    /// </summary>
    private void dgvSources_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
    {
      this._edited = true;
      this.MarkDGVDefaultSettings();
    }
    private void dgvSources_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
    {
      this._edited = true;
      this.MarkDGVRowDefaultSettings(e.RowIndex);
    }
    private void dgvSources_CellValueChanged(object sender, DataGridViewCellEventArgs e)
    {
      this._edited = true;
      this.MarkDGVRowDefaultSettings(e.RowIndex);
    }

    private void txt_TextChanged(object sender, EventArgs e)
    {
      _edited = true;
    }
    /// <summary>
    /// Marking happens on focus loss, not per keystroke, so the italics and the description marker
    /// update only when the user leaves a box.
    /// </summary>
    private void textBox_LostFocus( object sender, EventArgs e)
    {
      this.MarkControlDefaultSettings((Control)sender);
    }

    /// <summary>Make sure the values form a valid range for the assumption</summary>
    private bool ValidateValues()
    {
      double minv = _itemClone.Parameters.MinValue;
      double maxv = _itemClone.Parameters.MaxValue;
      double defv = _itemClone.Parameters.AssumptionValue;
      // Repairs the range but never the default value itself. For example, min 10, max 5 and
      // default 7 give min = 4 and max = 7. The method then warns and returns false, so the dialog
      // stays open for review.
      if (minv > maxv || defv < minv || defv > maxv)
      {
        if (minv > maxv) minv = maxv - 1;
        if (defv < minv) minv = defv;
        if (defv > maxv) maxv = defv ;
        _itemClone.Parameters.MinValue = minv;
        _itemClone.Parameters.MaxValue = maxv; 
        //rebind, updating gui
        this.txtMinimum.DataBindings[0].ReadValue();
        this.txtMaximum.DataBindings[0].ReadValue();
        MarkControlDefaultSettings(this.txtMinimum);
        MarkControlDefaultSettings(this.txtMaximum);
        
        RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.LoadString("msg_msg_ConfigInvalidValues"),
         CIResourceLoader.LoadString("title_badrange"), MessageBoxButtons.OK, 
          MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, null, 400, true);
        return false;
      }
      //check for no URL, asking user to correct or proceed
      foreach( CIAssumptionReference refItem in _referenceList ) {
        if (string.IsNullOrEmpty(refItem.URL)) {
          DialogResult dlgRslt;
          dlgRslt = RenmeLix.BasicUI.MessageBox.Show(this, CIResourceLoader.LoadString( "msg_msg_ConfigNoURL" ),
                                          "Missing URL",
                                         MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, null, 400, true);
          if (dlgRslt == DialogResult.No)
            return false;
          else
            break;
        }
      }
      return true;
    }

    private void btnOK_Click(object sender, System.EventArgs e)
    {
      // Validation runs even when nothing was edited, because ValidateValues may itself change min
      // and max.
      if (ValidateValues()) { 
        if (_edited) {
          // Hands over the clone's Parameters object itself rather than copying its fields.
          _item.Parameters = _itemClone.Parameters;
          // ToArray with the element type produces the CIAssumptionReference[] that the property
          // expects.
          _item.SourceReferences = (CIAssumptionReference[])_referenceList.ToArray(typeof(CIAssumptionReference));
          _item.Description = _itemClone.Description;
          this.DialogResult = DialogResult.OK;
        }
        this.Close();
      }
    }

    private void btnCancel_Click(object sender, System.EventArgs e)
    {
      this.Close();
    }
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if(components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

#region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.grpValues = new System.Windows.Forms.GroupBox();
      this.txtDescription = new System.Windows.Forms.TextBox();
      this.lblDescription = new System.Windows.Forms.Label();
      this.txtDecimalPlaces = new System.Windows.Forms.TextBox();
      this.lblDecimalPlaces = new System.Windows.Forms.Label();
      this.txtIncrement = new System.Windows.Forms.TextBox();
      this.txtMaximum = new System.Windows.Forms.TextBox();
      this.lblMaximum = new System.Windows.Forms.Label();
      this.txtMinimum = new System.Windows.Forms.TextBox();
      this.txtUnits = new System.Windows.Forms.TextBox();
      this.txtDefaultValue = new System.Windows.Forms.TextBox();
      this.lblDefaultValue = new System.Windows.Forms.Label();
      this.lblIncrement = new System.Windows.Forms.Label();
      this.lblMinimum = new System.Windows.Forms.Label();
      this.lblUnits = new System.Windows.Forms.Label();
      this.grpSources = new System.Windows.Forms.GroupBox();
      this.dgvSources = new System.Windows.Forms.DataGridView();
      this.lblTitle = new RenmeLix.BasicUI.CVBasicTitleLabel();
      this.btnCancel = new System.Windows.Forms.Button();
      this.btnOK = new System.Windows.Forms.Button();
      this.srcReferences = new System.Windows.Forms.BindingSource(this.components);
      this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
      ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
      this.grpValues.SuspendLayout();
      this.grpSources.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.dgvSources)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.srcReferences)).BeginInit();
      this.SuspendLayout();
      // 
      // pctLogo
      // 
      this.pctLogo.Location = new System.Drawing.Point(396, 0);
      this.pctLogo.Visible = false;
      // 
      // btnHelp
      // 
      this.btnHelp.Location = new System.Drawing.Point(2, 332);
      this.btnHelp.Visible = false;
      // 
      // grpValues
      // 
      this.grpValues.Controls.Add(this.txtDescription);
      this.grpValues.Controls.Add(this.lblDescription);
      this.grpValues.Controls.Add(this.txtDecimalPlaces);
      this.grpValues.Controls.Add(this.lblDecimalPlaces);
      this.grpValues.Controls.Add(this.txtIncrement);
      this.grpValues.Controls.Add(this.txtMaximum);
      this.grpValues.Controls.Add(this.lblMaximum);
      this.grpValues.Controls.Add(this.txtMinimum);
      this.grpValues.Controls.Add(this.txtUnits);
      this.grpValues.Controls.Add(this.txtDefaultValue);
      this.grpValues.Controls.Add(this.lblDefaultValue);
      this.grpValues.Controls.Add(this.lblIncrement);
      this.grpValues.Controls.Add(this.lblMinimum);
      this.grpValues.Controls.Add(this.lblUnits);
      this.grpValues.Location = new System.Drawing.Point(17, 45);
      this.grpValues.Name = "grpValues";
      this.grpValues.Size = new System.Drawing.Size(392, 162);
      this.grpValues.TabIndex = 0;
      this.grpValues.TabStop = false;
      this.grpValues.Text = "Values";
      // 
      // txtDescription
      // 
      this.txtDescription.Location = new System.Drawing.Point(74, 104);
      this.txtDescription.Multiline = true;
      this.txtDescription.Name = "txtDescription";
      this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
      this.txtDescription.Size = new System.Drawing.Size(311, 47);
      this.txtDescription.TabIndex = 68;
      // 
      // lblDescription
      // 
      this.lblDescription.AutoSize = true;
      this.lblDescription.Location = new System.Drawing.Point(8, 112);
      this.lblDescription.Name = "lblDescription";
      this.lblDescription.Size = new System.Drawing.Size(60, 13);
      this.lblDescription.TabIndex = 67;
      this.lblDescription.Text = "Description";
      // 
      // txtDecimalPlaces
      // 
      this.txtDecimalPlaces.Location = new System.Drawing.Point(112, 72);
      this.txtDecimalPlaces.Name = "txtDecimalPlaces";
      this.txtDecimalPlaces.Size = new System.Drawing.Size(74, 20);
      this.txtDecimalPlaces.TabIndex = 59;
      this.txtDecimalPlaces.Text = "2";
      // 
      // lblDecimalPlaces
      // 
      this.lblDecimalPlaces.Location = new System.Drawing.Point(8, 74);
      this.lblDecimalPlaces.Name = "lblDecimalPlaces";
      this.lblDecimalPlaces.Size = new System.Drawing.Size(104, 23);
      this.lblDecimalPlaces.TabIndex = 66;
      this.lblDecimalPlaces.Text = "Decimal Places";
      // 
      // txtIncrement
      // 
      this.txtIncrement.Location = new System.Drawing.Point(112, 44);
      this.txtIncrement.Name = "txtIncrement";
      this.txtIncrement.Size = new System.Drawing.Size(74, 20);
      this.txtIncrement.TabIndex = 57;
      this.txtIncrement.Text = "1";
      // 
      // txtMaximum
      // 
      this.txtMaximum.Location = new System.Drawing.Point(268, 72);
      this.txtMaximum.Name = "txtMaximum";
      this.txtMaximum.Size = new System.Drawing.Size(74, 20);
      this.txtMaximum.TabIndex = 60;
      this.txtMaximum.Text = "100";
      // 
      // lblMaximum
      // 
      this.lblMaximum.Location = new System.Drawing.Point(208, 74);
      this.lblMaximum.Name = "lblMaximum";
      this.lblMaximum.Size = new System.Drawing.Size(60, 23);
      this.lblMaximum.TabIndex = 63;
      this.lblMaximum.Text = "Maximum";
      // 
      // txtMinimum
      // 
      this.txtMinimum.Location = new System.Drawing.Point(268, 44);
      this.txtMinimum.Name = "txtMinimum";
      this.txtMinimum.Size = new System.Drawing.Size(74, 20);
      this.txtMinimum.TabIndex = 58;
      this.txtMinimum.Text = "0";
      // 
      // txtUnits
      // 
      this.txtUnits.Location = new System.Drawing.Point(268, 16);
      this.txtUnits.Name = "txtUnits";
      this.txtUnits.Size = new System.Drawing.Size(117, 20);
      this.txtUnits.TabIndex = 56;
      // 
      // txtDefaultValue
      // 
      this.txtDefaultValue.Location = new System.Drawing.Point(112, 16);
      this.txtDefaultValue.Name = "txtDefaultValue";
      this.txtDefaultValue.Size = new System.Drawing.Size(74, 20);
      this.txtDefaultValue.TabIndex = 55;
      this.txtDefaultValue.Text = "50";
      // 
      // lblDefaultValue
      // 
      this.lblDefaultValue.Location = new System.Drawing.Point(8, 18);
      this.lblDefaultValue.Name = "lblDefaultValue";
      this.lblDefaultValue.Size = new System.Drawing.Size(76, 23);
      this.lblDefaultValue.TabIndex = 62;
      this.lblDefaultValue.Text = "Default Value";
      // 
      // lblIncrement
      // 
      this.lblIncrement.Location = new System.Drawing.Point(8, 46);
      this.lblIncrement.Name = "lblIncrement";
      this.lblIncrement.Size = new System.Drawing.Size(102, 23);
      this.lblIncrement.TabIndex = 61;
      this.lblIncrement.Text = "Increment on Slider";
      // 
      // lblMinimum
      // 
      this.lblMinimum.Location = new System.Drawing.Point(208, 46);
      this.lblMinimum.Name = "lblMinimum";
      this.lblMinimum.Size = new System.Drawing.Size(60, 23);
      this.lblMinimum.TabIndex = 65;
      this.lblMinimum.Text = "Minimum";
      // 
      // lblUnits
      // 
      this.lblUnits.Location = new System.Drawing.Point(208, 18);
      this.lblUnits.Name = "lblUnits";
      this.lblUnits.Size = new System.Drawing.Size(58, 23);
      this.lblUnits.TabIndex = 64;
      this.lblUnits.Text = "Units";
      // 
      // grpSources
      // 
      this.grpSources.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
      this.grpSources.Controls.Add(this.dgvSources);
      this.grpSources.Location = new System.Drawing.Point(17, 213);
      this.grpSources.Name = "grpSources";
      this.grpSources.Padding = new System.Windows.Forms.Padding(8, 5, 8, 8);
      this.grpSources.Size = new System.Drawing.Size(393, 110);
      this.grpSources.TabIndex = 1;
      this.grpSources.TabStop = false;
      this.grpSources.Text = "References";
      // 
      // dgvSources
      // 
      this.dgvSources.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      this.dgvSources.Dock = System.Windows.Forms.DockStyle.Fill;
      this.dgvSources.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
      this.dgvSources.Location = new System.Drawing.Point(8, 18);
      this.dgvSources.Margin = new System.Windows.Forms.Padding(6, 6, 6, 6);
      this.dgvSources.Name = "dgvSources";
      this.dgvSources.RowHeadersWidth = 30;
      this.dgvSources.Size = new System.Drawing.Size(377, 84);
      this.dgvSources.TabIndex = 0;
      // 
      // lblTitle
      // 
      this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblTitle.ForeColor = System.Drawing.Color.Gray;
      this.lblTitle.Location = new System.Drawing.Point(13, 2);
      this.lblTitle.Name = "lblTitle";
      this.lblTitle.Size = new System.Drawing.Size(396, 42);
      this.lblTitle.TabIndex = 2;
      this.lblTitle.Text = "Properties for ";
      // 
      // btnCancel
      // 
      this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
      this.btnCancel.Location = new System.Drawing.Point(334, 332);
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Size = new System.Drawing.Size(75, 23);
      this.btnCancel.TabIndex = 4;
      this.btnCancel.Text = "Cancel";
      this.btnCancel.UseVisualStyleBackColor = false;
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      // 
      // btnOK
      // 
      this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.btnOK.BackColor = System.Drawing.SystemColors.Control;
      this.btnOK.Location = new System.Drawing.Point(222, 332);
      this.btnOK.Name = "btnOK";
      this.btnOK.Size = new System.Drawing.Size(90, 23);
      this.btnOK.TabIndex = 3;
      this.btnOK.Text = "Save && Close";
      this.btnOK.UseVisualStyleBackColor = false;
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      // 
      // CompAssumptionDetails
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(428, 368);
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.btnOK);
      this.Controls.Add(this.lblTitle);
      this.Controls.Add(this.grpSources);
      this.Controls.Add(this.grpValues);
      this.Name = "CompAssumptionDetails";
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "Assumption Property Details";
      this.Controls.SetChildIndex(this.grpValues, 0);
      this.Controls.SetChildIndex(this.grpSources, 0);
      this.Controls.SetChildIndex(this.lblTitle, 0);
      this.Controls.SetChildIndex(this.btnOK, 0);
      this.Controls.SetChildIndex(this.btnHelp, 0);
      this.Controls.SetChildIndex(this.pctLogo, 0);
      this.Controls.SetChildIndex(this.btnCancel, 0);
      ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
      this.grpValues.ResumeLayout(false);
      this.grpValues.PerformLayout();
      this.grpSources.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.dgvSources)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.srcReferences)).EndInit();
      this.ResumeLayout(false);

    }
#endregion


  }// end class CompAssumptionDetails


  /// <summary>
  /// Check-box column for grids whose rows are CILayerItem objects; editing and painting depend on
  /// each item's GeometryIsValid.
  /// </summary>
  public class DataGridSLandBoolColumn : DataGridBoolColumn
  {

    protected override void Edit( CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
    {
      // Casts the row object to CILayerItem, and edits only when its geometry is valid and neither
      // the call nor the column is read-only.
      if ((((CILayerItem)source.List[rowNum]).GeometryIsValid) && readOnly == false && ReadOnly == false)
        base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
    }

    protected override void Paint(
      Graphics g, 
      Rectangle bounds,
      CurrencyManager source,
      int rowNum,
      Brush backBrush, 
      Brush foreBrush,
      bool alignToRight)
    {
      CILayerItem layerItem = (CILayerItem)source.List[rowNum];
      Rectangle rect = bounds;
      // Read-only cells get a gray fill and an asterisk, then return without base painting, so no
      // check box appears.
      if (ReadOnly) {
        // draw an asterisk on a gray background
        string s       = null;
        backBrush      = Brushes.LightGray;
        s              = "*";

        g.FillRectangle(backBrush, rect);
        // move the glyph 2 pixels down, away from the top edge of the cell
        rect.Offset(0, 2);
        // Shrinking the height by the same 2 px keeps the bottom edge of the text area in place.
        rect.Height -= 2;
        g.DrawString(s, DataGridTableStyle.DataGrid.Font, foreBrush,
          RectangleF.FromLTRB(rect.Left, rect.Top, rect.Right, rect.Bottom));

        return;
      }
      else
      {
        // gray out layers without valid geometry
        if (!layerItem.GeometryIsValid)
        {
          // The gray brush is also passed to base.Paint, so the check box is drawn over the gray
          // background.
          backBrush = Brushes.LightGray;
          g.FillRectangle(backBrush, rect);
        }
      }

      base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
    }//end new paint

  }//end DG SL Bool

}//end namespace
