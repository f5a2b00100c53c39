Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents btnAction As System.Windows.Forms.Button
    Friend WithEvents btnSelDir As System.Windows.Forms.Button
    Friend WithEvents btnSelPBO As System.Windows.Forms.Button
    Friend WithEvents btnInterrupt As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents mnuc As System.Windows.Forms.ContextMenu
    Friend WithEvents mnucCheckAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnucUncheckAll As System.Windows.Forms.MenuItem
    Friend WithEvents tvw As System.Windows.Forms.TreeView
    Friend WithEvents OFDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents grpLastAction As System.Windows.Forms.GroupBox
    Friend WithEvents lblLastAction As System.Windows.Forms.Label
    Friend WithEvents chkLogfile As System.Windows.Forms.CheckBox
    Friend WithEvents FBDlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkDecodeBins As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.btnAction = New System.Windows.Forms.Button
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.lblProgress = New System.Windows.Forms.Label
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.tvw = New System.Windows.Forms.TreeView
        Me.mnuc = New System.Windows.Forms.ContextMenu
        Me.mnucCheckAll = New System.Windows.Forms.MenuItem
        Me.mnucUncheckAll = New System.Windows.Forms.MenuItem
        Me.btnSelDir = New System.Windows.Forms.Button
        Me.btnSelPBO = New System.Windows.Forms.Button
        Me.btnInterrupt = New System.Windows.Forms.Button
        Me.OFDlg = New System.Windows.Forms.OpenFileDialog
        Me.btnExit = New System.Windows.Forms.Button
        Me.grpLastAction = New System.Windows.Forms.GroupBox
        Me.lblLastAction = New System.Windows.Forms.Label
        Me.chkLogfile = New System.Windows.Forms.CheckBox
        Me.FBDlg = New System.Windows.Forms.FolderBrowserDialog
        Me.chkDecodeBins = New System.Windows.Forms.CheckBox
        Me.pnlBottom.SuspendLayout()
        Me.grpLastAction.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAction
        '
        Me.btnAction.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAction.Location = New System.Drawing.Point(200, 46)
        Me.btnAction.Name = "btnAction"
        Me.btnAction.Size = New System.Drawing.Size(152, 24)
        Me.btnAction.TabIndex = 2
        Me.btnAction.Text = "Action"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.lblProgress)
        Me.pnlBottom.Controls.Add(Me.PB)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 245)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(352, 40)
        Me.pnlBottom.TabIndex = 3
        '
        'lblProgress
        '
        Me.lblProgress.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblProgress.Location = New System.Drawing.Point(0, 0)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(352, 16)
        Me.lblProgress.TabIndex = 3
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PB
        '
        Me.PB.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PB.Location = New System.Drawing.Point(0, 17)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(352, 23)
        Me.PB.TabIndex = 2
        '
        'tvw
        '
        Me.tvw.BackColor = System.Drawing.Color.LightCyan
        Me.tvw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvw.CheckBoxes = True
        Me.tvw.ContextMenu = Me.mnuc
        Me.tvw.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvw.ImageIndex = -1
        Me.tvw.Location = New System.Drawing.Point(0, 0)
        Me.tvw.Name = "tvw"
        Me.tvw.SelectedImageIndex = -1
        Me.tvw.ShowRootLines = False
        Me.tvw.Size = New System.Drawing.Size(192, 245)
        Me.tvw.TabIndex = 4
        '
        'mnuc
        '
        Me.mnuc.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnucCheckAll, Me.mnucUncheckAll})
        '
        'mnucCheckAll
        '
        Me.mnucCheckAll.Index = 0
        Me.mnucCheckAll.Text = "Check &all"
        '
        'mnucUncheckAll
        '
        Me.mnucUncheckAll.Index = 1
        Me.mnucUncheckAll.Text = "&Uncheck all"
        '
        'btnSelDir
        '
        Me.btnSelDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelDir.Location = New System.Drawing.Point(200, 23)
        Me.btnSelDir.Name = "btnSelDir"
        Me.btnSelDir.Size = New System.Drawing.Size(152, 24)
        Me.btnSelDir.TabIndex = 5
        Me.btnSelDir.Text = "Select mission to compress"
        '
        'btnSelPBO
        '
        Me.btnSelPBO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelPBO.Location = New System.Drawing.Point(200, 0)
        Me.btnSelPBO.Name = "btnSelPBO"
        Me.btnSelPBO.Size = New System.Drawing.Size(152, 24)
        Me.btnSelPBO.TabIndex = 6
        Me.btnSelPBO.Text = "Select PBO to decompress"
        '
        'btnInterrupt
        '
        Me.btnInterrupt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInterrupt.Location = New System.Drawing.Point(200, 216)
        Me.btnInterrupt.Name = "btnInterrupt"
        Me.btnInterrupt.Size = New System.Drawing.Size(152, 24)
        Me.btnInterrupt.TabIndex = 7
        Me.btnInterrupt.Text = "Interrupt"
        '
        'OFDlg
        '
        Me.OFDlg.DefaultExt = "pbo"
        Me.OFDlg.Filter = "PBO Files (*.pbo)|*.pbo"
        '
        'btnExit
        '
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Location = New System.Drawing.Point(200, 69)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(152, 24)
        Me.btnExit.TabIndex = 8
        Me.btnExit.Text = "E&xit"
        '
        'grpLastAction
        '
        Me.grpLastAction.Controls.Add(Me.lblLastAction)
        Me.grpLastAction.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.grpLastAction.Location = New System.Drawing.Point(200, 144)
        Me.grpLastAction.Name = "grpLastAction"
        Me.grpLastAction.Size = New System.Drawing.Size(152, 65)
        Me.grpLastAction.TabIndex = 9
        Me.grpLastAction.TabStop = False
        Me.grpLastAction.Text = "Last action result"
        '
        'lblLastAction
        '
        Me.lblLastAction.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLastAction.Location = New System.Drawing.Point(8, 16)
        Me.lblLastAction.Name = "lblLastAction"
        Me.lblLastAction.Size = New System.Drawing.Size(140, 46)
        Me.lblLastAction.TabIndex = 0
        '
        'chkLogfile
        '
        Me.chkLogfile.Checked = True
        Me.chkLogfile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLogfile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkLogfile.Location = New System.Drawing.Point(200, 100)
        Me.chkLogfile.Name = "chkLogfile"
        Me.chkLogfile.Size = New System.Drawing.Size(144, 16)
        Me.chkLogfile.TabIndex = 10
        Me.chkLogfile.Text = "Create log file"
        '
        'FBDlg
        '
        Me.FBDlg.Description = "Select a mission folder which should be packed"
        Me.FBDlg.ShowNewFolderButton = False
        '
        'chkDecodeBins
        '
        Me.chkDecodeBins.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDecodeBins.Location = New System.Drawing.Point(200, 120)
        Me.chkDecodeBins.Name = "chkDecodeBins"
        Me.chkDecodeBins.Size = New System.Drawing.Size(144, 16)
        Me.chkDecodeBins.TabIndex = 11
        Me.chkDecodeBins.Text = "Decode BINary files"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(352, 285)
        Me.Controls.Add(Me.chkDecodeBins)
        Me.Controls.Add(Me.chkLogfile)
        Me.Controls.Add(Me.grpLastAction)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnInterrupt)
        Me.Controls.Add(Me.btnSelPBO)
        Me.Controls.Add(Me.btnSelDir)
        Me.Controls.Add(Me.tvw)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.btnAction)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " PBOManager"
        Me.pnlBottom.ResumeLayout(False)
        Me.grpLastAction.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
