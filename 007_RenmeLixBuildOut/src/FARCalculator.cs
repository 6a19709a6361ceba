/*
 * Estimates a floor area ratio (FAR) from zoning inputs on three tabs and can write the result
 * into a chosen land-use rule. Each checkbox turns its input group on or off, and every checkbox
 * or text change reruns CalculateFAR. That method picks one of three formulas from the ticked
 * boxes, shows the rounded result and a formula picture, and turns Apply and Copy on or off. The
 * checkbox handlers untick options that cannot be combined, and the Validating handlers clamp
 * typed values when focus leaves a box. The caller must set LandUseRules, and may set CurrentRule,
 * before the form loads, because OnLoad binds the land-use combo box to them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

namespace RenmeLix.BuildOut
{
	public class FARCalculator : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.TabControl Tabs;
		internal System.Windows.Forms.TabPage tabBuildings;
		internal System.Windows.Forms.TabPage tabOpenSpace;
		internal System.Windows.Forms.TabPage tabLotSize;
		internal System.Windows.Forms.CheckBox chkParkingRatio;
		internal System.Windows.Forms.GroupBox grpParkingRatio;
		internal System.Windows.Forms.TextBox txtParkingSpaceSize;
		internal System.Windows.Forms.Label Label5;
		internal System.Windows.Forms.TextBox txtParkingRatio;
		internal System.Windows.Forms.Label Label4;
		internal System.Windows.Forms.CheckBox chkOpenSpaceRatio;
		internal System.Windows.Forms.GroupBox grpOpenSpaceRatio;
		internal System.Windows.Forms.TextBox txtOpenSpaceRatio;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.CheckBox chkBuildingRatio;
		internal System.Windows.Forms.GroupBox grpBuildingRatio;
		internal System.Windows.Forms.TextBox txtBuildingRatio;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.CheckBox chkMaxHeights;
		internal System.Windows.Forms.GroupBox grpMaxHeights;
		internal System.Windows.Forms.TextBox txtFloors;
		internal System.Windows.Forms.CheckBox chkLotSize;
		internal System.Windows.Forms.GroupBox grpLotSize;
		internal System.Windows.Forms.CheckBox chkSetback;
		internal System.Windows.Forms.GroupBox grpSetback;
		internal System.Windows.Forms.TextBox txtFrontSetback;
		internal System.Windows.Forms.Label Label7;
		internal System.Windows.Forms.CheckBox chkSideSetback;
		internal System.Windows.Forms.TextBox txtSideSetback;
		internal System.Windows.Forms.TextBox txtRearSetback;
		internal System.Windows.Forms.CheckBox chkRearSetback;
		internal System.Windows.Forms.Label Label8;
		internal System.Windows.Forms.Label Label9;
		internal System.Windows.Forms.TextBox txtFAR;
		internal System.Windows.Forms.TextBox txtLotSize;
		internal System.Windows.Forms.Label Label10;
		internal System.Windows.Forms.Button btnCopy;
		internal System.Windows.Forms.PictureBox pctMethod;
		internal System.Windows.Forms.Button btnClose;
		internal System.Windows.Forms.Button btnApply;
		internal System.Windows.Forms.Label Label11;
		internal System.Windows.Forms.ComboBox cboLandUse;
		internal System.Windows.Forms.Label lblFloors;
		internal System.Windows.Forms.Label lblPreview;
		internal System.Windows.Forms.Label lblFARInfo;
		internal System.Windows.Forms.Button btnHelp;
		/// <summary>
		/// Last rounded result of CalculateFAR; 0 whenever the calculation fails, so Apply never
		/// receives the -1 marker.
		/// </summary>
		private double _FAR = 0;
		private LandUseRulesCollection _LandUseRules;
		private LandUseParameter _CurrentRule;

		#region constructor, dispose

		/// <summary>
		/// Initialize must run after InitializeComponent because it rewrites text on controls that
		/// InitializeComponent creates.
		/// </summary>
		public FARCalculator()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			Initialize();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#endregion constructor, dispose

		#region Windows Form Designer generated code

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FARCalculator));
			this.Tabs = new System.Windows.Forms.TabControl();
			this.tabBuildings = new System.Windows.Forms.TabPage();
			this.chkBuildingRatio = new System.Windows.Forms.CheckBox();
			this.grpBuildingRatio = new System.Windows.Forms.GroupBox();
			this.txtBuildingRatio = new System.Windows.Forms.TextBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.chkMaxHeights = new System.Windows.Forms.CheckBox();
			this.grpMaxHeights = new System.Windows.Forms.GroupBox();
			this.txtFloors = new System.Windows.Forms.TextBox();
			this.lblFloors = new System.Windows.Forms.Label();
			this.tabOpenSpace = new System.Windows.Forms.TabPage();
			this.chkParkingRatio = new System.Windows.Forms.CheckBox();
			this.grpParkingRatio = new System.Windows.Forms.GroupBox();
			this.txtParkingSpaceSize = new System.Windows.Forms.TextBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.txtParkingRatio = new System.Windows.Forms.TextBox();
			this.Label4 = new System.Windows.Forms.Label();
			this.chkOpenSpaceRatio = new System.Windows.Forms.CheckBox();
			this.grpOpenSpaceRatio = new System.Windows.Forms.GroupBox();
			this.txtOpenSpaceRatio = new System.Windows.Forms.TextBox();
			this.Label3 = new System.Windows.Forms.Label();
			this.tabLotSize = new System.Windows.Forms.TabPage();
			this.chkSetback = new System.Windows.Forms.CheckBox();
			this.grpSetback = new System.Windows.Forms.GroupBox();
			this.Label9 = new System.Windows.Forms.Label();
			this.Label8 = new System.Windows.Forms.Label();
			this.txtRearSetback = new System.Windows.Forms.TextBox();
			this.chkRearSetback = new System.Windows.Forms.CheckBox();
			this.txtSideSetback = new System.Windows.Forms.TextBox();
			this.chkSideSetback = new System.Windows.Forms.CheckBox();
			this.txtFrontSetback = new System.Windows.Forms.TextBox();
			this.Label7 = new System.Windows.Forms.Label();
			this.chkLotSize = new System.Windows.Forms.CheckBox();
			this.grpLotSize = new System.Windows.Forms.GroupBox();
			this.txtLotSize = new System.Windows.Forms.TextBox();
			this.txtFAR = new System.Windows.Forms.TextBox();
			this.Label10 = new System.Windows.Forms.Label();
			this.btnCopy = new System.Windows.Forms.Button();
			this.pctMethod = new System.Windows.Forms.PictureBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnApply = new System.Windows.Forms.Button();
			this.cboLandUse = new System.Windows.Forms.ComboBox();
			this.Label11 = new System.Windows.Forms.Label();
			this.lblPreview = new System.Windows.Forms.Label();
			this.lblFARInfo = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.Tabs.SuspendLayout();
			this.tabBuildings.SuspendLayout();
			this.grpBuildingRatio.SuspendLayout();
			this.grpMaxHeights.SuspendLayout();
			this.tabOpenSpace.SuspendLayout();
			this.grpParkingRatio.SuspendLayout();
			this.grpOpenSpaceRatio.SuspendLayout();
			this.tabLotSize.SuspendLayout();
			this.grpSetback.SuspendLayout();
			this.grpLotSize.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctMethod)).BeginInit();
			this.SuspendLayout();
			// 
			// Tabs
			// 
			this.Tabs.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.Tabs.Controls.Add(this.tabBuildings);
			this.Tabs.Controls.Add(this.tabOpenSpace);
			this.Tabs.Controls.Add(this.tabLotSize);
			this.Tabs.Location = new System.Drawing.Point(0, 56);
			this.Tabs.Name = "Tabs";
			this.Tabs.SelectedIndex = 0;
			this.Tabs.Size = new System.Drawing.Size(569, 332);
			this.Tabs.TabIndex = 0;
			// 
			// tabBuildings
			// 
			this.tabBuildings.Controls.Add(this.chkBuildingRatio);
			this.tabBuildings.Controls.Add(this.grpBuildingRatio);
			this.tabBuildings.Controls.Add(this.chkMaxHeights);
			this.tabBuildings.Controls.Add(this.grpMaxHeights);
			this.tabBuildings.Location = new System.Drawing.Point(4, 22);
			this.tabBuildings.Name = "tabBuildings";
			this.tabBuildings.Size = new System.Drawing.Size(561, 306);
			this.tabBuildings.TabIndex = 0;
			this.tabBuildings.Text = "Buildings";
			// 
			// chkBuildingRatio
			// 
			this.chkBuildingRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkBuildingRatio.Location = new System.Drawing.Point(8, 104);
			this.chkBuildingRatio.Name = "chkBuildingRatio";
			this.chkBuildingRatio.Size = new System.Drawing.Size(525, 36);
			this.chkBuildingRatio.TabIndex = 12;
			this.chkBuildingRatio.Text = "str_chkBuildingRatio";
			this.chkBuildingRatio.CheckedChanged += new System.EventHandler(this.chkBuildingRatio_CheckedChanged);
			// 
			// grpBuildingRatio
			// 
			this.grpBuildingRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpBuildingRatio.Controls.Add(this.txtBuildingRatio);
			this.grpBuildingRatio.Controls.Add(this.Label2);
			this.grpBuildingRatio.Enabled = false;
			this.grpBuildingRatio.Location = new System.Drawing.Point(24, 136);
			this.grpBuildingRatio.Name = "grpBuildingRatio";
			this.grpBuildingRatio.Size = new System.Drawing.Size(513, 68);
			this.grpBuildingRatio.TabIndex = 6;
			this.grpBuildingRatio.TabStop = false;
			// 
			// txtBuildingRatio
			// 
			this.txtBuildingRatio.Location = new System.Drawing.Point(4, 40);
			this.txtBuildingRatio.Name = "txtBuildingRatio";
			this.txtBuildingRatio.Size = new System.Drawing.Size(108, 20);
			this.txtBuildingRatio.TabIndex = 13;
			this.txtBuildingRatio.Text = "50";
			this.txtBuildingRatio.TextChanged += new System.EventHandler(this.txtBuildingRatio_TextChanged);
			this.txtBuildingRatio.Validating += new System.ComponentModel.CancelEventHandler(this.txtBuildingRatio_Validating);
			// 
			// Label2
			// 
			this.Label2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.Label2.Location = new System.Drawing.Point(4, 16);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(505, 23);
			this.Label2.TabIndex = 0;
			this.Label2.Text = "The building coverage ratio expressed as a percentage";
			// 
			// chkMaxHeights
			// 
			this.chkMaxHeights.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkMaxHeights.Location = new System.Drawing.Point(8, 8);
			this.chkMaxHeights.Name = "chkMaxHeights";
			this.chkMaxHeights.Size = new System.Drawing.Size(525, 24);
			this.chkMaxHeights.TabIndex = 10;
			this.chkMaxHeights.Text = "Maximum building heights";
			this.chkMaxHeights.CheckedChanged += new System.EventHandler(this.chkMaxHeights_CheckedChanged);
			// 
			// grpMaxHeights
			// 
			this.grpMaxHeights.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpMaxHeights.Controls.Add(this.txtFloors);
			this.grpMaxHeights.Controls.Add(this.lblFloors);
			this.grpMaxHeights.Enabled = false;
			this.grpMaxHeights.Location = new System.Drawing.Point(24, 28);
			this.grpMaxHeights.Name = "grpMaxHeights";
			this.grpMaxHeights.Size = new System.Drawing.Size(513, 68);
			this.grpMaxHeights.TabIndex = 4;
			this.grpMaxHeights.TabStop = false;
			// 
			// txtFloors
			// 
			this.txtFloors.Location = new System.Drawing.Point(4, 40);
			this.txtFloors.Name = "txtFloors";
			this.txtFloors.Size = new System.Drawing.Size(108, 20);
			this.txtFloors.TabIndex = 11;
			this.txtFloors.Text = "1";
			this.txtFloors.TextChanged += new System.EventHandler(this.txtFloors_TextChanged);
			this.txtFloors.Validating += new System.ComponentModel.CancelEventHandler(this.txtFloors_Validating);
			// 
			// lblFloors
			// 
			this.lblFloors.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblFloors.Location = new System.Drawing.Point(4, 12);
			this.lblFloors.Name = "lblFloors";
			this.lblFloors.Size = new System.Drawing.Size(505, 24);
			this.lblFloors.TabIndex = 0;
			this.lblFloors.Text = "str_lblFloors";
			this.lblFloors.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabOpenSpace
			// 
			this.tabOpenSpace.Controls.Add(this.chkParkingRatio);
			this.tabOpenSpace.Controls.Add(this.grpParkingRatio);
			this.tabOpenSpace.Controls.Add(this.chkOpenSpaceRatio);
			this.tabOpenSpace.Controls.Add(this.grpOpenSpaceRatio);
			this.tabOpenSpace.Location = new System.Drawing.Point(4, 22);
			this.tabOpenSpace.Name = "tabOpenSpace";
			this.tabOpenSpace.Size = new System.Drawing.Size(561, 306);
			this.tabOpenSpace.TabIndex = 1;
			this.tabOpenSpace.Text = "Open Space/Parking";
			// 
			// chkParkingRatio
			// 
			this.chkParkingRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkParkingRatio.Location = new System.Drawing.Point(8, 104);
			this.chkParkingRatio.Name = "chkParkingRatio";
			this.chkParkingRatio.Size = new System.Drawing.Size(525, 36);
			this.chkParkingRatio.TabIndex = 23;
			this.chkParkingRatio.Text = "Parking ratio (the number of surface parking spaces required per area of building floor space)";
			this.chkParkingRatio.CheckedChanged += new System.EventHandler(this.chkParkingRatio_CheckedChanged);
			// 
			// grpParkingRatio
			// 
			this.grpParkingRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpParkingRatio.Controls.Add(this.txtParkingSpaceSize);
			this.grpParkingRatio.Controls.Add(this.Label5);
			this.grpParkingRatio.Controls.Add(this.txtParkingRatio);
			this.grpParkingRatio.Controls.Add(this.Label4);
			this.grpParkingRatio.Enabled = false;
			this.grpParkingRatio.Location = new System.Drawing.Point(24, 136);
			this.grpParkingRatio.Name = "grpParkingRatio";
			this.grpParkingRatio.Size = new System.Drawing.Size(513, 148);
			this.grpParkingRatio.TabIndex = 10;
			this.grpParkingRatio.TabStop = false;
			// 
			// txtParkingSpaceSize
			// 
			this.txtParkingSpaceSize.Location = new System.Drawing.Point(4, 120);
			this.txtParkingSpaceSize.Name = "txtParkingSpaceSize";
			this.txtParkingSpaceSize.Size = new System.Drawing.Size(108, 20);
			this.txtParkingSpaceSize.TabIndex = 25;
			this.txtParkingSpaceSize.Text = "400";
			this.txtParkingSpaceSize.TextChanged += new System.EventHandler(this.txtParkingSpaceSize_TextChanged);
			this.txtParkingSpaceSize.Validating += new System.ComponentModel.CancelEventHandler(this.txtParkingSpaceSize_Validating);
			// 
			// Label5
			// 
			this.Label5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.Label5.Location = new System.Drawing.Point(4, 68);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(505, 52);
			this.Label5.TabIndex = 2;
			this.Label5.Text = "The parking space area expressed as sq. feet or sq. meters for parking and circulation per parking space (you can assume 400 sq ft or 40 sq meters per parking space as a rule of thumb). ";
			this.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtParkingRatio
			// 
			this.txtParkingRatio.Location = new System.Drawing.Point(4, 44);
			this.txtParkingRatio.Name = "txtParkingRatio";
			this.txtParkingRatio.Size = new System.Drawing.Size(108, 20);
			this.txtParkingRatio.TabIndex = 24;
			this.txtParkingRatio.Text = "200";
			this.txtParkingRatio.TextChanged += new System.EventHandler(this.txtParkingRatio_TextChanged);
			this.txtParkingRatio.Validating += new System.ComponentModel.CancelEventHandler(this.txtParkingRatio_Validating);
			// 
			// Label4
			// 
			this.Label4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.Label4.Location = new System.Drawing.Point(4, 16);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(505, 28);
			this.Label4.TabIndex = 0;
			this.Label4.Text = "The parking ratio expressed as sq. feet or sq. meters of building floor space per parking space";
			this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkOpenSpaceRatio
			// 
			this.chkOpenSpaceRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkOpenSpaceRatio.Location = new System.Drawing.Point(8, 8);
			this.chkOpenSpaceRatio.Name = "chkOpenSpaceRatio";
			this.chkOpenSpaceRatio.Size = new System.Drawing.Size(525, 24);
			this.chkOpenSpaceRatio.TabIndex = 21;
			this.chkOpenSpaceRatio.Text = "Open space coverage ratio (the open area divided by the area of the lot)";
			this.chkOpenSpaceRatio.CheckedChanged += new System.EventHandler(this.chkOpenSpaceRatio_CheckedChanged);
			// 
			// grpOpenSpaceRatio
			// 
			this.grpOpenSpaceRatio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpOpenSpaceRatio.Controls.Add(this.txtOpenSpaceRatio);
			this.grpOpenSpaceRatio.Controls.Add(this.Label3);
			this.grpOpenSpaceRatio.Enabled = false;
			this.grpOpenSpaceRatio.Location = new System.Drawing.Point(24, 28);
			this.grpOpenSpaceRatio.Name = "grpOpenSpaceRatio";
			this.grpOpenSpaceRatio.Size = new System.Drawing.Size(513, 68);
			this.grpOpenSpaceRatio.TabIndex = 8;
			this.grpOpenSpaceRatio.TabStop = false;
			// 
			// txtOpenSpaceRatio
			// 
			this.txtOpenSpaceRatio.Location = new System.Drawing.Point(4, 40);
			this.txtOpenSpaceRatio.Name = "txtOpenSpaceRatio";
			this.txtOpenSpaceRatio.Size = new System.Drawing.Size(108, 20);
			this.txtOpenSpaceRatio.TabIndex = 22;
			this.txtOpenSpaceRatio.Text = "40";
			this.txtOpenSpaceRatio.TextChanged += new System.EventHandler(this.txtOpenSpaceRatio_TextChanged);
			this.txtOpenSpaceRatio.Validating += new System.ComponentModel.CancelEventHandler(this.txtOpenSpaceRatio_Validating);
			// 
			// Label3
			// 
			this.Label3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.Label3.Location = new System.Drawing.Point(4, 16);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(505, 23);
			this.Label3.TabIndex = 0;
			this.Label3.Text = "The open space coverage ratio, expressed as a percentage";
			this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabLotSize
			// 
			this.tabLotSize.Controls.Add(this.chkSetback);
			this.tabLotSize.Controls.Add(this.grpSetback);
			this.tabLotSize.Controls.Add(this.chkLotSize);
			this.tabLotSize.Controls.Add(this.grpLotSize);
			this.tabLotSize.Location = new System.Drawing.Point(4, 22);
			this.tabLotSize.Name = "tabLotSize";
			this.tabLotSize.Size = new System.Drawing.Size(561, 306);
			this.tabLotSize.TabIndex = 2;
			this.tabLotSize.Text = "Lot Size/Setback";
			// 
			// chkSetback
			// 
			this.chkSetback.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkSetback.Location = new System.Drawing.Point(8, 104);
			this.chkSetback.Name = "chkSetback";
			this.chkSetback.Size = new System.Drawing.Size(515, 24);
			this.chkSetback.TabIndex = 32;
			this.chkSetback.Text = "Building setbacks in feet or meters";
			this.chkSetback.CheckedChanged += new System.EventHandler(this.chkSetback_CheckedChanged);
			// 
			// grpSetback
			// 
			this.grpSetback.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpSetback.Controls.Add(this.Label9);
			this.grpSetback.Controls.Add(this.Label8);
			this.grpSetback.Controls.Add(this.txtRearSetback);
			this.grpSetback.Controls.Add(this.chkRearSetback);
			this.grpSetback.Controls.Add(this.txtSideSetback);
			this.grpSetback.Controls.Add(this.chkSideSetback);
			this.grpSetback.Controls.Add(this.txtFrontSetback);
			this.grpSetback.Controls.Add(this.Label7);
			this.grpSetback.Enabled = false;
			this.grpSetback.Location = new System.Drawing.Point(24, 124);
			this.grpSetback.Name = "grpSetback";
			this.grpSetback.Size = new System.Drawing.Size(513, 104);
			this.grpSetback.TabIndex = 8;
			this.grpSetback.TabStop = false;
			// 
			// Label9
			// 
			this.Label9.Location = new System.Drawing.Point(256, 64);
			this.Label9.Name = "Label9";
			this.Label9.Size = new System.Drawing.Size(128, 32);
			this.Label9.TabIndex = 7;
			this.Label9.Text = "(default is same as side setback)";
			this.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// Label8
			// 
			this.Label8.Location = new System.Drawing.Point(256, 44);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(128, 23);
			this.Label8.TabIndex = 6;
			this.Label8.Text = "(default is 0)";
			this.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtRearSetback
			// 
			this.txtRearSetback.Enabled = false;
			this.txtRearSetback.Location = new System.Drawing.Point(144, 72);
			this.txtRearSetback.Name = "txtRearSetback";
			this.txtRearSetback.Size = new System.Drawing.Size(108, 20);
			this.txtRearSetback.TabIndex = 37;
			this.txtRearSetback.Text = "0";
			this.txtRearSetback.TextChanged += new System.EventHandler(this.txtRearSetback_TextChanged);
			this.txtRearSetback.Validating += new System.ComponentModel.CancelEventHandler(this.txtLotSize_Validating);
			// 
			// chkRearSetback
			// 
			this.chkRearSetback.Location = new System.Drawing.Point(4, 72);
			this.chkRearSetback.Name = "chkRearSetback";
			this.chkRearSetback.Size = new System.Drawing.Size(140, 24);
			this.chkRearSetback.TabIndex = 36;
			this.chkRearSetback.Text = "Specify rear setback";
			this.chkRearSetback.CheckedChanged += new System.EventHandler(this.chkRearSetback_CheckedChanged);
			// 
			// txtSideSetback
			// 
			this.txtSideSetback.Enabled = false;
			this.txtSideSetback.Location = new System.Drawing.Point(144, 44);
			this.txtSideSetback.Name = "txtSideSetback";
			this.txtSideSetback.Size = new System.Drawing.Size(108, 20);
			this.txtSideSetback.TabIndex = 35;
			this.txtSideSetback.Text = "0";
			this.txtSideSetback.TextChanged += new System.EventHandler(this.txtSideSetback_TextChanged);
			this.txtSideSetback.Validating += new System.ComponentModel.CancelEventHandler(this.txtLotSize_Validating);
			// 
			// chkSideSetback
			// 
			this.chkSideSetback.Location = new System.Drawing.Point(4, 44);
			this.chkSideSetback.Name = "chkSideSetback";
			this.chkSideSetback.Size = new System.Drawing.Size(140, 24);
			this.chkSideSetback.TabIndex = 34;
			this.chkSideSetback.Text = "Specify side setback";
			this.chkSideSetback.CheckedChanged += new System.EventHandler(this.chkSideSetback_CheckedChanged);
			// 
			// txtFrontSetback
			// 
			this.txtFrontSetback.Location = new System.Drawing.Point(144, 16);
			this.txtFrontSetback.Name = "txtFrontSetback";
			this.txtFrontSetback.Size = new System.Drawing.Size(108, 20);
			this.txtFrontSetback.TabIndex = 33;
			this.txtFrontSetback.Text = "20";
			this.txtFrontSetback.TextChanged += new System.EventHandler(this.txtFrontSetback_TextChanged);
			this.txtFrontSetback.Validating += new System.ComponentModel.CancelEventHandler(this.txtLotSize_Validating);
			// 
			// Label7
			// 
			this.Label7.Location = new System.Drawing.Point(20, 16);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(124, 23);
			this.Label7.TabIndex = 0;
			this.Label7.Text = "Front setback";
			this.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkLotSize
			// 
			this.chkLotSize.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.chkLotSize.Location = new System.Drawing.Point(8, 8);
			this.chkLotSize.Name = "chkLotSize";
			this.chkLotSize.Size = new System.Drawing.Size(503, 24);
			this.chkLotSize.TabIndex = 30;
			this.chkLotSize.Text = "Average lot size in sq. feet or sq. meters";
			this.chkLotSize.CheckedChanged += new System.EventHandler(this.chkLotSize_CheckedChanged);
			// 
			// grpLotSize
			// 
			this.grpLotSize.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grpLotSize.Controls.Add(this.txtLotSize);
			this.grpLotSize.Enabled = false;
			this.grpLotSize.Location = new System.Drawing.Point(24, 28);
			this.grpLotSize.Name = "grpLotSize";
			this.grpLotSize.Size = new System.Drawing.Size(513, 68);
			this.grpLotSize.TabIndex = 6;
			this.grpLotSize.TabStop = false;
			// 
			// txtLotSize
			// 
			this.txtLotSize.Location = new System.Drawing.Point(4, 28);
			this.txtLotSize.Name = "txtLotSize";
			this.txtLotSize.Size = new System.Drawing.Size(108, 20);
			this.txtLotSize.TabIndex = 31;
			this.txtLotSize.Text = "4000";
			this.txtLotSize.TextChanged += new System.EventHandler(this.txtLotSize_TextChanged);
			this.txtLotSize.Validating += new System.ComponentModel.CancelEventHandler(this.txtLotSize_Validating);
			// 
			// txtFAR
			// 
			this.txtFAR.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.txtFAR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtFAR.Location = new System.Drawing.Point(48, 491);
			this.txtFAR.Name = "txtFAR";
			this.txtFAR.ReadOnly = true;
			this.txtFAR.Size = new System.Drawing.Size(116, 20);
			this.txtFAR.TabIndex = 40;
			// 
			// Label10
			// 
			this.Label10.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.Label10.Location = new System.Drawing.Point(0, 491);
			this.Label10.Name = "Label10";
			this.Label10.Size = new System.Drawing.Size(44, 23);
			this.Label10.TabIndex = 11;
			this.Label10.Text = "FAR";
			this.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// btnCopy
			// 
			this.btnCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnCopy.Enabled = false;
			this.btnCopy.Location = new System.Drawing.Point(168, 491);
			this.btnCopy.Name = "btnCopy";
			this.btnCopy.Size = new System.Drawing.Size(56, 20);
			this.btnCopy.TabIndex = 41;
			this.btnCopy.Text = "Copy";
			this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
			// 
			// pctMethod
			// 
			this.pctMethod.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pctMethod.Location = new System.Drawing.Point(3, 436);
			this.pctMethod.Name = "pctMethod";
			this.pctMethod.Size = new System.Drawing.Size(565, 49);
			this.pctMethod.TabIndex = 13;
			this.pctMethod.TabStop = false;
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(484, 519);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(75, 24);
			this.btnClose.TabIndex = 44;
			this.btnClose.Text = "Close";
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.Enabled = false;
			this.btnApply.Location = new System.Drawing.Point(403, 519);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 24);
			this.btnApply.TabIndex = 43;
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// cboLandUse
			// 
			this.cboLandUse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.cboLandUse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboLandUse.Location = new System.Drawing.Point(196, 519);
			this.cboLandUse.Name = "cboLandUse";
			this.cboLandUse.Size = new System.Drawing.Size(116, 21);
			this.cboLandUse.TabIndex = 42;
			// 
			// Label11
			// 
			this.Label11.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.Label11.Location = new System.Drawing.Point(40, 515);
			this.Label11.Name = "Label11";
			this.Label11.Size = new System.Drawing.Size(156, 28);
			this.Label11.TabIndex = 17;
			this.Label11.Text = "Apply to land-use designation:";
			this.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblPreview
			// 
			this.lblPreview.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.lblPreview.Location = new System.Drawing.Point(1, 405);
			this.lblPreview.Name = "lblPreview";
			this.lblPreview.Size = new System.Drawing.Size(565, 28);
			this.lblPreview.TabIndex = 19;
			this.lblPreview.Text = "str_lblPreview";
			// 
			// lblFARInfo
			// 
			this.lblFARInfo.Location = new System.Drawing.Point(0, 8);
			this.lblFARInfo.Name = "lblFARInfo";
			this.lblFARInfo.Size = new System.Drawing.Size(476, 44);
			this.lblFARInfo.TabIndex = 20;
			this.lblFARInfo.Text = "str_lblFARInfo";
			// 
			// btnHelp
			// 
			this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.ImageAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.btnHelp.Location = new System.Drawing.Point(8, 519);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(28, 24);
			this.btnHelp.TabIndex = 46;
			this.btnHelp.UseVisualStyleBackColor = false;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// FARCalculator
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(567, 547);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.cboLandUse);
			this.Controls.Add(this.lblFARInfo);
			this.Controls.Add(this.lblPreview);
			this.Controls.Add(this.Label11);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.pctMethod);
			this.Controls.Add(this.btnCopy);
			this.Controls.Add(this.Label10);
			this.Controls.Add(this.txtFAR);
			this.Controls.Add(this.Tabs);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FARCalculator";
			this.Text = "FAR Estimator";
			this.Tabs.ResumeLayout(false);
			this.tabBuildings.ResumeLayout(false);
			this.grpBuildingRatio.ResumeLayout(false);
			this.grpBuildingRatio.PerformLayout();
			this.grpMaxHeights.ResumeLayout(false);
			this.grpMaxHeights.PerformLayout();
			this.tabOpenSpace.ResumeLayout(false);
			this.grpParkingRatio.ResumeLayout(false);
			this.grpParkingRatio.PerformLayout();
			this.grpOpenSpaceRatio.ResumeLayout(false);
			this.grpOpenSpaceRatio.PerformLayout();
			this.tabLotSize.ResumeLayout(false);
			this.grpSetback.ResumeLayout(false);
			this.grpSetback.PerformLayout();
			this.grpLotSize.ResumeLayout(false);
			this.grpLotSize.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctMethod)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		#region public properties

		/// <summary>
		/// Lets the caller turn the Apply button on or off, but the next CalculateFAR run
		/// overwrites this from its own result.
		/// </summary>
		public bool ApplyEnabled
		{
			get
			{
				return btnApply.Enabled;
			}
			set
			{
				btnApply.Enabled = value;
			}
		}

		/// <summary>
		/// Read-only; holds the value rounded to two decimals, or 0 after a failed calculation.
		/// </summary>
		public double FAR
		{
			get
			{
				return _FAR;
			}
		}

		/// <summary>
		/// Only read in OnLoad, so assigning it after the form has loaded does not change the combo
		/// box list.
		/// </summary>
		public LandUseRulesCollection LandUseRules
		{
			get
			{
				return _LandUseRules;
			}
			set
			{
				_LandUseRules = value;
			}
		}

		/// <summary>
		/// Only used to preselect the combo box on load; Apply writes to the selected item and does
		/// not change this field.
		/// </summary>
		public LandUseParameter CurrentRule
		{
			get
			{
				return _CurrentRule;
			}
			set
			{
				_CurrentRule = value;
			}
		}

		#endregion public properties

		#region private functions

		/// <summary>
		/// Loads the window icon and replaces the designer's "str_..." placeholder texts with
		/// resource strings.
		/// </summary>
		private void Initialize()
		{
            Icon = BOResourceLoader.LoadIcon("CV.ico");
			this.Text = global::RenmeLix.BuildOut.Properties.Resources.title_farestimator;

			lblFARInfo.Text = RenmeLix.BuildOut.Properties.Resources.str_lblFARInfo;
			lblPreview.Text = RenmeLix.BuildOut.Properties.Resources.str_lblPreview;
			lblFloors.Text = RenmeLix.BuildOut.Properties.Resources.str_lblFloors;
			chkBuildingRatio.Text = RenmeLix.BuildOut.Properties.Resources.str_chkBuildingRatio;
		}

		/// <summary>
		/// Each box that actually changes raises its CheckedChanged handler, so unticking also
		/// disables that box's group and triggers another recalculation.
		/// </summary>
		private void UnCheck(CheckBox[] CheckBoxes) 
		{
			for (int i = 0; i < CheckBoxes.Length; i ++) 
			{
				CheckBoxes[i].Checked = false;
			}
		}

		/// <summary>
		/// Rebuilds the result and the formula picture after every input change. The value -1 marks
		/// "no method applies, inputs don't parse or setbacks leave no footprint", and it is shown as
		/// "Unable to calculate".
		/// </summary>
		private void CalculateFAR()
		{
			double dblFAR = -1;
			Image picMethod = null;
			try
			{
				// Building-coverage method: used only when neither open space nor parking is
				// ticked. Example: 3 floors and 50 percent coverage give 3 × 0.5 = 1.5.
				if (chkBuildingRatio.Checked == true && chkOpenSpaceRatio.Checked == false && chkParkingRatio.Checked == false) 
				{
					if (Microsoft.VisualBasic.Information.IsNumeric(txtBuildingRatio.Text)) 
					{
						double dblFloors = 0;
						double dblBuildingRatio = 0;
						// Floors fall back to 1 when maximum heights are off or the text is not
						// numeric; all three methods use this same rule.
						if (chkMaxHeights.Checked == true && Microsoft.VisualBasic.Information.IsNumeric(txtFloors.Text)) 
						{
							dblFloors = double.Parse(txtFloors.Text);
						} 
						else 
						{
							dblFloors = 1;
						}
						dblBuildingRatio = (double.Parse(txtBuildingRatio.Text)/100);
						dblFAR = dblFloors * dblBuildingRatio;
						picMethod = BOResourceLoader.LoadBitmap("Far1.png");
					}
				} 
				else if (chkOpenSpaceRatio.Checked == true && chkParkingRatio.Checked == true && chkLotSize.Checked == false && chkSetback.Checked == false) 
				{
					// Open-space/parking method: needs all three of its boxes numeric, otherwise
					// dblFAR stays -1.
					if (Microsoft.VisualBasic.Information.IsNumeric(txtOpenSpaceRatio.Text) && Microsoft.VisualBasic.Information.IsNumeric(txtParkingRatio.Text) && Microsoft.VisualBasic.Information.IsNumeric(txtParkingSpaceSize.Text)) 
					{
						double dblOpenSpaceRatio = 0;
						double    dblParkingRatio = 0;
						double dblParkingSpaceSize = 0;
						double dblFloors = 0;
						if (chkMaxHeights.Checked == true && Microsoft.VisualBasic.Information.IsNumeric(txtFloors.Text)) 
						{
							dblFloors = double.Parse(txtFloors.Text);
						} 
						else 
						{
							dblFloors = 1;
						}
						dblOpenSpaceRatio = (double.Parse(txtOpenSpaceRatio.Text)/100);
						dblParkingRatio = double.Parse(txtParkingRatio.Text);
						dblParkingSpaceSize = double.Parse(txtParkingSpaceSize.Text);
						// Example: 1 floor, 40 percent open space, 200 floor area per space and
						// 400 per parking space give 0.6 / (1 + 2 × 1) = 0.2.
						dblFAR = (dblFloors * (1 - dblOpenSpaceRatio))/(1 + (dblParkingSpaceSize/dblParkingRatio) * dblFloors );
						picMethod = BOResourceLoader.LoadBitmap("OpenSpaceParkingFormula.png");
					}
				} 
					
				else if (chkLotSize.Checked == true && chkSetback.Checked == true) 
				{
					// Lot-size/setback method: the lot is treated as a square whose side is the
					// square root of the lot size. Side and rear setbacks are read only when their
					// own boxes are ticked.
					if (Microsoft.VisualBasic.Information.IsNumeric(txtLotSize.Text) && Microsoft.VisualBasic.Information.IsNumeric(txtFrontSetback.Text)) 
					{
						double dblLotSize = 0;
						double dblFrontSetback = 0;
						double dblSideSetback = 0;
						double dblRearSetback = 0;
						double dblFloors = 0;
						dblLotSize = double.Parse(txtLotSize.Text);
						dblFrontSetback = double.Parse(txtFrontSetback.Text);
						if (chkSideSetback.Checked == true && Microsoft.VisualBasic.Information.IsNumeric(txtSideSetback.Text)) 
						{
							dblSideSetback = double.Parse(txtSideSetback.Text);
						} 
						else 
						{
							dblSideSetback = 0;
						}
						if (chkRearSetback.Checked == true && Microsoft.VisualBasic.Information.IsNumeric(txtRearSetback.Text)) 
						{
							dblRearSetback = double.Parse(txtRearSetback.Text);
						} 
						else 
						{
							// Without its own value, the rear setback equals the side setback,
							// which is 0 unless that one is specified too.
							dblRearSetback = dblSideSetback;
						}
						if (chkMaxHeights.Checked == true && Microsoft.VisualBasic.Information.IsNumeric(txtFloors.Text)) 
						{
							dblFloors = double.Parse(txtFloors.Text);
						} 
						else 
						{
							dblFloors = 1;
						}
						// Example: lot 4000 gives a side of about 63.25; front 20, side and rear
						// 0, 1 floor: 63.25 × 43.25 / 4000 ≈ 0.68.
						dblFAR = ( (double)Math.Sqrt(dblLotSize) - (2 * dblSideSetback) ) * ( (double)Math.Sqrt(dblLotSize) - dblFrontSetback - dblRearSetback ) * dblFloors/dblLotSize;
						if (chkParkingRatio.Checked == true) 
						{
							if (Microsoft.VisualBasic.Information.IsNumeric(txtParkingRatio.Text) && Microsoft.VisualBasic.Information.IsNumeric(txtParkingSpaceSize.Text)) 
							{
								double dblParkingSpaceSize = 0;
								double    dblParkingRatio = 0;
								dblParkingRatio = double.Parse(txtParkingRatio.Text);
								dblParkingSpaceSize = double.Parse(txtParkingSpaceSize.Text);
								// Divides by the same parking factor as the open-space method;
								// with the numbers above and parking 200/400, 0.684 / 3 ≈ 0.23.
								dblFAR = ( (double)Math.Sqrt(dblLotSize) - (2 * dblSideSetback) ) * ( (double)Math.Sqrt(dblLotSize) - dblFrontSetback - dblRearSetback ) * dblFloors/dblLotSize / (1 + (dblParkingSpaceSize/dblParkingRatio) * dblFloors );
							} 
							else 
							{
								// Non-numeric parking inputs mark the result as failed, but the
								// parking formula picture is still shown.
								dblFAR = -1;
							}
							picMethod = BOResourceLoader.LoadBitmap("LotSizeSetbackParkingFormula.png");
						} 
						else 
						{
							picMethod = BOResourceLoader.LoadBitmap("Far3.png");
						}
						// Setbacks wider or deeper than the side of the lot leave no footprint, so
						// there is no FAR to apply.
						if (2 * dblSideSetback > Math.Sqrt(dblLotSize) || dblFrontSetback + dblRearSetback > Math.Sqrt(dblLotSize)) 
						{
							dblFAR = -1;
						}
					} 
				}
			}
			catch (Exception)
			{
				// do nothing
			}

			// Assign calculated FAR
			if (dblFAR == -1) 
			{
				// A failure leaves FAR at 0 and disables Apply and Copy. When no method's checkbox
				// combination matches, picMethod is still null and the picture is cleared below.
				_FAR = 0;
				txtFAR.Text = "Unable to calculate";
				btnApply.Enabled = false;
				btnCopy.Enabled = false;
			} 
			else 
			{
				// The two-decimal value is both what Apply writes and, through the text box, what
				// Copy puts on the clipboard.
				_FAR = Math.Round(dblFAR, 2);
				txtFAR.Text = _FAR.ToString();
				btnApply.Enabled = true;
				btnCopy.Enabled = true;
			}
			pctMethod.Image = picMethod;
		}

		#endregion private functions

		#region event methods

		/// <summary>
		/// Resetting the text to "1" raises TextChanged, so CalculateFAR runs once there and again
		/// here.
		/// </summary>
		private void chkMaxHeights_CheckedChanged(object sender, System.EventArgs e)
		{
			grpMaxHeights.Enabled = chkMaxHeights.Checked;
			if (chkMaxHeights.Checked == false) 
			{
				txtFloors.Text = "1";
			}
			CalculateFAR();
		}

		/// <summary>
		/// Building coverage excludes every other method; the unticked boxes' handlers run as part
		/// of UnCheck.
		/// </summary>
		private void chkBuildingRatio_CheckedChanged(object sender, System.EventArgs e)
		{
			grpBuildingRatio.Enabled = chkBuildingRatio.Checked;
			if (chkBuildingRatio.Checked == true) 
			{
				UnCheck(new CheckBox[] {chkOpenSpaceRatio, chkParkingRatio, chkLotSize, chkSetback});
			}
			CalculateFAR();
		}
	
		/// <summary>
		/// The open-space formula always needs parking inputs, so ticking open space also ticks
		/// parking.
		/// </summary>
		private void chkOpenSpaceRatio_CheckedChanged(object sender, System.EventArgs e)
		{
			grpOpenSpaceRatio.Enabled = chkOpenSpaceRatio.Checked;
			if (chkOpenSpaceRatio.Checked == true) 
			{
				chkParkingRatio.Checked = true;
				UnCheck(new CheckBox[] {chkBuildingRatio, chkLotSize, chkSetback});
			}
			CalculateFAR();
		}

		/// <summary>
		/// Parking combines with the open-space or lot-size methods, so only building coverage is
		/// cleared.
		/// </summary>
		private void chkParkingRatio_CheckedChanged(object sender, System.EventArgs e)
		{
			grpParkingRatio.Enabled = chkParkingRatio.Checked;
			if (chkParkingRatio.Checked == true) 
			{
				UnCheck(new CheckBox[] {chkBuildingRatio});
			}
			CalculateFAR();
		}

		/// <summary>
		/// Lot size and setback are always ticked together. Setting the partner box runs its
		/// handler, which sets this box to the state it already has; CheckedChanged fires only on a
		/// real change, so the pair does not loop.
		/// </summary>
		private void chkLotSize_CheckedChanged(object sender, System.EventArgs e)
		{
			grpLotSize.Enabled = chkLotSize.Checked;
			if (chkLotSize.Checked == true) 
			{
				chkSetback.Checked = true;
				UnCheck(new CheckBox[] {chkBuildingRatio, chkOpenSpaceRatio});
			} 
			else 
			{
				chkSetback.Checked = false;
			}
			CalculateFAR();
		}

		/// <summary>
		/// Mirror of the lot size handler; together they keep both boxes in the same state.
		/// </summary>
		private void chkSetback_CheckedChanged(object sender, System.EventArgs e)
		{
			grpSetback.Enabled = chkSetback.Checked;
			if (chkSetback.Checked == true) 
			{
				chkLotSize.Checked = true;
				UnCheck(new CheckBox[] {chkBuildingRatio, chkOpenSpaceRatio});
			} 
			else 
			{
				chkLotSize.Checked = false;
			}
			CalculateFAR();	
		}

		/// <summary>
		/// Every keystroke in any input box recalculates, so partly typed values simply show
		/// "Unable to calculate" until they parse.
		/// </summary>
		private void txtFloors_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtBuildingRatio_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtOpenSpaceRatio_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();	
		}

		private void txtParkingRatio_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtParkingSpaceSize_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtLotSize_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtFrontSetback_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();	
		}

		private void txtSideSetback_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		private void txtRearSetback_TextChanged(object sender, System.EventArgs e)
		{
			CalculateFAR();
		}

		/// <summary>
		/// When unticked, the side setback is taken as 0 regardless of the text in the box.
		/// </summary>
		private void chkSideSetback_CheckedChanged(object sender, System.EventArgs e)
		{
			txtSideSetback.Enabled = chkSideSetback.Checked;
			CalculateFAR();
		}

		/// <summary>
		/// When unticked, the rear setback copies the side setback value.
		/// </summary>
		private void chkRearSetback_CheckedChanged(object sender, System.EventArgs e)
		{
			txtRearSetback.Enabled = chkRearSetback.Checked;
			CalculateFAR();
		}

		/// <summary>
		/// The second argument keeps the text on the clipboard after the application exits.
		/// </summary>
		private void btnCopy_Click(object sender, System.EventArgs e)
		{
			Clipboard.SetDataObject(txtFAR.Text, true);	
		}

		/// <summary>
		/// Modifies the selected rule object in place and marks its non-residential density as FAR;
		/// the form stays open.
		/// </summary>
		private void btnApply_Click(object sender, System.EventArgs e)
		{
			LandUseParameter Rule = (LandUseParameter) cboLandUse.SelectedItem;
			Rule.NonResidentialDensityValue = _FAR;
			Rule.NonResidentialDensityType = ecv_BuildOutDensityTypes.FAR;
		}

		#endregion event methods

		#region validate methods

		/// <summary>
		/// Runs when focus leaves the box; e.Cancel is never set, so focus always moves on. Values
		/// below 1 or unparsable text become "1".
		/// </summary>
		private void txtFloors_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			double d = 0;
			if (double.TryParse(txtFloors.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 1) 
				{
					txtFloors.Text = "1";
					return;
				}
			} 
			else 
			{
				txtFloors.Text = "1";
			}
		}

		/// <summary>
		/// Clamps to the range 0–100; unparsable text becomes "0". The change raises TextChanged
		/// and recalculates.
		/// </summary>
		private void txtBuildingRatio_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			double d = 0;
			if (double.TryParse(txtBuildingRatio.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 0) 
				{
					txtBuildingRatio.Text = "0";
					return;
				} 
				else if (d > 100) 
				{
					txtBuildingRatio.Text = "100";
					return;
				}
			} 
			else 
			{
				txtBuildingRatio.Text = "0";
			}
		}

		/// <summary>
		/// Same 0–100 clamp as the building ratio.
		/// </summary>
		private void txtOpenSpaceRatio_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{

			double d = 0;
			if (double.TryParse(txtOpenSpaceRatio.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 0) 
				{
					txtOpenSpaceRatio.Text = "0";
					return;
				} 
				else if (d > 100) 
				{
					txtOpenSpaceRatio.Text = "100";
					return;
				}
			} 
			else 
			{
				txtOpenSpaceRatio.Text = "0";
			}
		}

		/// <summary>
		/// Negative or unparsable values become "0"; there is no upper bound.
		/// </summary>
		private void txtParkingRatio_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			double d = 0;
			if (double.TryParse(txtParkingRatio.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 0) 
				{
					txtParkingRatio.Text = "0";
					return;
				}
			} 
			else 
			{
				txtParkingRatio.Text = "0";
			}
		}

		/// <summary>
		/// Same rule as the parking ratio: negatives and unparsable text become "0".
		/// </summary>
		private void txtParkingSpaceSize_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			double d = 0;
			if (double.TryParse(txtParkingSpaceSize.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 0) 
				{
					txtParkingSpaceSize.Text = "0";
					return;
				}
			} 
			else 
			{
				txtParkingSpaceSize.Text = "0";
			}
		}

		/// <summary>
		/// Shared by the lot size box and all three setback boxes, so it works on the sender rather
		/// than a named control.
		/// </summary>
		private void txtLotSize_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			TextBox myTextBox = (TextBox) sender;
			double d = 0;
			if (double.TryParse(myTextBox.Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, out d)) 
			{
				if (d < 0) 
				{
					myTextBox.Text = "0";
					return;
				}
			} 
			else 
			{
				myTextBox.Text = "0";
			}
		}

		#endregion validate methods

		#region overrides
		
		/// <summary>
		/// Binds the combo box to the rules list and shows each item's UseCode property. It
		/// preselects CurrentRule when one was given, otherwise the first entry.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			// build cbo list
			cboLandUse.DataSource = _LandUseRules;
			cboLandUse.DisplayMember = "UseCode";
			if (_CurrentRule != null)
				cboLandUse.SelectedItem = _CurrentRule;
			else
				cboLandUse.SelectedIndex = 0;
		}

		#endregion overrides

		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			// Opens the help topic for this dialog by its page path.
			OnHelp("Build-Out\\Setting_up_a_build-out_analysis\\Setting_up_a_numeric_build-out_analysis\\FAR_Estimator.htm");
		}	

		/// <summary>
		/// Both overloads pass the topic straight to the shared HTML help helper.
		/// </summary>
		private void OnHelp(int iTopic)
		{
			RenmeLix.Utility.CVHtmlHelper.DisplayTopic(iTopic);
		}
		private void OnHelp(string sPage)
		{
			RenmeLix.Utility.CVHtmlHelper.DisplayTopic(sPage);
		}
	}
}
