<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlgMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.pgGeneral = New System.Windows.Forms.TabPage()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.grpSize = New System.Windows.Forms.GroupBox()
        Me.optSmall = New System.Windows.Forms.RadioButton()
        Me.optLarge = New System.Windows.Forms.RadioButton()
        Me.pgItems = New System.Windows.Forms.TabPage()
        Me.grdItems = New System.Windows.Forms.DataGridView()
        Me.colItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQuantity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.mnuMain.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.grpSize.SuspendLayout()
        Me.pgItems.SuspendLayout()
        CType(Me.grdItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(384, 24)
        Me.mnuMain.TabIndex = 0
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileOpen, Me.mnuFileSeparator, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Text = "&File"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Text = "&Open..."
        '
        'mnuFileSeparator
        '
        Me.mnuFileSeparator.Name = "mnuFileSeparator"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Text = "E&xit"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.pgGeneral)
        Me.tabMain.Controls.Add(Me.pgItems)
        Me.tabMain.Location = New System.Drawing.Point(12, 32)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(360, 190)
        Me.tabMain.TabIndex = 1
        '
        'pgGeneral
        '
        Me.pgGeneral.Controls.Add(Me.lblName)
        Me.pgGeneral.Controls.Add(Me.txtName)
        Me.pgGeneral.Controls.Add(Me.grpSize)
        Me.pgGeneral.Name = "pgGeneral"
        Me.pgGeneral.Text = "General"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 12)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(60, 20)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "&Name:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(72, 10)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(200, 20)
        Me.txtName.TabIndex = 1
        '
        'grpSize
        '
        Me.grpSize.Controls.Add(Me.optSmall)
        Me.grpSize.Controls.Add(Me.optLarge)
        Me.grpSize.Location = New System.Drawing.Point(8, 44)
        Me.grpSize.Name = "grpSize"
        Me.grpSize.Size = New System.Drawing.Size(200, 80)
        Me.grpSize.TabIndex = 2
        Me.grpSize.TabStop = False
        Me.grpSize.Text = "Size"
        '
        'optSmall
        '
        Me.optSmall.Checked = True
        Me.optSmall.Location = New System.Drawing.Point(12, 20)
        Me.optSmall.Name = "optSmall"
        Me.optSmall.Size = New System.Drawing.Size(100, 20)
        Me.optSmall.TabIndex = 0
        Me.optSmall.TabStop = True
        Me.optSmall.Text = "&Small"
        '
        'optLarge
        '
        Me.optLarge.Location = New System.Drawing.Point(12, 46)
        Me.optLarge.Name = "optLarge"
        Me.optLarge.Size = New System.Drawing.Size(100, 20)
        Me.optLarge.TabIndex = 1
        Me.optLarge.Text = "&Large"
        '
        'pgItems
        '
        Me.pgItems.Controls.Add(Me.grdItems)
        Me.pgItems.Name = "pgItems"
        Me.pgItems.Text = "Items"
        '
        'grdItems
        '
        Me.grdItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colItem, Me.colQuantity})
        Me.grdItems.Location = New System.Drawing.Point(8, 8)
        Me.grdItems.Name = "grdItems"
        Me.grdItems.Size = New System.Drawing.Size(336, 140)
        Me.grdItems.TabIndex = 0
        '
        'colItem
        '
        Me.colItem.HeaderText = "Item"
        Me.colItem.Name = "colItem"
        '
        'colQuantity
        '
        Me.colQuantity.HeaderText = "Quantity"
        Me.colQuantity.Name = "colQuantity"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(216, 232)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(297, 232)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'dlgMain
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 267)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "dlgMain"
        Me.Text = "Sample Application"
        Me.mnuMain.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.grpSize.ResumeLayout(False)
        Me.pgItems.ResumeLayout(False)
        CType(Me.grdItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents grpSize As System.Windows.Forms.GroupBox
    Friend WithEvents optSmall As System.Windows.Forms.RadioButton
    Friend WithEvents optLarge As System.Windows.Forms.RadioButton
    Friend WithEvents pgItems As System.Windows.Forms.TabPage
    Friend WithEvents grdItems As System.Windows.Forms.DataGridView
    Friend WithEvents colItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colQuantity As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
