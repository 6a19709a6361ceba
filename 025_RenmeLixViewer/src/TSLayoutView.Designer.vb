Partial Class TSLayoutView
    Inherits System.Windows.Forms.Form

    'Windows Form Designer generated code

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not TSEditor Is Nothing Then
                TSEditor.Dispose()
            End If
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents TSEditor As CVGraphEditorControl
    Friend WithEvents btnLayout As System.Windows.Forms.Button
    Friend WithEvents GraphMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuProperties As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExpand As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCollapse As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomTo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIn As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOut As System.Windows.Forms.MenuItem
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents mnuDependents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrecedents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnMagnifier As System.Windows.Forms.Button
    Friend WithEvents mnuValues As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cboZoom As System.Windows.Forms.ComboBox
    Friend WithEvents btnSelect As System.Windows.Forms.RadioButton
    Friend WithEvents btnHand As System.Windows.Forms.RadioButton
    Friend WithEvents btnOrganize As System.Windows.Forms.Button
    Friend WithEvents pnlLegend As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkLegend As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PictureBox10 As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnMarqueeZoom As System.Windows.Forms.RadioButton
    Friend WithEvents btnZoom As System.Windows.Forms.RadioButton
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblTopLine As System.Windows.Forms.Label
    Friend WithEvents pctLogo As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TSLayoutView))
        Me.btnLayout = New System.Windows.Forms.Button
        Me.TSEditor = New CVGraphEditorControl
        Me.GraphMenu = New System.Windows.Forms.ContextMenu
        Me.mnuZoomTo = New System.Windows.Forms.MenuItem
        Me.mnuIn = New System.Windows.Forms.MenuItem
        Me.mnuOut = New System.Windows.Forms.MenuItem
        Me.mnuSep1 = New System.Windows.Forms.MenuItem
        Me.mnuPrecedents = New System.Windows.Forms.MenuItem
        Me.mnuDependents = New System.Windows.Forms.MenuItem
        Me.mnuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuExpand = New System.Windows.Forms.MenuItem
        Me.mnuCollapse = New System.Windows.Forms.MenuItem
        Me.mnuSep3 = New System.Windows.Forms.MenuItem
        Me.mnuValues = New System.Windows.Forms.MenuItem
        Me.mnuProperties = New System.Windows.Forms.MenuItem
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnFind = New System.Windows.Forms.Button
        Me.btnMagnifier = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSelect = New System.Windows.Forms.RadioButton
        Me.btnMarqueeZoom = New System.Windows.Forms.RadioButton
        Me.btnHand = New System.Windows.Forms.RadioButton
        Me.btnOrganize = New System.Windows.Forms.Button
        Me.btnZoom = New System.Windows.Forms.RadioButton
        Me.cboZoom = New System.Windows.Forms.ComboBox
        Me.btnPrint = New System.Windows.Forms.Button
        Me.chkLegend = New System.Windows.Forms.CheckBox
        Me.pnlLegend = New System.Windows.Forms.Panel
        Me.PictureBox11 = New System.Windows.Forms.PictureBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.PictureBox10 = New System.Windows.Forms.PictureBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.PictureBox9 = New System.Windows.Forms.PictureBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.PictureBox8 = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblTopLine = New System.Windows.Forms.Label
        Me.pctLogo = New System.Windows.Forms.PictureBox
        Me.pnlLegend.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnLayout
        '
        Me.btnLayout.BackColor = System.Drawing.SystemColors.Control
        Me.btnLayout.Image = CType(resources.GetObject("btnLayout.Image"), System.Drawing.Image)
        Me.btnLayout.Location = New System.Drawing.Point(192, 2)
        Me.btnLayout.Name = "btnLayout"
        Me.btnLayout.Size = New System.Drawing.Size(28, 28)
        Me.btnLayout.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnLayout, "Show Entire Analysis")
        '
        'TSEditor
        '
        Me.TSEditor.Analysis = Nothing
        Me.TSEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TSEditor.catchAllKeys = False
        Me.TSEditor.disableWarningOnDelete = False
        Me.TSEditor.DisplayFlags = ecv_GraphDisplayFlags.None
        Me.TSEditor.enableKeyEventsDuringDrag = False
        Me.TSEditor.FilterCategory = ""
        Me.TSEditor.licenseErrorText = ""
        Me.TSEditor.Location = New System.Drawing.Point(0, 50)
        Me.TSEditor.Name = "TSEditor"
        Me.TSEditor.NodeViewMode = ecv_GraphNodeViewMode.Auto
        Me.TSEditor.ShowLegend = False
        Me.TSEditor.Size = New System.Drawing.Size(674, 448)
        Me.TSEditor.Smooth = True
        Me.TSEditor.SuspendUpdate = False
        Me.TSEditor.TabIndex = 2
        Me.TSEditor.ZoomPct = 1039.4431554524363
        '
        'GraphMenu
        '
        Me.GraphMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoomTo, Me.mnuIn, Me.mnuOut, Me.mnuSep1, Me.mnuPrecedents, Me.mnuDependents, Me.mnuSep2, Me.mnuExpand, Me.mnuCollapse, Me.mnuSep3, Me.mnuValues, Me.mnuProperties})
        '
        'mnuZoomTo
        '
        Me.mnuZoomTo.Index = 0
        Me.mnuZoomTo.Text = "View Connections"
        '
        'mnuIn
        '
        Me.mnuIn.Index = 1
        Me.mnuIn.Text = "Zoom In"
        '
        'mnuOut
        '
        Me.mnuOut.Index = 2
        Me.mnuOut.Text = "Zoom Out"
        '
        'mnuSep1
        '
        Me.mnuSep1.Index = 3
        Me.mnuSep1.Text = "-"
        '
        'mnuPrecedents
        '
        Me.mnuPrecedents.Index = 4
        Me.mnuPrecedents.Text = "Show All Inputs"
        '
        'mnuDependents
        '
        Me.mnuDependents.Index = 5
        Me.mnuDependents.Text = "Show All Dependents"
        '
        'mnuSep2
        '
        Me.mnuSep2.Index = 6
        Me.mnuSep2.Text = "-"
        '
        'mnuExpand
        '
        Me.mnuExpand.Index = 7
        Me.mnuExpand.Text = "Expand Layer"
        '
        'mnuCollapse
        '
        Me.mnuCollapse.Index = 8
        Me.mnuCollapse.Text = "Collapse Layer"
        '
        'mnuSep3
        '
        Me.mnuSep3.Index = 9
        Me.mnuSep3.Text = "-"
        '
        'mnuValues
        '
        Me.mnuValues.Index = 10
        Me.mnuValues.Text = "Current Values..."
        '
        'mnuProperties
        '
        Me.mnuProperties.Index = 11
        Me.mnuProperties.Text = "Properties..."
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.Location = New System.Drawing.Point(224, 2)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(28, 28)
        Me.btnRefresh.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.btnRefresh, "Refresh View")
        '
        'btnFind
        '
        Me.btnFind.BackColor = System.Drawing.SystemColors.Control
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.Location = New System.Drawing.Point(256, 2)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(28, 28)
        Me.btnFind.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.btnFind, "Find Analysis Component")
        '
        'btnMagnifier
        '
        Me.btnMagnifier.BackColor = System.Drawing.SystemColors.Control
        Me.btnMagnifier.Image = CType(resources.GetObject("btnMagnifier.Image"), System.Drawing.Image)
        Me.btnMagnifier.Location = New System.Drawing.Point(288, 2)
        Me.btnMagnifier.Name = "btnMagnifier"
        Me.btnMagnifier.Size = New System.Drawing.Size(28, 28)
        Me.btnMagnifier.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.btnMagnifier, "Magnifier")
        '
        'btnSelect
        '
        Me.btnSelect.Appearance = System.Windows.Forms.Appearance.Button
        Me.btnSelect.BackColor = System.Drawing.SystemColors.Control
        Me.btnSelect.Image = CType(resources.GetObject("btnSelect.Image"), System.Drawing.Image)
        Me.btnSelect.Location = New System.Drawing.Point(478, 2)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(28, 28)
        Me.btnSelect.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.btnSelect, "Select Tool")
        '
        'btnMarqueeZoom
        '
        Me.btnMarqueeZoom.Appearance = System.Windows.Forms.Appearance.Button
        Me.btnMarqueeZoom.BackColor = System.Drawing.SystemColors.Control
        Me.btnMarqueeZoom.Image = CType(resources.GetObject("btnMarqueeZoom.Image"), System.Drawing.Image)
        Me.btnMarqueeZoom.Location = New System.Drawing.Point(574, 2)
        Me.btnMarqueeZoom.Name = "btnMarqueeZoom"
        Me.btnMarqueeZoom.Size = New System.Drawing.Size(28, 28)
        Me.btnMarqueeZoom.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.btnMarqueeZoom, "Marquee Zoom Tool")
        '
        'btnHand
        '
        Me.btnHand.Appearance = System.Windows.Forms.Appearance.Button
        Me.btnHand.BackColor = System.Drawing.SystemColors.Control
        Me.btnHand.Image = CType(resources.GetObject("btnHand.Image"), System.Drawing.Image)
        Me.btnHand.Location = New System.Drawing.Point(510, 2)
        Me.btnHand.Name = "btnHand"
        Me.btnHand.Size = New System.Drawing.Size(28, 28)
        Me.btnHand.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.btnHand, "Pan Tool")
        '
        'btnOrganize
        '
        Me.btnOrganize.BackColor = System.Drawing.SystemColors.Control
        Me.btnOrganize.Image = CType(resources.GetObject("btnOrganize.Image"), System.Drawing.Image)
        Me.btnOrganize.Location = New System.Drawing.Point(34, 2)
        Me.btnOrganize.Name = "btnOrganize"
        Me.btnOrganize.Size = New System.Drawing.Size(28, 28)
        Me.btnOrganize.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.btnOrganize, "Organize Diagram")
        '
        'btnZoom
        '
        Me.btnZoom.Appearance = System.Windows.Forms.Appearance.Button
        Me.btnZoom.BackColor = System.Drawing.SystemColors.Control
        Me.btnZoom.Image = CType(resources.GetObject("btnZoom.Image"), System.Drawing.Image)
        Me.btnZoom.Location = New System.Drawing.Point(542, 2)
        Me.btnZoom.Name = "btnZoom"
        Me.btnZoom.Size = New System.Drawing.Size(28, 28)
        Me.btnZoom.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.btnZoom, "Interactive Zoom Tool")
        '
        'cboZoom
        '
        Me.cboZoom.Items.AddRange(New Object() {"25%", "50%", "75%", "100%", "200%", "300%", "400%", "500%", "Fit To Window"})
        Me.cboZoom.Location = New System.Drawing.Point(350, 6)
        Me.cboZoom.MaxDropDownItems = 10
        Me.cboZoom.Name = "cboZoom"
        Me.cboZoom.Size = New System.Drawing.Size(121, 21)
        Me.cboZoom.TabIndex = 16
        Me.cboZoom.Text = "100%"
        Me.ToolTip1.SetToolTip(Me.cboZoom, "Zoom Level")
        '
        'btnPrint
        '
        Me.btnPrint.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrint.Image = CType(resources.GetObject("btnPrint.Image"), System.Drawing.Image)
        Me.btnPrint.Location = New System.Drawing.Point(130, 2)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(28, 28)
        Me.btnPrint.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.btnPrint, "Print Diagram")
        '
        'chkLegend
        '
        Me.chkLegend.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkLegend.BackColor = System.Drawing.SystemColors.Control
        Me.chkLegend.Image = CType(resources.GetObject("chkLegend.Image"), System.Drawing.Image)
        Me.chkLegend.Location = New System.Drawing.Point(2, 2)
        Me.chkLegend.Name = "chkLegend"
        Me.chkLegend.Size = New System.Drawing.Size(28, 28)
        Me.chkLegend.TabIndex = 24
        Me.ToolTip1.SetToolTip(Me.chkLegend, "Show Legend")
        '
        'pnlLegend
        '
        Me.pnlLegend.BackColor = System.Drawing.Color.White
        Me.pnlLegend.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLegend.Controls.Add(Me.PictureBox11)
        Me.pnlLegend.Controls.Add(Me.Label11)
        Me.pnlLegend.Controls.Add(Me.PictureBox10)
        Me.pnlLegend.Controls.Add(Me.Label10)
        Me.pnlLegend.Controls.Add(Me.PictureBox9)
        Me.pnlLegend.Controls.Add(Me.Label9)
        Me.pnlLegend.Controls.Add(Me.PictureBox8)
        Me.pnlLegend.Controls.Add(Me.Label8)
        Me.pnlLegend.Controls.Add(Me.PictureBox7)
        Me.pnlLegend.Controls.Add(Me.Label7)
        Me.pnlLegend.Controls.Add(Me.PictureBox6)
        Me.pnlLegend.Controls.Add(Me.Label6)
        Me.pnlLegend.Controls.Add(Me.PictureBox5)
        Me.pnlLegend.Controls.Add(Me.Label5)
        Me.pnlLegend.Controls.Add(Me.PictureBox4)
        Me.pnlLegend.Controls.Add(Me.Label4)
        Me.pnlLegend.Controls.Add(Me.PictureBox3)
        Me.pnlLegend.Controls.Add(Me.Label3)
        Me.pnlLegend.Controls.Add(Me.Label2)
        Me.pnlLegend.Controls.Add(Me.PictureBox2)
        Me.pnlLegend.Controls.Add(Me.PictureBox1)
        Me.pnlLegend.Controls.Add(Me.Label1)
        Me.pnlLegend.Location = New System.Drawing.Point(0, 50)
        Me.pnlLegend.Name = "pnlLegend"
        Me.pnlLegend.Size = New System.Drawing.Size(144, 400)
        Me.pnlLegend.TabIndex = 23
        Me.pnlLegend.Visible = False
        '
        'PictureBox11
        '
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(4, 364)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox11.TabIndex = 21
        Me.PictureBox11.TabStop = False
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(40, 364)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 32)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Chart Links"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(20, 328)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(16, 32)
        Me.PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox10.TabIndex = 19
        Me.PictureBox10.TabStop = False
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(40, 328)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 32)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Formula Links"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox9
        '
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(20, 292)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(16, 32)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox9.TabIndex = 17
        Me.PictureBox9.TabStop = False
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(40, 292)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 32)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Attribute-Layer Links"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(4, 256)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox8.TabIndex = 15
        Me.PictureBox8.TabStop = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(40, 256)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 32)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Alert"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(4, 220)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox7.TabIndex = 13
        Me.PictureBox7.TabStop = False
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(40, 220)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 32)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Chart"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(4, 184)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox6.TabIndex = 11
        Me.PictureBox6.TabStop = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(40, 184)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 32)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Indicator"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(4, 148)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 9
        Me.PictureBox5.TabStop = False
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(40, 148)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 32)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Assumption"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(4, 112)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 7
        Me.PictureBox4.TabStop = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(40, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 32)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Dynamic Attribute"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(4, 76)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 5
        Me.PictureBox3.TabStop = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(40, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 32)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Attribute"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(40, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 32)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Dynamic Layer"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(4, 40)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(4, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(40, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Reference Layer"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(2, 32)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(600, 16)
        Me.lblInstructions.TabIndex = 30
        Me.lblInstructions.Text = "Right-click on an icon for more options"
        '
        'lblTopLine
        '
        Me.lblTopLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTopLine.BackColor = System.Drawing.Color.Black
        Me.lblTopLine.Location = New System.Drawing.Point(0, 50)
        Me.lblTopLine.Name = "lblTopLine"
        Me.lblTopLine.Size = New System.Drawing.Size(674, 1)
        Me.lblTopLine.TabIndex = 31
        '
        'pctLogo
        '
        Me.pctLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pctLogo.Image = CType(resources.GetObject("pctLogo.Image"), System.Drawing.Image)
        Me.pctLogo.Location = New System.Drawing.Point(629, 0)
        Me.pctLogo.Name = "pctLogo"
        Me.pctLogo.Size = New System.Drawing.Size(45, 45)
        Me.pctLogo.TabIndex = 34
        Me.pctLogo.TabStop = False
        '
        'TSLayoutView
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(674, 498)
        Me.Controls.Add(Me.pctLogo)
        Me.Controls.Add(Me.lblTopLine)
        Me.Controls.Add(Me.btnZoom)
        Me.Controls.Add(Me.pnlLegend)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.chkLegend)
        Me.Controls.Add(Me.btnOrganize)
        Me.Controls.Add(Me.btnHand)
        Me.Controls.Add(Me.btnMarqueeZoom)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.cboZoom)
        Me.Controls.Add(Me.btnMagnifier)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.TSEditor)
        Me.Controls.Add(Me.btnLayout)
        Me.Controls.Add(Me.lblInstructions)
        Me.Name = "TSLayoutView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Analysis Diagram"
        Me.pnlLegend.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
