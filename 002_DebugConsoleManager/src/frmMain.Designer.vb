<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
                If Not (m_TTT Is Nothing) Then
                    m_TTT.Dispose()
                End If
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tbMissPath As System.Windows.Forms.TextBox
    Friend WithEvents btnChooseMiss As System.Windows.Forms.Button
    Friend WithEvents lblChooseMiss As System.Windows.Forms.Label
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents btnUninstall As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents lbState As System.Windows.Forms.ListBox
    Friend WithEvents FBDlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblFenvotix As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.tbMissPath = New System.Windows.Forms.TextBox
        Me.btnChooseMiss = New System.Windows.Forms.Button
        Me.lblChooseMiss = New System.Windows.Forms.Label
        Me.btnCheck = New System.Windows.Forms.Button
        Me.btnInstall = New System.Windows.Forms.Button
        Me.btnUninstall = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lbState = New System.Windows.Forms.ListBox
        Me.lblState = New System.Windows.Forms.Label
        Me.FBDlg = New System.Windows.Forms.FolderBrowserDialog
        Me.lblFenvotix = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'tbMissPath
        '
        Me.tbMissPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbMissPath.Location = New System.Drawing.Point(8, 24)
        Me.tbMissPath.Name = "tbMissPath"
        Me.tbMissPath.Size = New System.Drawing.Size(344, 20)
        Me.tbMissPath.TabIndex = 0
        Me.tbMissPath.Text = ""
        '
        'btnChooseMiss
        '
        Me.btnChooseMiss.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChooseMiss.Location = New System.Drawing.Point(354, 24)
        Me.btnChooseMiss.Name = "btnChooseMiss"
        Me.btnChooseMiss.Size = New System.Drawing.Size(24, 20)
        Me.btnChooseMiss.TabIndex = 1
        Me.btnChooseMiss.Text = "..."
        '
        'lblChooseMiss
        '
        Me.lblChooseMiss.AutoSize = True
        Me.lblChooseMiss.Location = New System.Drawing.Point(8, 8)
        Me.lblChooseMiss.Name = "lblChooseMiss"
        Me.lblChooseMiss.Size = New System.Drawing.Size(38, 16)
        Me.lblChooseMiss.TabIndex = 2
        Me.lblChooseMiss.Text = "Label1"
        '
        'btnCheck
        '
        Me.btnCheck.Enabled = False
        Me.btnCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCheck.Location = New System.Drawing.Point(23, 56)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(96, 23)
        Me.btnCheck.TabIndex = 3
        Me.btnCheck.Text = "Check"
        '
        'btnInstall
        '
        Me.btnInstall.Enabled = False
        Me.btnInstall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInstall.Location = New System.Drawing.Point(118, 56)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(84, 23)
        Me.btnInstall.TabIndex = 4
        Me.btnInstall.Text = "Install"
        '
        'btnUninstall
        '
        Me.btnUninstall.Enabled = False
        Me.btnUninstall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUninstall.Location = New System.Drawing.Point(201, 56)
        Me.btnUninstall.Name = "btnUninstall"
        Me.btnUninstall.Size = New System.Drawing.Size(86, 23)
        Me.btnUninstall.TabIndex = 5
        Me.btnUninstall.Text = "Uninstall"
        '
        'btnClose
        '
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Location = New System.Drawing.Point(286, 56)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Close"
        '
        'lbState
        '
        Me.lbState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbState.ColumnWidth = 3000
        Me.lbState.Location = New System.Drawing.Point(8, 108)
        Me.lbState.Name = "lbState"
        Me.lbState.Size = New System.Drawing.Size(368, 158)
        Me.lbState.TabIndex = 7
        '
        'lblState
        '
        Me.lblState.Location = New System.Drawing.Point(8, 90)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(368, 16)
        Me.lblState.TabIndex = 8
        Me.lblState.Text = "State"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFenvotix
        '
        Me.lblFenvotix.AutoSize = True
        Me.lblFenvotix.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblFenvotix.Location = New System.Drawing.Point(55, 270)
        Me.lblFenvotix.Name = "lblFenvotix"
        Me.lblFenvotix.Size = New System.Drawing.Size(274, 16)
        Me.lblFenvotix.TabIndex = 9
        Me.lblFenvotix.Text = "Created for OFP community by Fenvotix (author@mail.example)"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(384, 285)
        Me.Controls.Add(Me.lblFenvotix)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.lbState)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnUninstall)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.btnCheck)
        Me.Controls.Add(Me.lblChooseMiss)
        Me.Controls.Add(Me.btnChooseMiss)
        Me.Controls.Add(Me.tbMissPath)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub

End Class
