Imports RenmeLix.Analysis
Imports RenmeLix.Utility

Namespace RenmeLix.AnalysisUI
Partial Public Class ShowValues
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstValues As System.Windows.Forms.ListView
    Friend WithEvents lblScreenTitle As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ShowValues))
		Me.btnClose = New System.Windows.Forms.Button
		Me.lstValues = New System.Windows.Forms.ListView
		Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
		Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
		Me.lblScreenTitle = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'btnClose
		'
		Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnClose.Location = New System.Drawing.Point(109, 204)
		Me.btnClose.Name = "btnClose"
		Me.btnClose.TabIndex = 0
		Me.btnClose.Text = "Close"
		'
		'lstValues
		'
		Me.lstValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstValues.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
		Me.lstValues.FullRowSelect = True
		Me.lstValues.GridLines = True
		Me.lstValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
		Me.lstValues.LabelWrap = False
		Me.lstValues.Location = New System.Drawing.Point(4, 52)
		Me.lstValues.MultiSelect = False
		Me.lstValues.Name = "lstValues"
		Me.lstValues.Size = New System.Drawing.Size(286, 148)
		Me.lstValues.TabIndex = 1
		Me.lstValues.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader1
		'
		Me.ColumnHeader1.Text = "Scenario"
		Me.ColumnHeader1.Width = 125
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Text = "Value"
		Me.ColumnHeader2.Width = 138
		'
		'lblScreenTitle
		'
		Me.lblScreenTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblScreenTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblScreenTitle.ForeColor = System.Drawing.Color.Gray
		Me.lblScreenTitle.Location = New System.Drawing.Point(4, 4)
		Me.lblScreenTitle.Name = "lblScreenTitle"
		Me.lblScreenTitle.Size = New System.Drawing.Size(288, 48)
		Me.lblScreenTitle.TabIndex = 107
		Me.lblScreenTitle.Text = "Current Values for Assumption 'New Assumption'"
		'
		'ShowValues
		'
		Me.AcceptButton = Me.btnClose
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btnClose
		Me.ClientSize = New System.Drawing.Size(294, 232)
		Me.Controls.Add(Me.lblScreenTitle)
		Me.Controls.Add(Me.lstValues)
		Me.Controls.Add(Me.btnClose)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ShowValues"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.ResumeLayout(False)

	End Sub

End Class

End Namespace
