using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Diagnostics;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;

namespace RenmeLix.AnalysisUI
{
	public partial class EditChart : Form
	{

		/// <summary>
		/// The debugger steps over this layout setup; event handlers wired here still break
		/// normally.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditChart));
			this.grpPreview = new System.Windows.Forms.GroupBox();
			this.Tabs = new System.Windows.Forms.TabControl();
			this.tabGeneral = new System.Windows.Forms.TabPage();
			this.chkRangeMarkers = new System.Windows.Forms.CheckBox();
			this.chkOutsideLabels = new System.Windows.Forms.CheckBox();
			this.chkVerticalLabels = new System.Windows.Forms.CheckBox();
			this.chkOpenCharts = new System.Windows.Forms.CheckBox();
			this.txtDecimals = new System.Windows.Forms.TextBox();
			this.lblDecimals = new System.Windows.Forms.Label();
			this.lblNote = new System.Windows.Forms.Label();
			this.chk3D = new System.Windows.Forms.CheckBox();
			this.lblSubtitle = new System.Windows.Forms.Label();
			this.txtSubtitle = new System.Windows.Forms.TextBox();
			this.chkDisplayLegend = new System.Windows.Forms.CheckBox();
			this.lblType = new System.Windows.Forms.Label();
			this.cboType = new System.Windows.Forms.ComboBox();
			this.chkDisplayValues = new System.Windows.Forms.CheckBox();
			this.lblChartName = new System.Windows.Forms.Label();
			this.txtChartName = new System.Windows.Forms.TextBox();
			this.tabData = new System.Windows.Forms.TabPage();
			this.btnAddAttribute = new System.Windows.Forms.Button();
			this.btnMoveDown = new System.Windows.Forms.Button();
			this.btnMoveUp = new System.Windows.Forms.Button();
			this.lblColorScheme = new System.Windows.Forms.Label();
			this.btnAddAssumption = new System.Windows.Forms.Button();
			this.btnRemoveElement = new System.Windows.Forms.Button();
			this.btnAddIndicator = new System.Windows.Forms.Button();
			this.grpElement = new System.Windows.Forms.GroupBox();
			this.pnlRange = new System.Windows.Forms.Panel();
			this.cboElementRangePosition = new RenmeLix.AnalysisUI.ElementOrValueComboBox();
			this.lblRangePosition = new System.Windows.Forms.Label();
			this.pnlAttributeSort = new System.Windows.Forms.Panel();
			this.cboSortAttribute = new System.Windows.Forms.ComboBox();
			this.lblSortAttribute = new System.Windows.Forms.Label();
			this.cboPattern = new RenmeLix.BasicUI.PatternCombo();
			this.lblPattern = new System.Windows.Forms.Label();
			this.lblElementColor = new System.Windows.Forms.Label();
			this.cboElementColor = new RenmeLix.BasicUI.ColorCombo();
			this.txtElementLabel = new System.Windows.Forms.TextBox();
			this.lblElementLabel = new System.Windows.Forms.Label();
			this.lblElementsInChart = new System.Windows.Forms.Label();
			this.lstElements = new System.Windows.Forms.ListView();
			this.columnName = new System.Windows.Forms.ColumnHeader();
			this.columnType = new System.Windows.Forms.ColumnHeader();
			this.cboColorScheme = new RenmeLix.BasicUI.ColorSchemeCombo();
			this.tabAxes = new System.Windows.Forms.TabPage();
			this.grpXAxis = new System.Windows.Forms.GroupBox();
			this.chkShowXLabels = new System.Windows.Forms.CheckBox();
			this.chkXLabel = new System.Windows.Forms.CheckBox();
			this.chkXGrid = new System.Windows.Forms.CheckBox();
			this.txtXLabel = new System.Windows.Forms.TextBox();
			this.grpYAxis = new System.Windows.Forms.GroupBox();
			this.chkAutoAxis = new System.Windows.Forms.CheckBox();
			this.chkYStep = new System.Windows.Forms.CheckBox();
			this.chkYLabel = new System.Windows.Forms.CheckBox();
			this.chkYGrid = new System.Windows.Forms.CheckBox();
			this.txtYLabel = new System.Windows.Forms.TextBox();
			this.lblYMax = new System.Windows.Forms.Label();
			this.lblYMin = new System.Windows.Forms.Label();
			this.txtYStep = new System.Windows.Forms.TextBox();
			this.txtYMax = new System.Windows.Forms.TextBox();
			this.txtYMin = new System.Windows.Forms.TextBox();
			this.tabAnnotation = new System.Windows.Forms.TabPage();
			this.btnAddStrip = new System.Windows.Forms.Button();
			this.btnAddThresh = new System.Windows.Forms.Button();
			this.grpAnnotation = new System.Windows.Forms.GroupBox();
			this.lblAnnotPos2 = new System.Windows.Forms.Label();
			this.cboAnnotPos2 = new RenmeLix.AnalysisUI.ElementOrValueComboBox();
			this.cboAnnotPos = new RenmeLix.AnalysisUI.ElementOrValueComboBox();
			this.lblAnnotPos = new System.Windows.Forms.Label();
			this.lblAnnotColor = new System.Windows.Forms.Label();
			this.cboAnnotColor = new RenmeLix.BasicUI.ColorCombo();
			this.txtAnnotLabel = new System.Windows.Forms.TextBox();
			this.lblAnnotLabel = new System.Windows.Forms.Label();
			this.lblAnnotation = new System.Windows.Forms.Label();
			this.lstAnnotation = new System.Windows.Forms.ListView();
			this.colLineName = new System.Windows.Forms.ColumnHeader();
			this.colLineType = new System.Windows.Forms.ColumnHeader();
			this.btnRemoveAnnotation = new System.Windows.Forms.Button();
			this.tabTargets = new System.Windows.Forms.TabPage();
			this.chkAddErrorLine = new System.Windows.Forms.CheckBox();
			this.chkAddItemLine = new System.Windows.Forms.CheckBox();
			this.grpTargetLines = new System.Windows.Forms.GroupBox();
			this.cboTargetPosition = new RenmeLix.AnalysisUI.ElementOrValueComboBox();
			this.lblTargetPos = new System.Windows.Forms.Label();
			this.lblTargetColor = new System.Windows.Forms.Label();
			this.cboTargetColor = new RenmeLix.BasicUI.ColorCombo();
			this.lblTargetLines = new System.Windows.Forms.Label();
			this.lstTargetLines = new System.Windows.Forms.ListView();
			this.colTargetItem = new System.Windows.Forms.ColumnHeader();
			this.colTargetType = new System.Windows.Forms.ColumnHeader();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.btnHelp = new System.Windows.Forms.Button();
			this.ColumnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.ColumnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.DisplayTimer = new System.Windows.Forms.Timer(this.components);
			this.ChartTips = new System.Windows.Forms.ToolTip(this.components);
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.Tabs.SuspendLayout();
			this.tabGeneral.SuspendLayout();
			this.tabData.SuspendLayout();
			this.grpElement.SuspendLayout();
			this.pnlRange.SuspendLayout();
			this.pnlAttributeSort.SuspendLayout();
			this.tabAxes.SuspendLayout();
			this.grpXAxis.SuspendLayout();
			this.grpYAxis.SuspendLayout();
			this.tabAnnotation.SuspendLayout();
			this.grpAnnotation.SuspendLayout();
			this.tabTargets.SuspendLayout();
			this.grpTargetLines.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// grpPreview
			// 
			this.grpPreview.Location = new System.Drawing.Point(312, 48);
			this.grpPreview.Name = "grpPreview";
			this.grpPreview.Size = new System.Drawing.Size(336, 345);
			this.grpPreview.TabIndex = 102;
			this.grpPreview.TabStop = false;
			this.grpPreview.Text = "Preview";
			// 
			// Tabs
			// 
			this.Tabs.Controls.Add(this.tabGeneral);
			this.Tabs.Controls.Add(this.tabData);
			this.Tabs.Controls.Add(this.tabAxes);
			this.Tabs.Controls.Add(this.tabAnnotation);
			this.Tabs.Controls.Add(this.tabTargets);
			this.Tabs.Location = new System.Drawing.Point(6, 48);
			this.Tabs.Name = "Tabs";
			this.Tabs.SelectedIndex = 0;
			this.Tabs.Size = new System.Drawing.Size(300, 349);
			this.Tabs.TabIndex = 200;
			this.Tabs.SelectedIndexChanged += new System.EventHandler(this.Tabs_SelectedIndexChanged);
			// 
			// tabGeneral
			// 
			this.tabGeneral.Controls.Add(this.chkRangeMarkers);
			this.tabGeneral.Controls.Add(this.chkOutsideLabels);
			this.tabGeneral.Controls.Add(this.chkVerticalLabels);
			this.tabGeneral.Controls.Add(this.chkOpenCharts);
			this.tabGeneral.Controls.Add(this.txtDecimals);
			this.tabGeneral.Controls.Add(this.lblDecimals);
			this.tabGeneral.Controls.Add(this.lblNote);
			this.tabGeneral.Controls.Add(this.chk3D);
			this.tabGeneral.Controls.Add(this.lblSubtitle);
			this.tabGeneral.Controls.Add(this.txtSubtitle);
			this.tabGeneral.Controls.Add(this.chkDisplayLegend);
			this.tabGeneral.Controls.Add(this.lblType);
			this.tabGeneral.Controls.Add(this.cboType);
			this.tabGeneral.Controls.Add(this.chkDisplayValues);
			this.tabGeneral.Controls.Add(this.lblChartName);
			this.tabGeneral.Controls.Add(this.txtChartName);
			this.tabGeneral.Location = new System.Drawing.Point(4, 22);
			this.tabGeneral.Name = "tabGeneral";
			this.tabGeneral.Size = new System.Drawing.Size(292, 323);
			this.tabGeneral.TabIndex = 0;
			this.tabGeneral.Text = "General";
			// 
			// chkRangeMarkers
			// 
			this.chkRangeMarkers.AutoSize = true;
			this.chkRangeMarkers.Location = new System.Drawing.Point(90, 206);
			this.chkRangeMarkers.Name = "chkRangeMarkers";
			this.chkRangeMarkers.Size = new System.Drawing.Size(99, 17);
			this.chkRangeMarkers.TabIndex = 16;
			this.chkRangeMarkers.Text = "Range Markers";
			this.chkRangeMarkers.CheckedChanged += new System.EventHandler(this.chkRangeMarkers_CheckedChanged);
			// 
			// chkOutsideLabels
			// 
			this.chkOutsideLabels.AutoSize = true;
			this.chkOutsideLabels.Location = new System.Drawing.Point(90, 186);
			this.chkOutsideLabels.Name = "chkOutsideLabels";
			this.chkOutsideLabels.Size = new System.Drawing.Size(97, 17);
			this.chkOutsideLabels.TabIndex = 15;
			this.chkOutsideLabels.Text = "Outside Values";
			this.chkOutsideLabels.CheckedChanged += new System.EventHandler(this.chkOutsideLabels_CheckedChanged);
			// 
			// chkVerticalLabels
			// 
			this.chkVerticalLabels.AutoSize = true;
			this.chkVerticalLabels.Location = new System.Drawing.Point(90, 166);
			this.chkVerticalLabels.Name = "chkVerticalLabels";
			this.chkVerticalLabels.Size = new System.Drawing.Size(96, 17);
			this.chkVerticalLabels.TabIndex = 14;
			this.chkVerticalLabels.Text = "Vertical Values";
			this.chkVerticalLabels.CheckedChanged += new System.EventHandler(this.chkVerticalLabels_CheckedChanged);
			// 
			// chkOpenCharts
			// 
			this.chkOpenCharts.Checked = true;
			this.chkOpenCharts.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkOpenCharts.Location = new System.Drawing.Point(6, 234);
			this.chkOpenCharts.Name = "chkOpenCharts";
			this.chkOpenCharts.Size = new System.Drawing.Size(284, 34);
			this.chkOpenCharts.TabIndex = 13;
			this.chkOpenCharts.Text = "Open Charts window after creating this chart";
			// 
			// txtDecimals
			// 
			this.txtDecimals.Location = new System.Drawing.Point(90, 80);
			this.txtDecimals.Name = "txtDecimals";
			this.txtDecimals.Size = new System.Drawing.Size(144, 20);
			this.txtDecimals.TabIndex = 3;
			this.txtDecimals.Text = "2";
			this.txtDecimals.TextChanged += new System.EventHandler(this.txtDecimals_TextChanged);
			// 
			// lblDecimals
			// 
			this.lblDecimals.Location = new System.Drawing.Point(4, 82);
			this.lblDecimals.Name = "lblDecimals";
			this.lblDecimals.Size = new System.Drawing.Size(88, 16);
			this.lblDecimals.TabIndex = 12;
			this.lblDecimals.Text = "Decimal Places";
			this.lblDecimals.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblNote
			// 
			this.lblNote.Location = new System.Drawing.Point(6, 270);
			this.lblNote.Name = "lblNote";
			this.lblNote.Size = new System.Drawing.Size(240, 30);
			this.lblNote.TabIndex = 7;
			this.lblNote.Text = "Note: Pie, Doughnut, Stacked and 3D charts will not display previous values.";
			// 
			// chk3D
			// 
			this.chk3D.AutoSize = true;
			this.chk3D.Location = new System.Drawing.Point(90, 146);
			this.chk3D.Name = "chk3D";
			this.chk3D.Size = new System.Drawing.Size(40, 17);
			this.chk3D.TabIndex = 6;
			this.chk3D.Text = "3D";
			this.chk3D.CheckedChanged += new System.EventHandler(this.chk3D_CheckedChanged);
			// 
			// lblSubtitle
			// 
			this.lblSubtitle.Location = new System.Drawing.Point(4, 32);
			this.lblSubtitle.Name = "lblSubtitle";
			this.lblSubtitle.Size = new System.Drawing.Size(52, 16);
			this.lblSubtitle.TabIndex = 9;
			this.lblSubtitle.Text = "Subtitle";
			this.lblSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtSubtitle
			// 
			this.txtSubtitle.Location = new System.Drawing.Point(90, 30);
			this.txtSubtitle.MaxLength = 50;
			this.txtSubtitle.Name = "txtSubtitle";
			this.txtSubtitle.Size = new System.Drawing.Size(144, 20);
			this.txtSubtitle.TabIndex = 1;
			this.txtSubtitle.TextChanged += new System.EventHandler(this.txtSubtitle_TextChanged);
			// 
			// chkDisplayLegend
			// 
			this.chkDisplayLegend.AutoSize = true;
			this.chkDisplayLegend.Checked = true;
			this.chkDisplayLegend.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkDisplayLegend.Location = new System.Drawing.Point(90, 126);
			this.chkDisplayLegend.Name = "chkDisplayLegend";
			this.chkDisplayLegend.Size = new System.Drawing.Size(99, 17);
			this.chkDisplayLegend.TabIndex = 5;
			this.chkDisplayLegend.Text = "Display Legend";
			this.chkDisplayLegend.CheckedChanged += new System.EventHandler(this.chkDisplayLegend_CheckedChanged);
			// 
			// lblType
			// 
			this.lblType.Location = new System.Drawing.Point(4, 56);
			this.lblType.Name = "lblType";
			this.lblType.Size = new System.Drawing.Size(52, 16);
			this.lblType.TabIndex = 7;
			this.lblType.Text = "Type";
			this.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cboType
			// 
			this.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboType.Location = new System.Drawing.Point(90, 54);
			this.cboType.Name = "cboType";
			this.cboType.Size = new System.Drawing.Size(144, 21);
			this.cboType.TabIndex = 2;
			this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
			// 
			// chkDisplayValues
			// 
			this.chkDisplayValues.AutoSize = true;
			this.chkDisplayValues.Checked = true;
			this.chkDisplayValues.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkDisplayValues.Location = new System.Drawing.Point(90, 106);
			this.chkDisplayValues.Name = "chkDisplayValues";
			this.chkDisplayValues.Size = new System.Drawing.Size(95, 17);
			this.chkDisplayValues.TabIndex = 4;
			this.chkDisplayValues.Text = "Display Values";
			this.chkDisplayValues.CheckedChanged += new System.EventHandler(this.chkDisplayValues_CheckedChanged);
			// 
			// lblChartName
			// 
			this.lblChartName.Location = new System.Drawing.Point(4, 8);
			this.lblChartName.Name = "lblChartName";
			this.lblChartName.Size = new System.Drawing.Size(52, 16);
			this.lblChartName.TabIndex = 2;
			this.lblChartName.Text = "Name";
			this.lblChartName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtChartName
			// 
			this.txtChartName.Location = new System.Drawing.Point(90, 6);
			this.txtChartName.MaxLength = 50;
			this.txtChartName.Name = "txtChartName";
			this.txtChartName.Size = new System.Drawing.Size(144, 20);
			this.txtChartName.TabIndex = 0;
			this.txtChartName.Text = "Chart";
			this.txtChartName.TextChanged += new System.EventHandler(this.txtChartName_TextChanged);
			// 
			// tabData
			// 
			this.tabData.Controls.Add(this.btnAddAttribute);
			this.tabData.Controls.Add(this.btnMoveDown);
			this.tabData.Controls.Add(this.btnMoveUp);
			this.tabData.Controls.Add(this.lblColorScheme);
			this.tabData.Controls.Add(this.btnAddAssumption);
			this.tabData.Controls.Add(this.btnRemoveElement);
			this.tabData.Controls.Add(this.btnAddIndicator);
			this.tabData.Controls.Add(this.grpElement);
			this.tabData.Controls.Add(this.lblElementsInChart);
			this.tabData.Controls.Add(this.lstElements);
			this.tabData.Controls.Add(this.cboColorScheme);
			this.tabData.Location = new System.Drawing.Point(4, 22);
			this.tabData.Name = "tabData";
			this.tabData.Size = new System.Drawing.Size(292, 323);
			this.tabData.TabIndex = 1;
			this.tabData.Text = "Data";
			// 
			// btnAddAttribute
			// 
			this.btnAddAttribute.BackColor = System.Drawing.SystemColors.Control;
			this.btnAddAttribute.Location = new System.Drawing.Point(32, 131);
			this.btnAddAttribute.Name = "btnAddAttribute";
			this.btnAddAttribute.Size = new System.Drawing.Size(104, 22);
			this.btnAddAttribute.TabIndex = 19;
			this.btnAddAttribute.Text = "Add Attribute...";
			this.btnAddAttribute.UseVisualStyleBackColor = false;
			this.btnAddAttribute.Click += new System.EventHandler(this.btnAddAttribute_Click);
			// 
			// btnMoveDown
			// 
			this.btnMoveDown.Enabled = false;
			this.btnMoveDown.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveDown.Image")));
			this.btnMoveDown.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnMoveDown.Location = new System.Drawing.Point(262, 0);
			this.btnMoveDown.Name = "btnMoveDown";
			this.btnMoveDown.Size = new System.Drawing.Size(22, 22);
			this.btnMoveDown.TabIndex = 12;
			this.btnMoveDown.Click += new System.EventHandler(this.btnMoveDown_Click);
			// 
			// btnMoveUp
			// 
			this.btnMoveUp.Enabled = false;
			this.btnMoveUp.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveUp.Image")));
			this.btnMoveUp.ImageAlign = System.Drawing.ContentAlignment.BottomRight;
			this.btnMoveUp.Location = new System.Drawing.Point(236, 0);
			this.btnMoveUp.Name = "btnMoveUp";
			this.btnMoveUp.Size = new System.Drawing.Size(22, 22);
			this.btnMoveUp.TabIndex = 11;
			this.btnMoveUp.Click += new System.EventHandler(this.btnMoveUp_Click);
			// 
			// lblColorScheme
			// 
			this.lblColorScheme.Location = new System.Drawing.Point(6, 279);
			this.lblColorScheme.Name = "lblColorScheme";
			this.lblColorScheme.Size = new System.Drawing.Size(142, 14);
			this.lblColorScheme.TabIndex = 10;
			this.lblColorScheme.Text = "Color Scheme:";
			// 
			// btnAddAssumption
			// 
			this.btnAddAssumption.BackColor = System.Drawing.SystemColors.Control;
			this.btnAddAssumption.Location = new System.Drawing.Point(157, 106);
			this.btnAddAssumption.Name = "btnAddAssumption";
			this.btnAddAssumption.Size = new System.Drawing.Size(104, 22);
			this.btnAddAssumption.TabIndex = 14;
			this.btnAddAssumption.Text = "Add Assumption...";
			this.btnAddAssumption.UseVisualStyleBackColor = false;
			this.btnAddAssumption.Click += new System.EventHandler(this.btnAddAssumption_Click);
			// 
			// btnRemoveElement
			// 
			this.btnRemoveElement.BackColor = System.Drawing.SystemColors.Control;
			this.btnRemoveElement.Enabled = false;
			this.btnRemoveElement.Location = new System.Drawing.Point(157, 131);
			this.btnRemoveElement.Name = "btnRemoveElement";
			this.btnRemoveElement.Size = new System.Drawing.Size(104, 22);
			this.btnRemoveElement.TabIndex = 15;
			this.btnRemoveElement.Text = "&Remove";
			this.btnRemoveElement.UseVisualStyleBackColor = false;
			this.btnRemoveElement.Click += new System.EventHandler(this.btnRemoveElement_Click);
			// 
			// btnAddIndicator
			// 
			this.btnAddIndicator.BackColor = System.Drawing.SystemColors.Control;
			this.btnAddIndicator.Location = new System.Drawing.Point(32, 106);
			this.btnAddIndicator.Name = "btnAddIndicator";
			this.btnAddIndicator.Size = new System.Drawing.Size(104, 22);
			this.btnAddIndicator.TabIndex = 13;
			this.btnAddIndicator.Text = "Add Indicator...";
			this.btnAddIndicator.UseVisualStyleBackColor = false;
			this.btnAddIndicator.Click += new System.EventHandler(this.btnAddIndicator_Click);
			// 
			// grpElement
			// 
			this.grpElement.Controls.Add(this.pnlRange);
			this.grpElement.Controls.Add(this.pnlAttributeSort);
			this.grpElement.Controls.Add(this.cboPattern);
			this.grpElement.Controls.Add(this.lblPattern);
			this.grpElement.Controls.Add(this.lblElementColor);
			this.grpElement.Controls.Add(this.cboElementColor);
			this.grpElement.Controls.Add(this.txtElementLabel);
			this.grpElement.Controls.Add(this.lblElementLabel);
			this.grpElement.Enabled = false;
			this.grpElement.Location = new System.Drawing.Point(8, 155);
			this.grpElement.Name = "grpElement";
			this.grpElement.Size = new System.Drawing.Size(272, 121);
			this.grpElement.TabIndex = 8;
			this.grpElement.TabStop = false;
			this.grpElement.Text = "Item";
			// 
			// pnlRange
			// 
			this.pnlRange.Controls.Add(this.cboElementRangePosition);
			this.pnlRange.Controls.Add(this.lblRangePosition);
			this.pnlRange.Location = new System.Drawing.Point(8, 87);
			this.pnlRange.Name = "pnlRange";
			this.pnlRange.Size = new System.Drawing.Size(268, 25);
			this.pnlRange.TabIndex = 201;
			// 
			// cboElementRangePosition
			// 
			this.cboElementRangePosition.ForceNumeric = false;
			this.cboElementRangePosition.FormattingEnabled = true;
			this.cboElementRangePosition.FormsManager = null;
			this.cboElementRangePosition.Location = new System.Drawing.Point(85, 2);
			this.cboElementRangePosition.Name = "cboElementRangePosition";
			this.cboElementRangePosition.Size = new System.Drawing.Size(173, 21);
			this.cboElementRangePosition.TabIndex = 21;
			this.cboElementRangePosition.SelectedIndexChanged += new System.EventHandler(this.cboElementRangePosition_SelectedIndexChanged);
			// 
			// lblRangePosition
			// 
			this.lblRangePosition.AutoSize = true;
			this.lblRangePosition.Location = new System.Drawing.Point(0, 6);
			this.lblRangePosition.Name = "lblRangePosition";
			this.lblRangePosition.Size = new System.Drawing.Size(79, 13);
			this.lblRangePosition.TabIndex = 20;
			this.lblRangePosition.Text = "Range Position";
			// 
			// pnlAttributeSort
			// 
			this.pnlAttributeSort.Controls.Add(this.cboSortAttribute);
			this.pnlAttributeSort.Controls.Add(this.lblSortAttribute);
			this.pnlAttributeSort.Location = new System.Drawing.Point(8, 87);
			this.pnlAttributeSort.Name = "pnlAttributeSort";
			this.pnlAttributeSort.Size = new System.Drawing.Size(268, 25);
			this.pnlAttributeSort.TabIndex = 202;
			// 
			// cboSortAttribute
			// 
			this.cboSortAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSortAttribute.FormattingEnabled = true;
			this.cboSortAttribute.Location = new System.Drawing.Point(85, 1);
			this.cboSortAttribute.Name = "cboSortAttribute";
			this.cboSortAttribute.Size = new System.Drawing.Size(173, 21);
			this.cboSortAttribute.TabIndex = 21;
			this.cboSortAttribute.SelectedIndexChanged += new System.EventHandler(this.cboSortAttribute_SelectedIndexChanged);
			// 
			// lblSortAttribute
			// 
			this.lblSortAttribute.AutoSize = true;
			this.lblSortAttribute.Location = new System.Drawing.Point(0, 6);
			this.lblSortAttribute.Name = "lblSortAttribute";
			this.lblSortAttribute.Size = new System.Drawing.Size(40, 13);
			this.lblSortAttribute.TabIndex = 20;
			this.lblSortAttribute.Text = "Sort by";
			// 
			// cboPattern
			// 
			this.cboPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboPattern.FormattingEnabled = true;
			this.cboPattern.IsGradientFill = false;
			this.cboPattern.Location = new System.Drawing.Point(93, 65);
			this.cboPattern.Name = "cboPattern";
			this.cboPattern.Size = new System.Drawing.Size(173, 21);
			this.cboPattern.TabIndex = 19;
			this.cboPattern.SelectedIndexChanged += new System.EventHandler(this.cboPattern_SelectedIndexChanged);
			// 
			// lblPattern
			// 
			this.lblPattern.Location = new System.Drawing.Point(8, 66);
			this.lblPattern.Name = "lblPattern";
			this.lblPattern.Size = new System.Drawing.Size(72, 18);
			this.lblPattern.TabIndex = 18;
			this.lblPattern.Text = "Pattern";
			// 
			// lblElementColor
			// 
			this.lblElementColor.Location = new System.Drawing.Point(8, 41);
			this.lblElementColor.Name = "lblElementColor";
			this.lblElementColor.Size = new System.Drawing.Size(72, 18);
			this.lblElementColor.TabIndex = 9;
			this.lblElementColor.Text = "Color";
			// 
			// cboElementColor
			// 
			this.cboElementColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboElementColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboElementColor.ForeColor = System.Drawing.Color.Black;
			this.cboElementColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboElementColor.Location = new System.Drawing.Point(93, 40);
			this.cboElementColor.Name = "cboElementColor";
			this.cboElementColor.SelectedColor = System.Drawing.Color.White;
			this.cboElementColor.Size = new System.Drawing.Size(173, 21);
			this.cboElementColor.TabIndex = 17;
			this.cboElementColor.SelectedIndexChanged += new System.EventHandler(this.cboElementColor_SelectedIndexChanged);
			// 
			// txtElementLabel
			// 
			this.txtElementLabel.Location = new System.Drawing.Point(93, 16);
			this.txtElementLabel.Name = "txtElementLabel";
			this.txtElementLabel.Size = new System.Drawing.Size(173, 20);
			this.txtElementLabel.TabIndex = 16;
			this.txtElementLabel.TextChanged += new System.EventHandler(this.txtElementLabel_TextChanged);
			// 
			// lblElementLabel
			// 
			this.lblElementLabel.Location = new System.Drawing.Point(8, 17);
			this.lblElementLabel.Name = "lblElementLabel";
			this.lblElementLabel.Size = new System.Drawing.Size(72, 18);
			this.lblElementLabel.TabIndex = 0;
			this.lblElementLabel.Text = "Name";
			// 
			// lblElementsInChart
			// 
			this.lblElementsInChart.Location = new System.Drawing.Point(10, 6);
			this.lblElementsInChart.Name = "lblElementsInChart";
			this.lblElementsInChart.Size = new System.Drawing.Size(142, 14);
			this.lblElementsInChart.TabIndex = 1;
			this.lblElementsInChart.Text = "Items in Chart:";
			// 
			// lstElements
			// 
			this.lstElements.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnName,
            this.columnType});
			this.lstElements.FullRowSelect = true;
			this.lstElements.GridLines = true;
			this.lstElements.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstElements.HideSelection = false;
			this.lstElements.Location = new System.Drawing.Point(8, 22);
			this.lstElements.MultiSelect = false;
			this.lstElements.Name = "lstElements";
			this.lstElements.Size = new System.Drawing.Size(276, 78);
			this.lstElements.TabIndex = 10;
			this.lstElements.UseCompatibleStateImageBehavior = false;
			this.lstElements.View = System.Windows.Forms.View.Details;
			this.lstElements.SelectedIndexChanged += new System.EventHandler(this.lstElements_SelectedIndexChanged);
			// 
			// columnName
			// 
			this.columnName.Text = "Name";
			this.columnName.Width = 152;
			// 
			// columnType
			// 
			this.columnType.Text = "Type";
			this.columnType.Width = 100;
			// 
			// cboColorScheme
			// 
			this.cboColorScheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboColorScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboColorScheme.ForeColor = System.Drawing.Color.Black;
			this.cboColorScheme.Location = new System.Drawing.Point(6, 295);
			this.cboColorScheme.Name = "cboColorScheme";
			this.cboColorScheme.SelectedName = "none";
			this.cboColorScheme.SelectedScheme = null;
			this.cboColorScheme.Size = new System.Drawing.Size(144, 21);
			this.cboColorScheme.TabIndex = 18;
			this.cboColorScheme.SelectedIndexChanged += new System.EventHandler(this.cboColorScheme_SelectedIndexChanged);
			// 
			// tabAxes
			// 
			this.tabAxes.Controls.Add(this.grpXAxis);
			this.tabAxes.Controls.Add(this.grpYAxis);
			this.tabAxes.Location = new System.Drawing.Point(4, 22);
			this.tabAxes.Name = "tabAxes";
			this.tabAxes.Size = new System.Drawing.Size(292, 323);
			this.tabAxes.TabIndex = 2;
			this.tabAxes.Text = "Axes";
			// 
			// grpXAxis
			// 
			this.grpXAxis.Controls.Add(this.chkShowXLabels);
			this.grpXAxis.Controls.Add(this.chkXLabel);
			this.grpXAxis.Controls.Add(this.chkXGrid);
			this.grpXAxis.Controls.Add(this.txtXLabel);
			this.grpXAxis.Location = new System.Drawing.Point(10, 168);
			this.grpXAxis.Name = "grpXAxis";
			this.grpXAxis.Size = new System.Drawing.Size(274, 90);
			this.grpXAxis.TabIndex = 17;
			this.grpXAxis.TabStop = false;
			this.grpXAxis.Text = "X-Axis (Horizontal)";
			// 
			// chkShowXLabels
			// 
			this.chkShowXLabels.AutoSize = true;
			this.chkShowXLabels.Location = new System.Drawing.Point(12, 63);
			this.chkShowXLabels.Name = "chkShowXLabels";
			this.chkShowXLabels.Size = new System.Drawing.Size(111, 17);
			this.chkShowXLabels.TabIndex = 30;
			this.chkShowXLabels.Tag = "0";
			this.chkShowXLabels.Text = "Show Tick Labels";
			this.chkShowXLabels.CheckedChanged += new System.EventHandler(this.chkShowXLabels_CheckedChanged);
			// 
			// chkXLabel
			// 
			this.chkXLabel.Location = new System.Drawing.Point(12, 19);
			this.chkXLabel.Name = "chkXLabel";
			this.chkXLabel.Size = new System.Drawing.Size(60, 16);
			this.chkXLabel.TabIndex = 27;
			this.chkXLabel.Text = "Name";
			this.chkXLabel.CheckedChanged += new System.EventHandler(this.chkXLabel_CheckedChanged);
			// 
			// chkXGrid
			// 
			this.chkXGrid.Location = new System.Drawing.Point(12, 41);
			this.chkXGrid.Name = "chkXGrid";
			this.chkXGrid.Size = new System.Drawing.Size(78, 16);
			this.chkXGrid.TabIndex = 29;
			this.chkXGrid.Text = "Show Grid";
			this.chkXGrid.CheckedChanged += new System.EventHandler(this.chkXGrid_CheckedChanged);
			// 
			// txtXLabel
			// 
			this.txtXLabel.Location = new System.Drawing.Point(72, 17);
			this.txtXLabel.Name = "txtXLabel";
			this.txtXLabel.Size = new System.Drawing.Size(126, 20);
			this.txtXLabel.TabIndex = 28;
			this.txtXLabel.TextChanged += new System.EventHandler(this.chkXLabel_CheckedChanged);
			// 
			// grpYAxis
			// 
			this.grpYAxis.Controls.Add(this.chkAutoAxis);
			this.grpYAxis.Controls.Add(this.chkYStep);
			this.grpYAxis.Controls.Add(this.chkYLabel);
			this.grpYAxis.Controls.Add(this.chkYGrid);
			this.grpYAxis.Controls.Add(this.txtYLabel);
			this.grpYAxis.Controls.Add(this.lblYMax);
			this.grpYAxis.Controls.Add(this.lblYMin);
			this.grpYAxis.Controls.Add(this.txtYStep);
			this.grpYAxis.Controls.Add(this.txtYMax);
			this.grpYAxis.Controls.Add(this.txtYMin);
			this.grpYAxis.Location = new System.Drawing.Point(10, 10);
			this.grpYAxis.Name = "grpYAxis";
			this.grpYAxis.Size = new System.Drawing.Size(274, 146);
			this.grpYAxis.TabIndex = 11;
			this.grpYAxis.TabStop = false;
			this.grpYAxis.Text = "Y-Axis (Vertical)";
			// 
			// chkAutoAxis
			// 
			this.chkAutoAxis.Location = new System.Drawing.Point(12, 65);
			this.chkAutoAxis.Name = "chkAutoAxis";
			this.chkAutoAxis.Size = new System.Drawing.Size(78, 16);
			this.chkAutoAxis.TabIndex = 27;
			this.chkAutoAxis.Text = "Auto Axis";
			this.chkAutoAxis.CheckedChanged += new System.EventHandler(this.chkAutoAxis_CheckedChanged);
			// 
			// chkYStep
			// 
			this.chkYStep.Location = new System.Drawing.Point(104, 121);
			this.chkYStep.Name = "chkYStep";
			this.chkYStep.Size = new System.Drawing.Size(78, 16);
			this.chkYStep.TabIndex = 24;
			this.chkYStep.Text = "Increment";
			this.chkYStep.CheckedChanged += new System.EventHandler(this.YStep_Changed);
			// 
			// chkYLabel
			// 
			this.chkYLabel.Checked = true;
			this.chkYLabel.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkYLabel.Location = new System.Drawing.Point(12, 21);
			this.chkYLabel.Name = "chkYLabel";
			this.chkYLabel.Size = new System.Drawing.Size(60, 16);
			this.chkYLabel.TabIndex = 20;
			this.chkYLabel.Text = "Label";
			this.chkYLabel.CheckedChanged += new System.EventHandler(this.chkYLabel_CheckedChanged);
			// 
			// chkYGrid
			// 
			this.chkYGrid.Location = new System.Drawing.Point(12, 43);
			this.chkYGrid.Name = "chkYGrid";
			this.chkYGrid.Size = new System.Drawing.Size(78, 16);
			this.chkYGrid.TabIndex = 26;
			this.chkYGrid.Text = "Show Grid";
			this.chkYGrid.CheckedChanged += new System.EventHandler(this.chkYGrid_CheckedChanged);
			// 
			// txtYLabel
			// 
			this.txtYLabel.Location = new System.Drawing.Point(72, 19);
			this.txtYLabel.Name = "txtYLabel";
			this.txtYLabel.Size = new System.Drawing.Size(126, 20);
			this.txtYLabel.TabIndex = 21;
			this.txtYLabel.Text = "Value";
			this.txtYLabel.TextChanged += new System.EventHandler(this.chkYLabel_CheckedChanged);
			// 
			// lblYMax
			// 
			this.lblYMax.Location = new System.Drawing.Point(122, 97);
			this.lblYMax.Name = "lblYMax";
			this.lblYMax.Size = new System.Drawing.Size(60, 18);
			this.lblYMax.TabIndex = 4;
			this.lblYMax.Text = "Maximum";
			// 
			// lblYMin
			// 
			this.lblYMin.Location = new System.Drawing.Point(122, 73);
			this.lblYMin.Name = "lblYMin";
			this.lblYMin.Size = new System.Drawing.Size(60, 18);
			this.lblYMin.TabIndex = 3;
			this.lblYMin.Text = "Minimum";
			// 
			// txtYStep
			// 
			this.txtYStep.Location = new System.Drawing.Point(186, 119);
			this.txtYStep.Name = "txtYStep";
			this.txtYStep.Size = new System.Drawing.Size(72, 20);
			this.txtYStep.TabIndex = 25;
			this.txtYStep.Text = "10";
			this.txtYStep.TextChanged += new System.EventHandler(this.YStep_Changed);
			// 
			// txtYMax
			// 
			this.txtYMax.Location = new System.Drawing.Point(186, 95);
			this.txtYMax.Name = "txtYMax";
			this.txtYMax.Size = new System.Drawing.Size(72, 20);
			this.txtYMax.TabIndex = 23;
			this.txtYMax.Text = "100";
			this.txtYMax.TextChanged += new System.EventHandler(this.txtYMax_TextChanged);
			// 
			// txtYMin
			// 
			this.txtYMin.Location = new System.Drawing.Point(186, 71);
			this.txtYMin.Name = "txtYMin";
			this.txtYMin.Size = new System.Drawing.Size(72, 20);
			this.txtYMin.TabIndex = 22;
			this.txtYMin.Text = "0";
			this.txtYMin.TextChanged += new System.EventHandler(this.txtYMin_TextChanged);
			// 
			// tabAnnotation
			// 
			this.tabAnnotation.Controls.Add(this.btnAddStrip);
			this.tabAnnotation.Controls.Add(this.btnAddThresh);
			this.tabAnnotation.Controls.Add(this.grpAnnotation);
			this.tabAnnotation.Controls.Add(this.lblAnnotation);
			this.tabAnnotation.Controls.Add(this.lstAnnotation);
			this.tabAnnotation.Controls.Add(this.btnRemoveAnnotation);
			this.tabAnnotation.Location = new System.Drawing.Point(4, 22);
			this.tabAnnotation.Name = "tabAnnotation";
			this.tabAnnotation.Size = new System.Drawing.Size(292, 323);
			this.tabAnnotation.TabIndex = 3;
			this.tabAnnotation.Text = "Reference Lines";
			// 
			// btnAddStrip
			// 
			this.btnAddStrip.Location = new System.Drawing.Point(102, 133);
			this.btnAddStrip.Name = "btnAddStrip";
			this.btnAddStrip.Size = new System.Drawing.Size(88, 22);
			this.btnAddStrip.TabIndex = 34;
			this.btnAddStrip.Text = "Add &Range";
			this.btnAddStrip.UseVisualStyleBackColor = true;
			this.btnAddStrip.Click += new System.EventHandler(this.btnAddStrip_Click);
			// 
			// btnAddThresh
			// 
			this.btnAddThresh.Location = new System.Drawing.Point(7, 133);
			this.btnAddThresh.Name = "btnAddThresh";
			this.btnAddThresh.Size = new System.Drawing.Size(88, 22);
			this.btnAddThresh.TabIndex = 33;
			this.btnAddThresh.Text = "Add &Line";
			this.btnAddThresh.UseVisualStyleBackColor = true;
			this.btnAddThresh.Click += new System.EventHandler(this.btnAddThresh_Click);
			// 
			// grpAnnotation
			// 
			this.grpAnnotation.Controls.Add(this.lblAnnotPos2);
			this.grpAnnotation.Controls.Add(this.cboAnnotPos2);
			this.grpAnnotation.Controls.Add(this.cboAnnotPos);
			this.grpAnnotation.Controls.Add(this.lblAnnotPos);
			this.grpAnnotation.Controls.Add(this.lblAnnotColor);
			this.grpAnnotation.Controls.Add(this.cboAnnotColor);
			this.grpAnnotation.Controls.Add(this.txtAnnotLabel);
			this.grpAnnotation.Controls.Add(this.lblAnnotLabel);
			this.grpAnnotation.Enabled = false;
			this.grpAnnotation.Location = new System.Drawing.Point(8, 164);
			this.grpAnnotation.Name = "grpAnnotation";
			this.grpAnnotation.Size = new System.Drawing.Size(272, 134);
			this.grpAnnotation.TabIndex = 11;
			this.grpAnnotation.TabStop = false;
			this.grpAnnotation.Text = "Line";
			// 
			// lblAnnotPos2
			// 
			this.lblAnnotPos2.AutoSize = true;
			this.lblAnnotPos2.Location = new System.Drawing.Point(8, 52);
			this.lblAnnotPos2.Name = "lblAnnotPos2";
			this.lblAnnotPos2.Size = new System.Drawing.Size(53, 13);
			this.lblAnnotPos2.TabIndex = 38;
			this.lblAnnotPos2.Text = "Position 2";
			// 
			// cboAnnotPos2
			// 
			this.cboAnnotPos2.ForceNumeric = false;
			this.cboAnnotPos2.FormattingEnabled = true;
			this.cboAnnotPos2.FormsManager = null;
			this.cboAnnotPos2.Location = new System.Drawing.Point(82, 48);
			this.cboAnnotPos2.Name = "cboAnnotPos2";
			this.cboAnnotPos2.Size = new System.Drawing.Size(184, 21);
			this.cboAnnotPos2.TabIndex = 37;
			this.cboAnnotPos2.SelectedIndexChanged += new System.EventHandler(this.cboAnnotPos2_SelectedIndexChanged);
			// 
			// cboAnnotPos
			// 
			this.cboAnnotPos.ForceNumeric = false;
			this.cboAnnotPos.FormattingEnabled = true;
			this.cboAnnotPos.FormsManager = null;
			this.cboAnnotPos.Location = new System.Drawing.Point(82, 20);
			this.cboAnnotPos.Name = "cboAnnotPos";
			this.cboAnnotPos.Size = new System.Drawing.Size(184, 21);
			this.cboAnnotPos.TabIndex = 36;
			this.cboAnnotPos.SelectedIndexChanged += new System.EventHandler(this.cboAnnotPos_SelectedIndexChanged);
			// 
			// lblAnnotPos
			// 
			this.lblAnnotPos.Location = new System.Drawing.Point(8, 24);
			this.lblAnnotPos.Name = "lblAnnotPos";
			this.lblAnnotPos.Size = new System.Drawing.Size(72, 18);
			this.lblAnnotPos.TabIndex = 11;
			this.lblAnnotPos.Text = "Position";
			// 
			// lblAnnotColor
			// 
			this.lblAnnotColor.Location = new System.Drawing.Point(8, 106);
			this.lblAnnotColor.Name = "lblAnnotColor";
			this.lblAnnotColor.Size = new System.Drawing.Size(72, 18);
			this.lblAnnotColor.TabIndex = 9;
			this.lblAnnotColor.Text = "Color";
			// 
			// cboAnnotColor
			// 
			this.cboAnnotColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboAnnotColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAnnotColor.ForeColor = System.Drawing.Color.Black;
			this.cboAnnotColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboAnnotColor.Location = new System.Drawing.Point(82, 104);
			this.cboAnnotColor.Name = "cboAnnotColor";
			this.cboAnnotColor.SelectedColor = System.Drawing.Color.White;
			this.cboAnnotColor.Size = new System.Drawing.Size(126, 21);
			this.cboAnnotColor.TabIndex = 35;
			this.cboAnnotColor.SelectedIndexChanged += new System.EventHandler(this.cboAnnotColor_SelectedIndexChanged);
			// 
			// txtAnnotLabel
			// 
			this.txtAnnotLabel.Location = new System.Drawing.Point(82, 76);
			this.txtAnnotLabel.Name = "txtAnnotLabel";
			this.txtAnnotLabel.Size = new System.Drawing.Size(184, 20);
			this.txtAnnotLabel.TabIndex = 34;
			this.txtAnnotLabel.TextChanged += new System.EventHandler(this.txtAnnotLabel_TextChanged);
			// 
			// lblAnnotLabel
			// 
			this.lblAnnotLabel.Location = new System.Drawing.Point(8, 78);
			this.lblAnnotLabel.Name = "lblAnnotLabel";
			this.lblAnnotLabel.Size = new System.Drawing.Size(72, 18);
			this.lblAnnotLabel.TabIndex = 0;
			this.lblAnnotLabel.Text = "Label";
			// 
			// lblAnnotation
			// 
			this.lblAnnotation.Location = new System.Drawing.Point(10, 6);
			this.lblAnnotation.Name = "lblAnnotation";
			this.lblAnnotation.Size = new System.Drawing.Size(142, 14);
			this.lblAnnotation.TabIndex = 5;
			this.lblAnnotation.Text = "Lines in Chart:";
			// 
			// lstAnnotation
			// 
			this.lstAnnotation.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colLineName,
            this.colLineType});
			this.lstAnnotation.FullRowSelect = true;
			this.lstAnnotation.GridLines = true;
			this.lstAnnotation.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstAnnotation.HideSelection = false;
			this.lstAnnotation.Location = new System.Drawing.Point(8, 22);
			this.lstAnnotation.MultiSelect = false;
			this.lstAnnotation.Name = "lstAnnotation";
			this.lstAnnotation.ShowItemToolTips = true;
			this.lstAnnotation.Size = new System.Drawing.Size(276, 101);
			this.lstAnnotation.TabIndex = 30;
			this.lstAnnotation.UseCompatibleStateImageBehavior = false;
			this.lstAnnotation.View = System.Windows.Forms.View.Details;
			this.lstAnnotation.SelectedIndexChanged += new System.EventHandler(this.lstAnnotation_SelectedIndexChanged);
			// 
			// colLineName
			// 
			this.colLineName.Text = "Name";
			this.colLineName.Width = 152;
			// 
			// colLineType
			// 
			this.colLineType.Text = "Type";
			this.colLineType.Width = 100;
			// 
			// btnRemoveAnnotation
			// 
			this.btnRemoveAnnotation.BackColor = System.Drawing.SystemColors.Control;
			this.btnRemoveAnnotation.Enabled = false;
			this.btnRemoveAnnotation.Location = new System.Drawing.Point(197, 133);
			this.btnRemoveAnnotation.Name = "btnRemoveAnnotation";
			this.btnRemoveAnnotation.Size = new System.Drawing.Size(88, 22);
			this.btnRemoveAnnotation.TabIndex = 32;
			this.btnRemoveAnnotation.Text = "&Remove";
			this.btnRemoveAnnotation.UseVisualStyleBackColor = false;
			this.btnRemoveAnnotation.Click += new System.EventHandler(this.btnRemoveAnnotation_Click);
			// 
			// tabTargets
			// 
			this.tabTargets.Controls.Add(this.chkAddErrorLine);
			this.tabTargets.Controls.Add(this.chkAddItemLine);
			this.tabTargets.Controls.Add(this.grpTargetLines);
			this.tabTargets.Controls.Add(this.lblTargetLines);
			this.tabTargets.Controls.Add(this.lstTargetLines);
			this.tabTargets.Location = new System.Drawing.Point(4, 22);
			this.tabTargets.Name = "tabTargets";
			this.tabTargets.Size = new System.Drawing.Size(292, 323);
			this.tabTargets.TabIndex = 4;
			this.tabTargets.Text = "Item Markers";
			// 
			// chkAddErrorLine
			// 
			this.chkAddErrorLine.AutoSize = true;
			this.chkAddErrorLine.Location = new System.Drawing.Point(8, 138);
			this.chkAddErrorLine.Name = "chkAddErrorLine";
			this.chkAddErrorLine.Size = new System.Drawing.Size(89, 17);
			this.chkAddErrorLine.TabIndex = 39;
			this.chkAddErrorLine.Text = "Add Error Bar";
			this.chkAddErrorLine.UseVisualStyleBackColor = true;
			this.chkAddErrorLine.CheckedChanged += new System.EventHandler(this.chkAddErrorLine_CheckedChanged);
			// 
			// chkAddItemLine
			// 
			this.chkAddItemLine.AutoSize = true;
			this.chkAddItemLine.Location = new System.Drawing.Point(8, 115);
			this.chkAddItemLine.Name = "chkAddItemLine";
			this.chkAddItemLine.Size = new System.Drawing.Size(91, 17);
			this.chkAddItemLine.TabIndex = 38;
			this.chkAddItemLine.Text = "Add Item Line";
			this.chkAddItemLine.UseVisualStyleBackColor = true;
			this.chkAddItemLine.CheckedChanged += new System.EventHandler(this.chkAddItemLine_CheckedChanged);
			// 
			// grpTargetLines
			// 
			this.grpTargetLines.Controls.Add(this.cboTargetPosition);
			this.grpTargetLines.Controls.Add(this.lblTargetPos);
			this.grpTargetLines.Controls.Add(this.lblTargetColor);
			this.grpTargetLines.Controls.Add(this.cboTargetColor);
			this.grpTargetLines.Enabled = false;
			this.grpTargetLines.Location = new System.Drawing.Point(8, 164);
			this.grpTargetLines.Name = "grpTargetLines";
			this.grpTargetLines.Size = new System.Drawing.Size(272, 78);
			this.grpTargetLines.TabIndex = 36;
			this.grpTargetLines.TabStop = false;
			this.grpTargetLines.Text = "Line";
			// 
			// cboTargetPosition
			// 
			this.cboTargetPosition.ForceNumeric = false;
			this.cboTargetPosition.FormattingEnabled = true;
			this.cboTargetPosition.FormsManager = null;
			this.cboTargetPosition.Location = new System.Drawing.Point(63, 21);
			this.cboTargetPosition.Name = "cboTargetPosition";
			this.cboTargetPosition.Size = new System.Drawing.Size(203, 21);
			this.cboTargetPosition.TabIndex = 36;
			this.cboTargetPosition.SelectedIndexChanged += new System.EventHandler(this.cboTargetPosition_SelectedIndexChanged);
			// 
			// lblTargetPos
			// 
			this.lblTargetPos.Location = new System.Drawing.Point(8, 24);
			this.lblTargetPos.Name = "lblTargetPos";
			this.lblTargetPos.Size = new System.Drawing.Size(72, 18);
			this.lblTargetPos.TabIndex = 11;
			this.lblTargetPos.Text = "Value";
			// 
			// lblTargetColor
			// 
			this.lblTargetColor.Location = new System.Drawing.Point(8, 48);
			this.lblTargetColor.Name = "lblTargetColor";
			this.lblTargetColor.Size = new System.Drawing.Size(72, 18);
			this.lblTargetColor.TabIndex = 9;
			this.lblTargetColor.Text = "Color";
			// 
			// cboTargetColor
			// 
			this.cboTargetColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cboTargetColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboTargetColor.ForeColor = System.Drawing.Color.Black;
			this.cboTargetColor.Items.AddRange(new object[] {
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "",
            "Custom..."});
			this.cboTargetColor.Location = new System.Drawing.Point(82, 46);
			this.cboTargetColor.Name = "cboTargetColor";
			this.cboTargetColor.SelectedColor = System.Drawing.Color.White;
			this.cboTargetColor.Size = new System.Drawing.Size(126, 21);
			this.cboTargetColor.TabIndex = 35;
			this.cboTargetColor.SelectedIndexChanged += new System.EventHandler(this.cboTargetColor_SelectedIndexChanged);
			// 
			// lblTargetLines
			// 
			this.lblTargetLines.Location = new System.Drawing.Point(10, 6);
			this.lblTargetLines.Name = "lblTargetLines";
			this.lblTargetLines.Size = new System.Drawing.Size(142, 14);
			this.lblTargetLines.TabIndex = 35;
			this.lblTargetLines.Text = "Items in Chart:";
			// 
			// lstTargetLines
			// 
			this.lstTargetLines.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colTargetItem,
            this.colTargetType});
			this.lstTargetLines.FullRowSelect = true;
			this.lstTargetLines.GridLines = true;
			this.lstTargetLines.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lstTargetLines.HideSelection = false;
			this.lstTargetLines.Location = new System.Drawing.Point(8, 22);
			this.lstTargetLines.MultiSelect = false;
			this.lstTargetLines.Name = "lstTargetLines";
			this.lstTargetLines.Size = new System.Drawing.Size(276, 77);
			this.lstTargetLines.TabIndex = 37;
			this.lstTargetLines.UseCompatibleStateImageBehavior = false;
			this.lstTargetLines.View = System.Windows.Forms.View.Details;
			this.lstTargetLines.SelectedIndexChanged += new System.EventHandler(this.lstTargetLines_SelectedIndexChanged);
			// 
			// colTargetItem
			// 
			this.colTargetItem.Text = "Name";
			this.colTargetItem.Width = 152;
			// 
			// colTargetType
			// 
			this.colTargetType.Text = "Marker Type";
			this.colTargetType.Width = 100;
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.Location = new System.Drawing.Point(490, 409);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(74, 24);
			this.btnOK.TabIndex = 100;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = false;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(572, 409);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(74, 24);
			this.btnCancel.TabIndex = 101;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// pctLogo
			// 
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(609, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 105;
			this.pctLogo.TabStop = false;
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(2, 4);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(606, 40);
			this.lblScreenTitle.TabIndex = 104;
			this.lblScreenTitle.Text = "New Chart in [Analysis Name]";
			this.lblScreenTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnHelp
			// 
			this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnHelp.Location = new System.Drawing.Point(6, 411);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(24, 22);
			this.btnHelp.TabIndex = 106;
			this.btnHelp.UseVisualStyleBackColor = false;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// ColumnHeader1
			// 
			this.ColumnHeader1.Text = "Name";
			this.ColumnHeader1.Width = 152;
			// 
			// ColumnHeader2
			// 
			this.ColumnHeader2.Text = "Type";
			this.ColumnHeader2.Width = 100;
			// 
			// DisplayTimer
			// 
			this.DisplayTimer.Tick += new System.EventHandler(this.DisplayTimer_Tick);
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(19, 261);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(48, 13);
			this.label1.TabIndex = 21;
			this.label1.Text = "Minimum";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(19, 286);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(51, 13);
			this.label2.TabIndex = 22;
			this.label2.Text = "Maximum";
			// 
			// EditChart
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(654, 439);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.Tabs);
			this.Controls.Add(this.grpPreview);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditChart";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Edit Chart";
			this.Tabs.ResumeLayout(false);
			this.tabGeneral.ResumeLayout(false);
			this.tabGeneral.PerformLayout();
			this.tabData.ResumeLayout(false);
			this.grpElement.ResumeLayout(false);
			this.grpElement.PerformLayout();
			this.pnlRange.ResumeLayout(false);
			this.pnlRange.PerformLayout();
			this.pnlAttributeSort.ResumeLayout(false);
			this.pnlAttributeSort.PerformLayout();
			this.tabAxes.ResumeLayout(false);
			this.grpXAxis.ResumeLayout(false);
			this.grpXAxis.PerformLayout();
			this.grpYAxis.ResumeLayout(false);
			this.grpYAxis.PerformLayout();
			this.tabAnnotation.ResumeLayout(false);
			this.grpAnnotation.ResumeLayout(false);
			this.grpAnnotation.PerformLayout();
			this.tabTargets.ResumeLayout(false);
			this.tabTargets.PerformLayout();
			this.grpTargetLines.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			this.ResumeLayout(false);

		}
	}
}
