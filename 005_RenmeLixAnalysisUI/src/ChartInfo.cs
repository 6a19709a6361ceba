/*
 * Provides the chart options dialog: display checkboxes, color scheme and chart type pickers, and
 * a list of the items in the chart. Callers fill it through the public properties and methods, and
 * user actions go back out through events that carry the selected item's Guid or the chosen chart
 * type. When the caller sets the chart type to None, a "Mixed type" placeholder is added to the
 * chart type combo, and it is removed once a real type is picked. A null color scheme works the
 * same way with a "Mixed colors" text item. PositionCheckBoxes stacks the optional checkboxes so
 * that hidden ones leave no gap.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{

	//***************************
	public class ChartInfo : System.Windows.Forms.Form
	{
		// properties:

		private string _mixedProperty = "Mixed";
		/// <summary>
		/// Tracks whether the items section is shown, so ItemsListVisible resizes the form only
		/// when the value really changes.
		/// </summary>
		private bool _itemsVisible = true;
		/// <summary>
		/// Pixels the form height shrinks by when the items section is hidden, and grows by when it
		/// is shown again.
		/// </summary>
		private int _yChange = 138;

		// controls
		internal System.Windows.Forms.CheckBox chkVerticalLabels;
		/// <summary>
		/// Set by any color combo selection change and cleared when the form is shown, so only
		/// selections made after the dialog appears are reported.
		/// </summary>
		private bool _bColorChanged;
		internal System.Windows.Forms.Button btnCancel;
		internal System.Windows.Forms.CheckBox chkOutsideLabels;
		internal System.Windows.Forms.CheckBox chkRangeMarkers;
		/// <summary>
		/// Placeholder for the None chart type. It is built in Initialize after the real types are
		/// added, so it appears in the combo only when SelectedChartType is set to None.
		/// </summary>
		private ComboItem _nullTypeItem = null;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label lblItemsInChart;
		internal System.Windows.Forms.Label lblChartName;
		internal System.Windows.Forms.Label lblSubtitle;
		internal System.Windows.Forms.ListView lstItems;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnModifyAssumptions;
		internal System.Windows.Forms.ColumnHeader colName;
		internal System.Windows.Forms.ColumnHeader colType;
		internal RenmeLix.BasicUI.ColorSchemeCombo cboColor;
		internal System.Windows.Forms.Label lblColorScheme;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.CheckBox chk3D;
		internal System.Windows.Forms.CheckBox chkLegend;
		internal System.Windows.Forms.CheckBox chkValues;
		internal System.Windows.Forms.ToolTip Tips;
		internal System.Windows.Forms.Button btnViewItem;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.ComboBox cboChartType;

		//**
		public ChartInfo()
		{
			// Initialize uses the controls that InitializeComponent creates, so this order is
			// required.
			InitializeComponent();
			Initialize();
		}

		//**
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit dispose, not during
			// finalization.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChartInfo));
			this.lstItems = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.colType = new System.Windows.Forms.ColumnHeader();
			this.lblItemsInChart = new System.Windows.Forms.Label();
			this.lblChartName = new System.Windows.Forms.Label();
			this.lblSubtitle = new System.Windows.Forms.Label();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnModifyAssumptions = new System.Windows.Forms.Button();
			this.lblColorScheme = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.chk3D = new System.Windows.Forms.CheckBox();
			this.chkLegend = new System.Windows.Forms.CheckBox();
			this.chkValues = new System.Windows.Forms.CheckBox();
			this.Tips = new System.Windows.Forms.ToolTip(this.components);
			this.btnViewItem = new System.Windows.Forms.Button();
			this.Label1 = new System.Windows.Forms.Label();
			this.cboChartType = new System.Windows.Forms.ComboBox();
			this.chkVerticalLabels = new System.Windows.Forms.CheckBox();
			this.btnCancel = new System.Windows.Forms.Button();
			this.chkOutsideLabels = new System.Windows.Forms.CheckBox();
			this.cboColor = new RenmeLix.BasicUI.ColorSchemeCombo();
			this.chkRangeMarkers = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// lstItems
			// 
			this.lstItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colType});
			this.lstItems.FullRowSelect = true;
			this.lstItems.GridLines = true;
			this.lstItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstItems.Location = new System.Drawing.Point(5, 193);
			this.lstItems.MultiSelect = false;
			this.lstItems.Name = "lstItems";
			this.lstItems.Size = new System.Drawing.Size(337, 118);
			this.lstItems.TabIndex = 1;
			this.lstItems.UseCompatibleStateImageBehavior = false;
			this.lstItems.View = System.Windows.Forms.View.Details;
			this.lstItems.SelectedIndexChanged += new System.EventHandler(this.lstItems_SelectedIndexChanged);
			// 
			// colName
			// 
			this.colName.Text = "Item";
			this.colName.Width = 217;
			// 
			// colType
			// 
			this.colType.Text = "Type";
			this.colType.Width = 100;
			// 
			// lblItemsInChart
			// 
			this.lblItemsInChart.Location = new System.Drawing.Point(7, 171);
			this.lblItemsInChart.Name = "lblItemsInChart";
			this.lblItemsInChart.Size = new System.Drawing.Size(241, 24);
			this.lblItemsInChart.TabIndex = 2;
			this.lblItemsInChart.Text = "Items in Chart:";
			this.lblItemsInChart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblChartName
			// 
			this.lblChartName.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblChartName.ForeColor = System.Drawing.Color.Gray;
			this.lblChartName.Location = new System.Drawing.Point(6, 6);
			this.lblChartName.Name = "lblChartName";
			this.lblChartName.Size = new System.Drawing.Size(280, 22);
			this.lblChartName.TabIndex = 3;
			this.lblChartName.Text = "Chart Name";
			// 
			// lblSubtitle
			// 
			this.lblSubtitle.Location = new System.Drawing.Point(6, 28);
			this.lblSubtitle.Name = "lblSubtitle";
			this.lblSubtitle.Size = new System.Drawing.Size(280, 16);
			this.lblSubtitle.TabIndex = 4;
			this.lblSubtitle.Text = "Subtitle";
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnOK.Location = new System.Drawing.Point(188, 323);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(74, 24);
			this.btnOK.TabIndex = 5;
			this.btnOK.Text = "&OK";
			this.btnOK.UseVisualStyleBackColor = false;
			// 
			// btnModifyAssumptions
			// 
			this.btnModifyAssumptions.BackColor = System.Drawing.SystemColors.Control;
			this.btnModifyAssumptions.Image = ((System.Drawing.Image)(resources.GetObject("btnModifyAssumptions.Image")));
			this.btnModifyAssumptions.Location = new System.Drawing.Point(312, 161);
			this.btnModifyAssumptions.Name = "btnModifyAssumptions";
			this.btnModifyAssumptions.Size = new System.Drawing.Size(28, 28);
			this.btnModifyAssumptions.TabIndex = 6;
			this.Tips.SetToolTip(this.btnModifyAssumptions, "Modify assumptions that affect this chart");
			this.btnModifyAssumptions.UseVisualStyleBackColor = false;
			this.btnModifyAssumptions.Click += new System.EventHandler(this.btnModifyAssumptions_Click);
			// 
			// lblColorScheme
			// 
			this.lblColorScheme.Location = new System.Drawing.Point(140, 48);
			this.lblColorScheme.Name = "lblColorScheme";
			this.lblColorScheme.Size = new System.Drawing.Size(142, 14);
			this.lblColorScheme.TabIndex = 11;
			this.lblColorScheme.Text = "Color Scheme:";
			// 
			// btnHelp
			// 
			this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(9, 321);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 28);
			this.btnHelp.TabIndex = 12;
			this.btnHelp.UseVisualStyleBackColor = false;
			// 
			// chk3D
			// 
			this.chk3D.Location = new System.Drawing.Point(6, 88);
			this.chk3D.Name = "chk3D";
			this.chk3D.Size = new System.Drawing.Size(130, 18);
			this.chk3D.TabIndex = 13;
			this.chk3D.Text = "3D";
			// 
			// chkLegend
			// 
			this.chkLegend.Location = new System.Drawing.Point(6, 68);
			this.chkLegend.Name = "chkLegend";
			this.chkLegend.Size = new System.Drawing.Size(130, 18);
			this.chkLegend.TabIndex = 14;
			this.chkLegend.Text = "Display Legend";
			// 
			// chkValues
			// 
			this.chkValues.Location = new System.Drawing.Point(6, 48);
			this.chkValues.Name = "chkValues";
			this.chkValues.Size = new System.Drawing.Size(130, 18);
			this.chkValues.TabIndex = 15;
			this.chkValues.Text = "Display Values";
			// 
			// btnViewItem
			// 
			this.btnViewItem.BackColor = System.Drawing.SystemColors.Control;
			this.btnViewItem.Enabled = false;
			this.btnViewItem.Image = ((System.Drawing.Image)(resources.GetObject("btnViewItem.Image")));
			this.btnViewItem.Location = new System.Drawing.Point(280, 161);
			this.btnViewItem.Name = "btnViewItem";
			this.btnViewItem.Size = new System.Drawing.Size(28, 28);
			this.btnViewItem.TabIndex = 16;
			this.Tips.SetToolTip(this.btnViewItem, "Assumption Properties");
			this.btnViewItem.UseVisualStyleBackColor = false;
			this.btnViewItem.Click += new System.EventHandler(this.btnViewItem_Click);
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(140, 90);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(142, 14);
			this.Label1.TabIndex = 18;
			this.Label1.Text = "Chart Type:";
			// 
			// cboChartType
			// 
			this.cboChartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboChartType.Location = new System.Drawing.Point(140, 106);
			this.cboChartType.Name = "cboChartType";
			this.cboChartType.Size = new System.Drawing.Size(168, 21);
			this.cboChartType.TabIndex = 19;
			this.cboChartType.SelectedIndexChanged += new System.EventHandler(this.cboChartType_SelectedIndexChanged);
			// 
			// chkVerticalLabels
			// 
			this.chkVerticalLabels.Location = new System.Drawing.Point(6, 108);
			this.chkVerticalLabels.Name = "chkVerticalLabels";
			this.chkVerticalLabels.Size = new System.Drawing.Size(130, 18);
			this.chkVerticalLabels.TabIndex = 20;
			this.chkVerticalLabels.Text = "Vertical Value Labels";
			this.chkVerticalLabels.Visible = false;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(268, 323);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(74, 24);
			this.btnCancel.TabIndex = 21;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// chkOutsideLabels
			// 
			this.chkOutsideLabels.Location = new System.Drawing.Point(6, 128);
			this.chkOutsideLabels.Name = "chkOutsideLabels";
			this.chkOutsideLabels.Size = new System.Drawing.Size(130, 18);
			this.chkOutsideLabels.TabIndex = 22;
			this.chkOutsideLabels.Text = "Outside Labels";
			this.chkOutsideLabels.Visible = false;
			// 
			// cboColor
			// 
			this.cboColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboColor.ForeColor = System.Drawing.Color.Black;
			this.cboColor.Location = new System.Drawing.Point(140, 64);
			this.cboColor.Name = "cboColor";
			this.cboColor.SelectedName = "none";
			this.cboColor.SelectedScheme = null;
			this.cboColor.Size = new System.Drawing.Size(168, 21);
			this.cboColor.TabIndex = 7;
			this.cboColor.SelectedIndexChanged += new System.EventHandler(this.cboColor_SelectedIndexChanged);
			// 
			// chkRangeMarkers
			// 
			this.chkRangeMarkers.Location = new System.Drawing.Point(6, 148);
			this.chkRangeMarkers.Name = "chkRangeMarkers";
			this.chkRangeMarkers.Size = new System.Drawing.Size(130, 18);
			this.chkRangeMarkers.TabIndex = 23;
			this.chkRangeMarkers.Text = "Range Markers";
			this.chkRangeMarkers.Visible = false;
			// 
			// ChartInfo
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(241)))), ((int)(((byte)(246)))), ((int)(((byte)(253)))));
			this.ClientSize = new System.Drawing.Size(348, 355);
			this.Controls.Add(this.chkRangeMarkers);
			this.Controls.Add(this.chkOutsideLabels);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.chkVerticalLabels);
			this.Controls.Add(this.cboChartType);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.btnViewItem);
			this.Controls.Add(this.chkValues);
			this.Controls.Add(this.chkLegend);
			this.Controls.Add(this.chk3D);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.lblColorScheme);
			this.Controls.Add(this.cboColor);
			this.Controls.Add(this.btnModifyAssumptions);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lblSubtitle);
			this.Controls.Add(this.lblChartName);
			this.Controls.Add(this.lstItems);
			this.Controls.Add(this.lblItemsInChart);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ChartInfo";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Chart Info";
			this.ResumeLayout(false);

		}
		#endregion

		//*********************** 
		//** events

		public event System.EventHandler OnOK
		{
			// Handlers are attached straight to the button's Click event, so the sender they
			// receive is btnOK, not the form.
			add
			{
				btnOK.Click += value;
			}
			remove
			{
				btnOK.Click -= value;
			}
		}

		public event System.EventHandler OnShowHelp
		{
			add
			{
				btnHelp.Click +=value;
			}
			remove
			{
				btnHelp.Click -= value;
			}
		}

		/// <summary>
		/// Each of these item events is raised with SelectedItemID, which is Guid.Empty when no
		/// list row is selected.
		/// </summary>
		public event SelectedItemEventHandler OnViewItem;

		public event SelectedItemEventHandler OnModifyAssumption;

		public event SelectedItemEventHandler OnSelectedItemChanged;

		public event ChartTypeChangedEventHandler OnChartTypeChanged;


		//******************************
		//** public properties

		public string ChartName
		{
			set {lblChartName.Text = value;}
		}

		public string ChartSubtitle
		{
			set {lblSubtitle.Text = value;}
		}

		/// <summary>
		/// These options use CheckState rather than bool, so a caller can pass Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState VerticalLabels
		{
			get{return chkVerticalLabels.CheckState;}
			set{chkVerticalLabels.CheckState = value;}
		}

		public System.Windows.Forms.CheckState ThreeD
		{
			get{return chk3D.CheckState;}
			set{chk3D.CheckState = value;}
		}

		public System.Windows.Forms.CheckState ShowLegend
		{
			get{return chkLegend.CheckState;}
			set{chkLegend.CheckState = value;}
		}

		public System.Windows.Forms.CheckState ShowValues
		{
			get{return chkValues.CheckState;}
			set{chkValues.CheckState = value;}
		}

		public bool ShowValuesVisible
		{
			get{return chkValues.Visible;}
			set{chkValues.Visible = value;}
		}

		/// <summary>
		/// Changing visibility re-stacks the checkboxes that follow, so a hidden option leaves no
		/// empty row.
		/// </summary>
		public bool VerticalLabelsOptionVisible
		{
			get{return chkVerticalLabels.Visible;}
			set
			{
				chkVerticalLabels.Visible = value;
				PositionCheckBoxes();
			}
		}

		public System.Windows.Forms.CheckState OutsideLabels
		{
			get{return chkOutsideLabels.CheckState;}
			set{chkOutsideLabels.CheckState = value;}
		}

		public bool OutsideLabelsOptionVisible
		{
			get{return chkOutsideLabels.Visible;}
			set
			{
				chkOutsideLabels.Visible = value;
				PositionCheckBoxes();
			}
		}

		public System.Windows.Forms.CheckState RangeMarkers
		{
			get{ return chkRangeMarkers.CheckState; }
			set{ chkRangeMarkers.CheckState = value; }
		}

		public bool RangeMarkersOptionVisible
		{
			get {return chkRangeMarkers.Visible;}
			set
			{
				chkRangeMarkers.Visible = value;
				PositionCheckBoxes();
			}
		}

		public ecv_ChartType SelectedChartType
		{
			get 
			{
				// SelectedIndex is -1 when nothing is selected, and that case maps to None.
				if(cboChartType.SelectedIndex >= 0)
					return (ecv_ChartType) ComboItem.GetSelectedValue(cboChartType);
				else
					return ecv_ChartType.None;
			}
			set
			{
				// None puts the "Mixed type" placeholder at the top of the combo and selects it.
				if(value == ecv_ChartType.None)
				{
					cboChartType.Items.Insert(0, _nullTypeItem);
					cboChartType.SelectedIndex = 0;
				}
				else
				{
					// A real type removes the placeholder before selecting, so it does not stay in
					// the list as a choice.
					if(cboChartType.Items.Contains(_nullTypeItem))
						cboChartType.Items.Remove(_nullTypeItem);
					ComboItem.SelectItem(cboChartType, value);
				}
			}
		}

		public ecv_ChartType[] ChartTypeOptions
		{
			set
			{
				// Clearing the items would drop the placeholder, so the code records whether it
				// was present and puts it back at index 0.
				bool nullTypeUsed = cboChartType.Items.Contains(_nullTypeItem);
				cboChartType.Items.Clear();
				PopulateTypeOptions(value);
				if(nullTypeUsed)
					cboChartType.Items.Insert(0, _nullTypeItem);
			}
		}

		//**
		public CVColorScheme SelectedColorScheme
		{
			get{ return cboColor.SelectedScheme; }
			set
			{
				// A null scheme means the charts use mixed schemes, so a "Mixed colors" text item
				// goes on top instead of a scheme being selected.
				if(value != null)
				{
					// cboColor was sorted by scheme name before being filled with non-scheme items; if just insert
					// mixed item, first item will be scheme's "Mixed" entry and new "mixed" item will be second;
					// instead, remove all non-scheme items first
					cboColor.RemoveAllNonSchemeItems();
					cboColor.SelectedScheme = value;
				}
				else
					cboColor.InsertTextItem(0, _mixedProperty + " colors", true);
			}
		}

		public bool SelectedColorChanged
		{
			get {return _bColorChanged;}
		}

		public bool EnableViewItems
		{
			set { btnViewItem.Enabled = value; }
		}

		//**
		public bool ItemsListVisible
		{
			set
			{
				// For example, hiding a visible section gives ychg = -138, so a form 380 high
				// becomes 242. Showing the section again adds the 138 back.
				if(value != _itemsVisible)
				{
					lstItems.Visible = value;
					btnViewItem.Visible = value;
					btnModifyAssumptions.Visible = value;
					lblItemsInChart.Visible = value;

					//*- resize form
					int ychg = _itemsVisible ? -_yChange : _yChange;
					SuspendLayout();
					Size = new System.Drawing.Size(Width, Height + ychg);
					ResumeLayout(true);

					_itemsVisible = value;
				}
			}
		}

		//******************************
		//** private properties

		private Guid SelectedItemID
		{
			get
			{
				// The Tag holds the item ID that PopulateChartItems stored.
				if(lstItems.SelectedItems.Count > 0)
					return ((Guid)lstItems.SelectedItems[0].Tag);
				else
					return Guid.Empty;
			}
		}

		//*************************
		//** private methods

		private void Initialize()
		{
			// set resource strings:
			Icon = CVResourceLoader.LoadIcon("CV.ico");
			BackColor = CVResourceLoader.GetColor("formbg");

			cboColor.Initialize();
			lblItemsInChart.Text = CVResourceLoader.LoadString("str_itemsinchart");
			lblColorScheme.Text = CVResourceLoader.LoadString("str_colorscheme");
			btnModifyAssumptions.Image = CVResourceLoader.LoadBitmap("Assumptions-16.gif");
			btnOK.Text = CVResourceLoader.LoadString("btn_ok");
			colName.Text = CVResourceLoader.LoadString("str_item");
			colType.Text = CVResourceLoader.LoadString("str_type");
			chkVerticalLabels.Text = CVResourceLoader.LoadString("str_VerticalLabels");
			chkOutsideLabels.Text = CVResourceLoader.LoadString("str_OutsideLabels");
			chkRangeMarkers.Text = CVResourceLoader.LoadString("str_rangemarkers");
			Text = CVResourceLoader.LoadString("title_chartinfo");

			// Only the real chart types are added here. The placeholder is created afterward, so
			// index 0 selects the first real type.
			PopulateTypeOptions(CVChartUIHelper.AllChartTypes);
			_nullTypeItem = new ComboItem(ecv_ChartType.None, _mixedProperty + " type");
			cboChartType.SelectedIndex = 0;

			// The Shown handler finishes setup that must wait until the caller has configured the
			// dialog.
			Shown += new System.EventHandler(this.ChartInfo_Shown);
		}

		//**
		private void ChartInfo_Shown(object sender, System.EventArgs e)
		{
			_bColorChanged = false;
			// The checkboxes are positioned here because the caller may have changed option
			// visibility after construction.
			PositionCheckBoxes();
		}

		//**************************************
		public void PopulateChartItems(ICollection chartItems)
		{
			//** fill items list
			ListViewItem lvItem = null;
			// Items are appended; the list is not cleared first.
			SuspendLayout();
			// The button is enabled if any item is an assumption, or is an indicator or attribute
			// that has assumption precedents.
			btnModifyAssumptions.Enabled = false;  // enabled if at least one item has assumptions


			foreach(ICVChartItem item in chartItems)
			{
				lvItem = lstItems.Items.Add(item.Element.Name);
				lvItem.Tag = item.ID;
				if(item.Element.ComponentType == ecv_ComponentType.Assumption)
				{
					lvItem.SubItems.Add(CVResourceLoader.LoadString("str_assumption"));
					btnModifyAssumptions.Enabled = true;
				}
				else if(item.Element.ComponentType == ecv_ComponentType.Indicator)
				{
					lvItem.SubItems.Add(CVResourceLoader.LoadString("str_indicator"));
					// The precedent lookup is skipped once the button is already enabled.
					if(btnModifyAssumptions.Enabled == false)
					{
						//** see if indicator has any assumptions drivers
						if(item.Element.GetLinked(ecv_LinkType.Precedents, null, ecv_ComponentType.Assumption).Count > 0)
							btnModifyAssumptions.Enabled = true;
					}
				}
				else if(item.Element.ComponentType == ecv_ComponentType.Attribute)
				{
					lvItem.SubItems.Add(CVResourceLoader.LoadString("str_attribute"));
					if(btnModifyAssumptions.Enabled == false)
					{
						//** see if attribute has any assumptions drivers
						if(item.Element.GetLinked(ecv_LinkType.Precedents, null, ecv_ComponentType.Assumption).Count > 0)
							btnModifyAssumptions.Enabled = true;
					}
				}
			}

			ResumeLayout();
		}

		//**
		public void SetViewItemToolTip(string tip)
		{
			Tips.SetToolTip(btnViewItem, tip);
		}

		public void ClearSelectedItems()
		{
			lstItems.SelectedItems.Clear();
		}

		public void AddColorSchemes(ICollection<CVColorScheme> schemes)
		{
			foreach(CVColorScheme scheme in schemes)
			{
				if(!cboColor.ContainsScheme(scheme))
					cboColor.AddScheme(scheme);
			}
		}

		/// <summary>
		/// For example, with vertical labels hidden, outside labels move up to y 108; if outside
		/// labels are visible, range markers go to 128. With every option visible, the order is
		/// 108, 128, 148.
		/// </summary>
		private void PositionCheckBoxes()
		{
			if(chkVerticalLabels.Visible)
				chkOutsideLabels.Location = new System.Drawing.Point(chkOutsideLabels.Location.X, chkVerticalLabels.Location.Y + 20);
			else
				chkOutsideLabels.Location = new System.Drawing.Point(chkOutsideLabels.Location.X, chkVerticalLabels.Location.Y);

			if(chkOutsideLabels.Visible)
				chkRangeMarkers.Location = new System.Drawing.Point(chkRangeMarkers.Location.X, chkOutsideLabels.Location.Y + 20);
			else
				chkRangeMarkers.Location = new System.Drawing.Point(chkRangeMarkers.Location.X, chkOutsideLabels.Location.Y);
		}

		private void PopulateTypeOptions(ecv_ChartType[] types)
		{
			ComboItem item = null;
			foreach(ecv_ChartType type in types)
			{
				// Each entry keeps the enum value for GetSelectedValue and uses its name as the
				// display text.
				item = new ComboItem(type, type.ToString());

				cboChartType.Items.Add(item);
			}
		}

		//*******
		private void cboColor_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Choosing a real scheme removes non-scheme entries such as "Mixed colors".
			_bColorChanged = true;

			if(cboColor.SelectedScheme != null)
				cboColor.RemoveAllNonSchemeItems();
		}

		//***********************
		private void lstItems_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The events are raised only when there are subscribers.
			if(OnSelectedItemChanged != null)
				OnSelectedItemChanged(SelectedItemID);  
		}

		//** view individual item from selected list
		private void btnViewItem_Click(object sender, System.EventArgs e)
		{
			if(OnViewItem != null)
				OnViewItem(SelectedItemID);
		}

		private void btnModifyAssumptions_Click(object sender, System.EventArgs e)
		{
			if(OnModifyAssumption != null)
				OnModifyAssumption(SelectedItemID);
		}

		private void cboChartType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Picking a real type removes the placeholder, so "Mixed type" cannot be chosen again
			// afterward.
			if(cboChartType.SelectedItem != _nullTypeItem && cboChartType.Items.Contains(_nullTypeItem))
				cboChartType.Items.Remove(_nullTypeItem);

			if(OnChartTypeChanged != null)
				OnChartTypeChanged(SelectedChartType);
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Cancel closes the form without raising any event from this class.
			Close();
		}
	}
}
