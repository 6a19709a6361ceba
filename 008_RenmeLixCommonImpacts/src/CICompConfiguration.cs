/*
 * Lets the user edit two sets of component settings, assumption properties and component
 * descriptions, in two data grids that work on clones of the settings held by the configuration
 * manager given to the constructor. The constructor clones both sets and binds them through
 * binding sources. Row marking (italics, a tooltip, and for assumptions a marker string appended
 * to the description) flags rows that differ from the system default. Marking is refreshed on
 * first display, header clicks, edits and restores. Cell edits, the details dialog and the restore
 * buttons set an edited flag, and OK validates and saves only when that flag is set. A valid OK
 * either hands the clones to the manager and raises its modified notice, or, when the temporary
 * check box is set, puts them in a separate manager returned by ConfigurationClone.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;

using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using RenmeLix.AnalysisUI;

namespace RenmeLix.CommonImpacts
{
    using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
    using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
	/// <summary>
	/// The class does not declare pctLogo and btnHelp, so both come from the basic form it derives
	/// from; InitializeComponent and Initialize lay them out and wire them.
	/// </summary>
	public class CICompConfiguration : RenmeLix.BasicUI.CVBasicForm
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabAssumptions;
		private System.Windows.Forms.TabPage tabDescriptions;
		private System.Windows.Forms.DataGridView dgvAssumptions;
		private System.Windows.Forms.DataGridView dgvDescriptions;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private BindingSource srcAssumptions;
		private BindingSource srcDescriptions;
        private RenmeLix.BasicUI.CVBasicTitleLabel lblTitle;
		/// <summary>
		/// The manager passed in; its two settings sets are cloned at construction and are replaced
		/// only by a non-temporary OK.
		/// </summary>
		private CIComponentsConfigurationManager _configSettings;
		/// <summary>
		/// Stays null until ConfigurationClone builds it or a temporary OK fills it with the
		/// dialog's edited clones.
		/// </summary>
		private CIComponentsConfigurationManager _configClone;
		/// <summary>
		/// The working copies the grids edit; on OK they are handed to a manager without copying,
		/// which is why the Disposed handler clears them only when the result is not OK.
		/// </summary>
		private CIAssumptionProperties _assmptnClone;
		private CIDescriptions _descClone;
		private System.Windows.Forms.CheckBox chkTemporaryChanges;
		private System.Windows.Forms.Button btnRestoreAllDefaults;
		internal System.Windows.Forms.Button btnProperties;
		internal System.Windows.Forms.Button btnRestoreDefaults;
		private int _maxColWidth = 250;			// arbitrarily set as the maximum width a column will be sized when first displayed
		/// <summary>
		/// Set by any user cell edit, an accepted details dialog or a restore; while false, OK
		/// closes without validating or saving.
		/// </summary>
		private bool _edited;
		/// <summary>
		/// This is the designer height of the tab control, read right after InitializeComponent, so
		/// that showing the check box again can return the control to it.
		/// </summary>
		private int _tabCntrlBottom;

		private System.Windows.Forms.ToolTip toolTip1;

		// dgv columns needed for operations herein
		private string _colDesc	= "Description";
		private string _colName	= "Name";
		private string _colDefVal = "Default Value";
		private string _colRef	= "References";

		// first-display initialization flags for each datagrid
		private bool _descFirstDisplay = true;
		/// <summary>
		/// Each flag is cleared on the first display of its grid, so the width cap runs once and
		/// later column resizing by the user is kept.
		/// </summary>
		private bool _assmptFirstDisplay = true;

		/// <summary>
		/// A resource string appended to an assumption's description while that assumption differs
		/// from the system default.
		/// </summary>
		private string _notDefaultString;
		/// <summary>
		/// True while MarkDefaultSettings rewrites a description, so dgv_CellValueChanged neither
		/// counts the rewrite as a user edit nor starts marking again.
		/// </summary>
		private bool _ignoreChange;

		#region CONSTRUCTORS
        /// <summary>
        /// The manager must be set before Initialize, because building the grids clones its
        /// settings; a null manager would fail there.
        /// </summary>
        public CICompConfiguration(CIComponentsConfigurationManager configSettings)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			_tabCntrlBottom = tabControl1.Height;
			
			_configSettings = configSettings;
			_notDefaultString = CIResourceLoader.LoadString("str_config_notsystemdefault");

			Initialize();
		}
        #endregion

        #region Initialize & Dispose
		/// <summary>
		/// DialogResult starts as Cancel, so any close other than a valid, edited OK reports Cancel
		/// and lets the Disposed handler clear the clones.
		/// </summary>
		private void Initialize()
		{
            this.Icon = CIResourceLoader.LoadIcon("CV.ico");
            this.DialogResult = DialogResult.Cancel;

            chkTemporaryChanges.Text = CIResourceLoader.LoadString("str_lbl_TemporaryConfiguration");
            lblTitle.Text = CIResourceLoader.LoadString("title_ComponentConfiguration");

            btnProperties.Image = CIResourceLoader.LoadBitmap("Properties-16.gif");
            btnRestoreDefaults.Image = CIResourceLoader.LoadBitmap("Revert-1-16.gif");

            toolTip1.SetToolTip(btnProperties, CIResourceLoader.LoadString("tip_config_properties"));
            toolTip1.SetToolTip(btnRestoreAllDefaults, CIResourceLoader.LoadString("tip_config_restorealldefaults"));
            toolTip1.SetToolTip(btnRestoreDefaults, CIResourceLoader.LoadString("tip_config_restoredefaults"));
            toolTip1.SetToolTip(btnHelp, CIResourceLoader.LoadString("tip_help"));

            // The grids are bound, formatted and sorted before AddDataGridEventHandlers runs, so
            // events from this first binding reach no handler; the Format methods are called
            // directly for this pass.
            BuildAssumptionsDataGrid();
            BuildDescriptionsDataGrid();

            tabControl1.SelectedIndexChanged += new System.EventHandler(tabControl1_SelectedIndexChanged);

            AddDataGridEventHandlers();

            // The Disposed event is used so the binding sources and handlers are released after
            // the form is gone.
            this.Disposed += new EventHandler(CICompConfiguration_Disposed);
		}

        /// <summary>
        /// The empty catch swallows any exception from a cleanup step, and the steps after the one
        /// that threw are then skipped.
        /// </summary>
        private void CICompConfiguration_Disposed(object sender, EventArgs e)
        {
            // Need to remove any references these objects may have to their
            // data sources.  Otherwise, the memory is not released for garbage
            // collection, resulting in a memory leak every time the dialog is 
            // displayed.
            try
            {
                if (srcAssumptions != null)
                {
                    srcAssumptions.Clear();
                    srcAssumptions.DataSource = null;
                    srcAssumptions = null;
                }
                if (srcDescriptions != null)
                {
                    srcDescriptions.Clear();
                    srcDescriptions.DataSource = null;
                    srcDescriptions = null;
                }
                // These clones are cleared only when OK has not handed them to a configuration
                // manager.
                if (this.DialogResult != DialogResult.OK)
                {
                    _assmptnClone.Clear();
                    _descClone.Clear();
                }

                // Handlers are detached last, after the binding sources have been emptied.
                RemoveDataGridEventHandlers();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Only the assumptions grid gets a double-click handler, so the details dialog opens for
        /// assumptions and never for descriptions.
        /// </summary>
        private void AddDataGridEventHandlers()
        {
			dgvAssumptions.CellValueChanged		+= new DataGridViewCellEventHandler(dgv_CellValueChanged);
			dgvAssumptions.CellDoubleClick		+= new DataGridViewCellEventHandler(dgvAssumptions_CellDoubleClick);
			dgvAssumptions.DataError			+= new DataGridViewDataErrorEventHandler(dgv_DataError);
			dgvAssumptions.SelectionChanged		+= new EventHandler(dgv_SelectionChanged);
			dgvAssumptions.VisibleChanged		+= new EventHandler(dgv_VisibleChanged);
            dgvAssumptions.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(dgv_ColumnHeaderMouseClick);
			dgvAssumptions.DataBindingComplete	+= new DataGridViewBindingCompleteEventHandler(dgv_DataBindingComplete);

			dgvDescriptions.CellValueChanged	+= new DataGridViewCellEventHandler(dgv_CellValueChanged);
			dgvDescriptions.DataError			+= new DataGridViewDataErrorEventHandler(dgv_DataError);
			dgvDescriptions.VisibleChanged		+= new EventHandler(dgv_VisibleChanged);
			dgvDescriptions.SelectionChanged	+= new EventHandler(dgv_SelectionChanged);
            dgvDescriptions.ColumnHeaderMouseClick += new DataGridViewCellMouseEventHandler(dgv_ColumnHeaderMouseClick);
			dgvDescriptions.DataBindingComplete	+= new DataGridViewBindingCompleteEventHandler(dgv_DataBindingComplete);
        }

        /// <summary>
        /// Each removal passes a new delegate instance; it still detaches the handler because
        /// delegates compare equal by target and method.
        /// </summary>
        private void RemoveDataGridEventHandlers()
        {
            if (dgvAssumptions != null)
            {
                dgvAssumptions.CellValueChanged -= new DataGridViewCellEventHandler(dgv_CellValueChanged);
                dgvAssumptions.CellDoubleClick -= new DataGridViewCellEventHandler(dgvAssumptions_CellDoubleClick);
                dgvAssumptions.DataError -= new DataGridViewDataErrorEventHandler(dgv_DataError);
                dgvAssumptions.SelectionChanged -= new EventHandler(dgv_SelectionChanged);
                dgvAssumptions.VisibleChanged -= new EventHandler(dgv_VisibleChanged);
                dgvAssumptions.ColumnHeaderMouseClick -= new DataGridViewCellMouseEventHandler(dgv_ColumnHeaderMouseClick);
                dgvAssumptions.DataBindingComplete -= new DataGridViewBindingCompleteEventHandler(dgv_DataBindingComplete);
            }

            if (dgvDescriptions != null)
            {
                dgvDescriptions.CellValueChanged -= new DataGridViewCellEventHandler(dgv_CellValueChanged);
                dgvDescriptions.DataError -= new DataGridViewDataErrorEventHandler(dgv_DataError);
                dgvDescriptions.VisibleChanged -= new EventHandler(dgv_VisibleChanged);
                dgvDescriptions.SelectionChanged -= new EventHandler(dgv_SelectionChanged);
                dgvDescriptions.ColumnHeaderMouseClick -= new DataGridViewCellMouseEventHandler(dgv_ColumnHeaderMouseClick);
                dgvDescriptions.DataBindingComplete -= new DataGridViewBindingCompleteEventHandler(dgv_DataBindingComplete);
            }
        }
		#endregion

		#region Public Declarations
		/// <summary>
		/// Marks the assumptions grid before the base load. The visible handler marks it again on
		/// its first display, and the descriptions grid is marked only when its tab is shown.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			MarkAllDefaultSettings(dgvAssumptions);
			base.OnLoad(e);
		}
		/// <summary>
		/// Hiding the check box unchecks it, so OK saves permanently. It also grows the tab control
		/// by the gap down to the box's bottom: with the designer sizes, 323 + (396 + 17 − (67 +
		/// 323)) = 346.
		/// </summary>
		public bool AllowTemporaryConfiguration
		{
			get { return chkTemporaryChanges.Visible; }
			set 
			{ 
				chkTemporaryChanges.Visible = value; 
				if (!value) 
				{
					tabControl1.Height = _tabCntrlBottom + (chkTemporaryChanges.Bottom - tabControl1.Bottom);
					chkTemporaryChanges.Checked = false;
				}
				else
					tabControl1.Height = _tabCntrlBottom;
			}
		}
		public bool TemporaryConfiguration
		{
			get { return chkTemporaryChanges.Checked; }
			set { chkTemporaryChanges.Checked = value; }
		}
		/// <summary>
		/// When no OK has built a clone yet, this clones the manager's current settings. After a
		/// temporary OK it returns the manager that holds the dialog's edits, and with no manager
		/// it returns null.
		/// </summary>
		public CIComponentsConfigurationManager ConfigurationClone
		{
			get
			{
				if (_configClone == null && _configSettings != null)
				{
					// clone the current configuration manager settings for this session's changes.
					_configClone = new CIComponentsConfigurationManager(_configSettings.HostName);
					_configClone.AssumptionProperties	= _configSettings.AssumptionProperties.Clone();
					_configClone.ComponentDescriptions	= _configSettings.ComponentDescriptions.Clone();
				}
				return _configClone;
			}
		}
		#endregion
		#region EVENT HANDLER METHODS
		private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			EnableButtons();
		}
		// Initialize fields when first displayed
		private void dgv_VisibleChanged(object sender, EventArgs e)
		{
			DataGridView dgv = sender as DataGridView;
			if (dgv == null)
				return;
			if (dgv.Visible)
			{
				if (dgv == dgvDescriptions)
				{
					// shrink the description columns to some maximum value
					if (_descFirstDisplay && (dgvDescriptions.Columns[_colDesc].Width > _maxColWidth))
					{
						// AutoSizeMode is switched off first; otherwise the AllCells mode set by
						// the Format methods would keep setting the width.
						dgvDescriptions.Columns[_colDesc].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
						dgvDescriptions.Columns[_colDesc].Width = _maxColWidth;
					}
					// hide the table key
					dgvDescriptions.Columns["Key"].Visible = false;
					MarkAllDefaultSettings(dgvDescriptions);
					_descFirstDisplay = false;
				}
				else
				{
					// shrink the assumptions columns to some maximum value
					if (_assmptFirstDisplay)
					{
						foreach (DataGridViewColumn col in dgvAssumptions.Columns)
						{
							if (col.Width > _maxColWidth)
							{
								col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
								col.Width = _maxColWidth;
							}
						}
						MarkAllDefaultSettings(dgvAssumptions);
						_assmptFirstDisplay = false;
					}
				}
				EnableButtons();
			}
		}
		/// <summary>
		/// Marks only the edited row. Changes made by the marking itself arrive while _ignoreChange
		/// is true and are skipped.
		/// </summary>
		private void dgv_CellValueChanged(object sender, DataGridViewCellEventArgs e)
		{
			if (!_ignoreChange)
			{
				_edited = true;
				MarkDefaultSettings(((DataGridView)sender).Rows[e.RowIndex]);
			}
		}
		private void dgv_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			DataGridView dgv = sender as DataGridView;
			// The bounds check guards the cell lookup. Clearing the editing control's text drops
			// the rejected input before the expected type name is shown to the user.
			if (dgv != null && e.RowIndex < dgv.Rows.Count && e.ColumnIndex < dgv.Columns.Count)
			{
				DataGridViewCell cell = dgv.Rows[e.RowIndex].Cells[e.ColumnIndex];
				// clear the text
				if (dgv.EditingControl != null)
					dgv.EditingControl.Text = "";
				MessageBox.Show(this, "Incorrect type entered; please enter a " + cell.ValueType.Name, "Invalid Type", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
		private void dgvAssumptions_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			// A double-click on the column header gives row index −1, which is skipped.
			if (e.RowIndex >= 0)
				ShowAssumptionDetails(e.RowIndex);
		}

		private void dgv_SelectionChanged(object sender, EventArgs e)
		{
			EnableButtons();
		}
        /// <summary>
        /// Re-marks every row after a header click, so the italics and tooltips match the item each
        /// row now holds.
        /// </summary>
        void dgv_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            MarkAllDefaultSettings(sender as DataGridView);
        }
		#endregion
		#region Data Grid Views fill and format
		// Assumptions DataGridView
		private void BuildAssumptionsDataGrid()
		{
			_assmptnClone = _configSettings.AssumptionProperties.Clone();
			srcAssumptions.DataSource = this.BuildAssumptionsDataView(_assmptnClone);

			dgvAssumptions.AutoGenerateColumns = true;
			dgvAssumptions.DataSource = srcAssumptions;
			FormatAssumptionsColumns();
			dgvAssumptions.Sort(dgvAssumptions.Columns[_colName], ListSortDirection.Ascending);
		}
		/// <summary>
		/// Hides and names the generated columns. Under mono the grid generates its columns again when
		/// its handle is made, so this runs again each time its binding completes.
		/// </summary>
		private void FormatAssumptionsColumns()
		{
			// Column names are the view's property names; OwnerProperty holds the wrapped property
			// and is kept out of sight.
			dgvAssumptions.Columns["OwnerProperty"].Visible = false;
			dgvAssumptions.Columns["DefaultValue"].HeaderText = _colDefVal;
			dgvAssumptions.Columns["References"].HeaderText = _colRef;
			// Generated columns are read-only when their property cannot be set, and such columns
			// are shaded with the control colour.
			foreach (DataGridViewColumn col in dgvAssumptions.Columns)
			{
				col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
				if (col.ReadOnly)
					col.DefaultCellStyle.BackColor = SystemColors.Control;
			}
		}
		/// <summary>
		/// One view is made per property, in enumeration order. Each view keeps its property as
		/// OwnerProperty, which the details dialog and the restore code change directly.
		/// </summary>
		private SortableSearchableList<AssumptionPropertyDataView> BuildAssumptionsDataView(CIAssumptionProperties assumptionProperties)
		{
			SortableSearchableList<AssumptionPropertyDataView> dataView = new SortableSearchableList<AssumptionPropertyDataView>();			
			foreach (CIAssumptionProperty assumption in assumptionProperties)
			{
				dataView.Add(new AssumptionPropertyDataView(assumption));
			}
			return dataView;
		}

		// Descriptions DataGridView
		private void BuildDescriptionsDataGrid()
		{
			_descClone = _configSettings.ComponentDescriptions.Clone();
			srcDescriptions.DataSource = this.BuildDescriptionsDataView(_descClone);

			dgvDescriptions.AutoGenerateColumns = true;
			dgvDescriptions.DataSource = this.srcDescriptions;
			FormatDescriptionsColumns();
			dgvDescriptions.Sort(dgvDescriptions.Columns[_colName], ListSortDirection.Ascending);
		}
		private void FormatDescriptionsColumns()
		{
			dgvDescriptions.Columns[_colName].ReadOnly = true;
			dgvDescriptions.Columns[_colName].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			dgvDescriptions.Columns[_colName].DefaultCellStyle.BackColor = SystemColors.Control;
			dgvDescriptions.Columns[_colDesc].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			dgvDescriptions.Columns["Key"].Visible = false;
		}
		/// <summary>
		/// Formatting is applied again to whichever grid finished binding; any sender other than
		/// the assumptions grid is treated as the descriptions grid.
		/// </summary>
		private void dgv_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
		{
			if (sender == dgvAssumptions)
				FormatAssumptionsColumns();
			else
				FormatDescriptionsColumns();
		}
		private SortableSearchableList<CIDescription> BuildDescriptionsDataView(CIDescriptions descriptions)
		{
			SortableSearchableList<CIDescription> dataView = new SortableSearchableList<CIDescription>();
			foreach (CIDescription description in descriptions)
			{
				dataView.Add(description);
			}
			return dataView;
		}

		// Italicize configuration that doesn't match the system default values
		private void MarkAllDefaultSettings(DataGridView dgv)
		{
			foreach(DataGridViewRow row in dgv.Rows)
			{
				MarkDefaultSettings(row);
			}
		}
		/// <summary>
		/// Handles two kinds of row. An assumption row's description has the marker removed while
		/// IsDefault is evaluated, so the marker's own text is not part of what IsDefault sees. The
		/// description is then restored, and the marker is finally added or removed to match the
		/// result. For example, "Slope" + marker on a property now at default becomes "Slope";
		/// plain "Slope" on a changed property becomes "Slope" + marker.
		/// </summary>
		private void MarkDefaultSettings(DataGridViewRow row)
		{
			AssumptionPropertyDataView assumpView = row.DataBoundItem as AssumptionPropertyDataView;
			if (assumpView != null)
			{
				bool isDefault;
				CIAssumptionProperty property = assumpView.OwnerProperty;
				string orgDesc = "";
				// clear the marker that denotes changes from the system default
				if (property.Description.Contains(_notDefaultString))
				{
					orgDesc = property.Description;
					_ignoreChange = true;
					property.Description = orgDesc.Replace(_notDefaultString, "");
					_ignoreChange = false;
				}
				if (!property.IsDefault)
				{
					// A non-default row gets an italic version of the grid font and a tooltip on
					// its Name cell.
					Font font = new Font(dgvAssumptions.DefaultCellStyle.Font, FontStyle.Italic);
					row.DefaultCellStyle.Font = font;

					string tipText = "One or more parameters differ from the system default.";
					row.Cells[_colName].ToolTipText = tipText;
					isDefault = false;
				}
				else
				{
					row.DefaultCellStyle.Font = dgvAssumptions.DefaultCellStyle.Font;
					row.Cells[_colName].ToolTipText = "";
					isDefault = true;
				}
				// reset description
				if (orgDesc != "")
				{
					_ignoreChange = true;
					property.Description = orgDesc;
					_ignoreChange = false;
				}

				if (isDefault)
				{
					if (property.Description.Contains(_notDefaultString))
					{
						_ignoreChange = true;
						property.Description = property.Description.Replace(_notDefaultString, "");
						_ignoreChange = false;
					}
				}
				else
				{
					if (!property.Description.Contains(_notDefaultString))
					{
						_ignoreChange = true;
						property.Description += _notDefaultString;
						_ignoreChange = false;
					}
				}
			}
			else
			{
				// Description rows are compared with GetSystemDefaultDescription, and no marker is
				// added to them. A differing row is italicised, and its Description cell's tooltip
				// shows the default text.
				CIDescription compDesc = row.DataBoundItem as CIDescription;
				if (compDesc != null)
				{
					string defaultDesc = compDesc.GetSystemDefaultDescription();

					if (compDesc.Description != defaultDesc)
					{
						Font font = new Font(dgvDescriptions.DefaultCellStyle.Font, FontStyle.Italic);
						row.DefaultCellStyle.Font = font;
						row.Cells[_colDesc].ToolTipText = "System Default: " + defaultDesc;
					}
					else
					{
						row.DefaultCellStyle.Font = dgvDescriptions.DefaultCellStyle.Font;
						row.Cells[_colDesc].ToolTipText = "";
					}
				}
			}
		}
		#endregion
		#region Action methods
		/// <summary>
		/// The visibility of the assumptions grid stands for the selected tab. Properties needs
		/// exactly one distinct row among the selected cells, and is always off on the descriptions
		/// tab.
		/// </summary>
		private void EnableButtons()
		{
			// one and only one row must be selected for the properties button
			ArrayList selectedRowIndices;
			DataGridView dgv;
			if (dgvAssumptions.Visible)
			{
				selectedRowIndices = this.GetSelectedRowIndices(dgvAssumptions);
				btnProperties.Enabled = (selectedRowIndices.Count == 1);
				dgv = dgvAssumptions;
			}
			else
			{
				selectedRowIndices = GetSelectedRowIndices(dgvDescriptions);
				btnProperties.Enabled = false;
				dgv = dgvDescriptions;
			}
			/*
			 * the selected rows property does not exist unless the user selects by row, not cell.
			 * Multiple or single rows may be selected for the Restore Settings; count selected cells instead.
			 */
			if (dgv.SelectedRows.Count == 0)
				btnRestoreDefaults.Enabled = (selectedRowIndices.Count > 0);
			else
				btnRestoreDefaults.Enabled = true;
		}
		/// <summary>
		/// Collects the distinct row indices of the selected cells in enumeration order; for
		/// example, cells in rows 2, 2 and 5 give [2, 5].
		/// </summary>
		private ArrayList GetSelectedRowIndices(DataGridView dgv)
		{
			ArrayList indices = new ArrayList();
			foreach (DataGridViewCell cell in dgv.SelectedCells)
			{
				if (!indices.Contains(cell.RowIndex))
				{
					indices.Add(cell.RowIndex);
				}
			}
			return indices;
		}
		#endregion
		#region Details & OK & Cancel & Restore Defaults methods
		/// <summary>
		/// The details dialog changes OwnerProperty directly. On OK the row is refreshed from the
		/// list and re-marked, and _edited is set; on any other result, nothing is refreshed or
		/// flagged.
		/// </summary>
		private void ShowAssumptionDetails(int rowIndex)
		{
			AssumptionPropertyDataView assumpView = (AssumptionPropertyDataView)dgvAssumptions.Rows[rowIndex].DataBoundItem;
			CompAssumptionDetails propertyDetails = new CompAssumptionDetails(assumpView.OwnerProperty, _notDefaultString);
			if (propertyDetails.ShowDialog() == DialogResult.OK)
			{
				// indirectly update the rows value in the data grid through the list
				srcAssumptions.ResetItem(rowIndex);
				MarkDefaultSettings(dgvAssumptions.Rows[rowIndex]);
				_edited = true;
			}
		}
		/// <summary>
		/// Restores each listed row on its bound object, then refreshes and re-marks that row while
		/// binding is suspended. _edited is set even when the list is empty.
		/// </summary>
		private void RestoreDefaults(DataGridView dgv, ArrayList selectedRows)
		{
			if (dgv == dgvAssumptions)
			{
				srcAssumptions.SuspendBinding();
				foreach (int index in selectedRows)
				{
					AssumptionPropertyDataView propView = (AssumptionPropertyDataView)dgvAssumptions.Rows[index].DataBoundItem;
					propView.OwnerProperty.RestoreSystemDefaults();
					srcAssumptions.ResetItem(index);
					MarkDefaultSettings(dgvAssumptions.Rows[index]);
				}
				srcAssumptions.ResumeBinding();
			}
			else
			{
				srcDescriptions.SuspendBinding();
				foreach (int index in selectedRows)
				{
					CIDescription description = (CIDescription)dgvDescriptions.Rows[index].DataBoundItem;
					description.RestoreSystemDefaults();
					srcDescriptions.ResetItem(index);
					MarkDefaultSettings(dgvDescriptions.Rows[index]);
				}
				srcDescriptions.ResumeBinding();
			}
			_edited = true;
		}

		/// <summary>
		/// A row fails when Minimum &gt; Maximum or when DefaultValue lies outside the range.
		/// Failing rows are adjusted in place and selected, and false is returned. For example,
		/// Minimum 10, Maximum 5, Default 7 becomes Minimum 4, then Maximum 7, so the next OK
		/// passes for that row unless it is edited again.
		/// </summary>
		private bool ValidateData()
		{
			bool returnValue = true;
			ArrayList errorRows = new ArrayList();

			// validate data
			foreach (DataGridViewRow row in dgvAssumptions.Rows)
			{
				AssumptionPropertyDataView assumpView = (AssumptionPropertyDataView)row.DataBoundItem;
				if (assumpView.Minimum > assumpView.Maximum || assumpView.DefaultValue < assumpView.Minimum || assumpView.DefaultValue > assumpView.Maximum)
				{
					if (assumpView.Minimum > assumpView.Maximum)
						assumpView.Minimum = assumpView.Maximum - 1;
					if (assumpView.DefaultValue < assumpView.Minimum)
						assumpView.Minimum = assumpView.DefaultValue;
					if (assumpView.DefaultValue > assumpView.Maximum)
						assumpView.Maximum = assumpView.DefaultValue;
					errorRows.Add(row.Index);
				}
			}

			if (errorRows.Count > 0)
			{
				returnValue = false;
				// MultiSelect is turned on so that every failing row can be selected at once.
				dgvAssumptions.MultiSelect = true;
				dgvAssumptions.ClearSelection();
				foreach(int rowIndex in errorRows)
				{
					dgvAssumptions.Rows[rowIndex].Selected = true;
				}
				dgvAssumptions.Refresh();
			}			
			return returnValue;
		}
		#endregion
		#region Button Handlers
		/// <summary>
		/// DialogResult is set to OK before Close, so the Disposed handler leaves the clones alone.
		/// A temporary OK puts the clones in a new manager and leaves _configSettings untouched. An
		/// unedited OK closes with DialogResult still Cancel, so the caller sees Cancel and the
		/// clones are cleared.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if (_edited)
			{
				// check for validity
				if (ValidateData())
				{
					// inform parent of new configuration
					this.DialogResult = DialogResult.OK;
					if (chkTemporaryChanges.Checked)
					{
						_configClone = new CIComponentsConfigurationManager(_configSettings.HostName);
						_configClone.ComponentDescriptions		= _descClone;
						_configClone.AssumptionProperties		= _assmptnClone;
					}
					else
					{
						_configSettings.ComponentDescriptions		= _descClone;
						_configSettings.AssumptionProperties		= _assmptnClone;
						// The form is passed as the source of the manager's modified notice, and
						// only after both settings sets have been replaced.
						_configSettings.RaiseConfigurationModified(this);
					}
					this.Close();
				}
				else
					MessageBox.Show(this, CIResourceLoader.LoadString("msg_msg_ConfigInvalidValues_multi"), CIResourceLoader.LoadString("title_badrange"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, null, 400, true);
			}
			else
				this.Close();
		}

		/// <summary>
		/// Builds the list of every row index for each grid in turn. The list is reused for the
		/// second grid only after the first RestoreDefaults call has finished with it.
		/// </summary>
		private void btnRestoreAllDefaults_Click(object sender, System.EventArgs e)
		{
			ArrayList selectedRows = new ArrayList();
			for (int i = 0; i < dgvAssumptions.Rows.Count; ++i)
				selectedRows.Add(i);
			RestoreDefaults(dgvAssumptions, selectedRows);

			selectedRows.Clear();
			for (int i = 0; i < dgvDescriptions.Rows.Count; ++i)
				selectedRows.Add(i);
			RestoreDefaults(dgvDescriptions, selectedRows);
			_edited = true;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
            RenmeLix.Utility.CVHtmlHelper.DisplayTopic(604);
		}

		private void btnProperties_Click(object sender, System.EventArgs e)
		{
			// The single-row rule is checked here as well as in EnableButtons, and a message is
			// shown when it fails.
			ArrayList selectedRows = this.GetSelectedRowIndices(dgvAssumptions);
			if (selectedRows.Count == 1)
				ShowAssumptionDetails((int)selectedRows[0]);
			else
			{
				MessageBox.Show(this, "Select one and only one item for which to display the properties", "", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			return;
	
		}

		private void btnRestoreDefaults_Click(object sender, System.EventArgs e)
		{
			ArrayList selectedRows;
			// Acts on the grid of the visible tab. With nothing selected, RestoreDefaults loops
			// over nothing, but the form is still flagged as edited.
			if (dgvAssumptions.Visible)
			{
				selectedRows = GetSelectedRowIndices(dgvAssumptions);
				RestoreDefaults(dgvAssumptions, selectedRows);
			}
			else
			{
				selectedRows = GetSelectedRowIndices(dgvDescriptions);
				RestoreDefaults(dgvDescriptions, selectedRows);
			}
			_edited = true;
		}
		#endregion
		#region INITIALIZATION CODE
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CICompConfiguration));
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabAssumptions = new System.Windows.Forms.TabPage();
			this.dgvAssumptions = new System.Windows.Forms.DataGridView();
			this.tabDescriptions = new System.Windows.Forms.TabPage();
			this.dgvDescriptions = new System.Windows.Forms.DataGridView();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.srcAssumptions = new System.Windows.Forms.BindingSource(this.components);
			this.srcDescriptions = new System.Windows.Forms.BindingSource(this.components);
			this.lblTitle = new RenmeLix.BasicUI.CVBasicTitleLabel();
			this.chkTemporaryChanges = new System.Windows.Forms.CheckBox();
			this.btnRestoreAllDefaults = new System.Windows.Forms.Button();
			this.btnProperties = new System.Windows.Forms.Button();
			this.btnRestoreDefaults = new System.Windows.Forms.Button();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			this.tabControl1.SuspendLayout();
			this.tabAssumptions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvAssumptions)).BeginInit();
			this.tabDescriptions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvDescriptions)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.srcAssumptions)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.srcDescriptions)).BeginInit();
			this.SuspendLayout();
			// 
			// pctLogo
			// 
			this.pctLogo.Location = new System.Drawing.Point(650, 0);
			// 
			// btnHelp
			// 
			this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
			this.btnHelp.Location = new System.Drawing.Point(80, 34);
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.tabControl1.Controls.Add(this.tabAssumptions);
			this.tabControl1.Controls.Add(this.tabDescriptions);
			this.tabControl1.Location = new System.Drawing.Point(12, 67);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(658, 323);
			this.tabControl1.TabIndex = 0;
			// 
			// tabAssumptions
			// 
			this.tabAssumptions.Controls.Add(this.dgvAssumptions);
            this.tabAssumptions.Location = new System.Drawing.Point(4, 22);
			this.tabAssumptions.Name = "tabAssumptions";
			this.tabAssumptions.Padding = new System.Windows.Forms.Padding(3);
			this.tabAssumptions.Size = new System.Drawing.Size(650, 297);
			this.tabAssumptions.TabIndex = 0;
			this.tabAssumptions.Text = "Assumption Values";
			this.tabAssumptions.UseVisualStyleBackColor = true;
			// 
			// dgvAssumptions
			// 
			this.dgvAssumptions.AllowUserToAddRows = false;
			this.dgvAssumptions.AllowUserToDeleteRows = false;
			this.dgvAssumptions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvAssumptions.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvAssumptions.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.dgvAssumptions.Location = new System.Drawing.Point(3, 3);
			this.dgvAssumptions.Name = "dgvAssumptions";
			this.dgvAssumptions.RowHeadersVisible = false;
			this.dgvAssumptions.RowHeadersWidth = 30;
			this.dgvAssumptions.Size = new System.Drawing.Size(644, 291);
			this.dgvAssumptions.TabIndex = 0;
			// 
			// tabDescriptions
			// 
			this.tabDescriptions.Controls.Add(this.dgvDescriptions);
            this.tabDescriptions.Location = new System.Drawing.Point(4, 22);
			this.tabDescriptions.Name = "tabDescriptions";
			this.tabDescriptions.Padding = new System.Windows.Forms.Padding(3);
			this.tabDescriptions.Size = new System.Drawing.Size(650, 297);
			this.tabDescriptions.TabIndex = 1;
			this.tabDescriptions.Text = "Component Descriptions";
			this.tabDescriptions.UseVisualStyleBackColor = true;
			// 
			// dgvDescriptions
			// 
			this.dgvDescriptions.AllowUserToAddRows = false;
			this.dgvDescriptions.AllowUserToDeleteRows = false;
			this.dgvDescriptions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvDescriptions.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvDescriptions.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.dgvDescriptions.Location = new System.Drawing.Point(3, 3);
			this.dgvDescriptions.Name = "dgvDescriptions";
			this.dgvDescriptions.RowHeadersVisible = false;
			this.dgvDescriptions.Size = new System.Drawing.Size(644, 291);
			this.dgvDescriptions.TabIndex = 0;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.Location = new System.Drawing.Point(494, 426);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(86, 23);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "Save && Close";
			this.btnOK.UseVisualStyleBackColor = false;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.Location = new System.Drawing.Point(586, 426);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(86, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblTitle
			// 
			this.lblTitle.AutoSize = true;
			this.lblTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblTitle.Location = new System.Drawing.Point(12, 9);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(163, 20);
			this.lblTitle.TabIndex = 3;
			this.lblTitle.Text = "CI Default Settings";
			// 
			// chkTemporaryChanges
			// 
			this.chkTemporaryChanges.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.chkTemporaryChanges.AutoSize = true;
			this.chkTemporaryChanges.Location = new System.Drawing.Point(20, 396);
			this.chkTemporaryChanges.Name = "chkTemporaryChanges";
			this.chkTemporaryChanges.Size = new System.Drawing.Size(185, 17);
			this.chkTemporaryChanges.TabIndex = 5;
			this.chkTemporaryChanges.Text = "Temporary changes; do not save.";
			this.chkTemporaryChanges.UseVisualStyleBackColor = true;
			// 
			// btnRestoreAllDefaults
			// 
			this.btnRestoreAllDefaults.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnRestoreAllDefaults.BackColor = System.Drawing.SystemColors.Control;
			this.btnRestoreAllDefaults.Location = new System.Drawing.Point(12, 426);
			this.btnRestoreAllDefaults.Name = "btnRestoreAllDefaults";
			this.btnRestoreAllDefaults.Size = new System.Drawing.Size(114, 23);
			this.btnRestoreAllDefaults.TabIndex = 6;
			this.btnRestoreAllDefaults.Text = "Restore All Defaults";
			this.btnRestoreAllDefaults.UseVisualStyleBackColor = false;
			this.btnRestoreAllDefaults.Click += new System.EventHandler(this.btnRestoreAllDefaults_Click);
			// 
			// btnProperties
			// 
			this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
			this.btnProperties.Enabled = false;
			this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
			this.btnProperties.Location = new System.Drawing.Point(12, 34);
			this.btnProperties.Name = "btnProperties";
			this.btnProperties.Size = new System.Drawing.Size(28, 28);
			this.btnProperties.TabIndex = 8;
			this.btnProperties.UseVisualStyleBackColor = false;
			this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
			// 
			// btnRestoreDefaults
			// 
			this.btnRestoreDefaults.BackColor = System.Drawing.SystemColors.Control;
			this.btnRestoreDefaults.Enabled = false;
			this.btnRestoreDefaults.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnRestoreDefaults.Image = ((System.Drawing.Image)(resources.GetObject("btnRestoreDefaults.Image")));
			this.btnRestoreDefaults.Location = new System.Drawing.Point(46, 34);
			this.btnRestoreDefaults.Name = "btnRestoreDefaults";
			this.btnRestoreDefaults.Size = new System.Drawing.Size(28, 28);
			this.btnRestoreDefaults.TabIndex = 9;
			this.btnRestoreDefaults.UseVisualStyleBackColor = false;
			this.btnRestoreDefaults.Click += new System.EventHandler(this.btnRestoreDefaults_Click);
			// 
			// CICompConfiguration
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(682, 464);
			this.Controls.Add(this.btnRestoreDefaults);
			this.Controls.Add(this.btnProperties);
			this.Controls.Add(this.btnRestoreAllDefaults);
			this.Controls.Add(this.chkTemporaryChanges);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.tabControl1);
			this.Name = "CICompConfiguration";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Common Impacts Configuration";
			this.Controls.SetChildIndex(this.tabControl1, 0);
			this.Controls.SetChildIndex(this.btnOK, 0);
			this.Controls.SetChildIndex(this.btnCancel, 0);
			this.Controls.SetChildIndex(this.lblTitle, 0);
			this.Controls.SetChildIndex(this.pctLogo, 0);
			this.Controls.SetChildIndex(this.chkTemporaryChanges, 0);
			this.Controls.SetChildIndex(this.btnHelp, 0);
			this.Controls.SetChildIndex(this.btnRestoreAllDefaults, 0);
			this.Controls.SetChildIndex(this.btnProperties, 0);
			this.Controls.SetChildIndex(this.btnRestoreDefaults, 0);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			this.tabControl1.ResumeLayout(false);
			this.tabAssumptions.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvAssumptions)).EndInit();
			this.tabDescriptions.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dgvDescriptions)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.srcAssumptions)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.srcDescriptions)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
		#endregion
	}
}
