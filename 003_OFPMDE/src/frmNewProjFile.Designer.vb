Partial Public Class frmNewProjFile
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents TVW As System.Windows.Forms.TreeView
    Friend WithEvents cbProjs As System.Windows.Forms.ComboBox
    Friend WithEvents lblProjs As System.Windows.Forms.Label
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents cbFiles As System.Windows.Forms.ComboBox
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    Friend WithEvents tbFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnCreateFile As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents ilTVW As System.Windows.Forms.ImageList
    Friend WithEvents StatBar As System.Windows.Forms.StatusBar
    Friend WithEvents StatBarPane As System.Windows.Forms.StatusBarPanel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmNewProjFile))
        Me.TVW = New System.Windows.Forms.TreeView()
        Me.ilTVW = New System.Windows.Forms.ImageList(Me.components)
        Me.cbProjs = New System.Windows.Forms.ComboBox()
        Me.lblProjs = New System.Windows.Forms.Label()
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.cbFiles = New System.Windows.Forms.ComboBox()
        Me.lblFileName = New System.Windows.Forms.Label()
        Me.tbFileName = New System.Windows.Forms.TextBox()
        Me.btnCreateFile = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.StatBar = New System.Windows.Forms.StatusBar()
        Me.StatBarPane = New System.Windows.Forms.StatusBarPanel()
        CType(Me.StatBarPane, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TVW
        '
        Me.TVW.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TVW.BackColor = System.Drawing.Color.Ivory
        Me.TVW.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TVW.ImageList = Me.ilTVW
        Me.TVW.Location = New System.Drawing.Point(0, 0)
        Me.TVW.Name = "TVW"
        Me.TVW.ShowRootLines = False
        Me.TVW.Size = New System.Drawing.Size(160, 184)
        Me.TVW.TabIndex = 0
        '
        'ilTVW
        '
        Me.ilTVW.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilTVW.ImageStream = CType(resources.GetObject("ilTVW.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTVW.TransparentColor = System.Drawing.Color.Transparent
        '
        'cbProjs
        '
        Me.cbProjs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProjs.IntegralHeight = False
        Me.cbProjs.Location = New System.Drawing.Point(168, 20)
        Me.cbProjs.Name = "cbProjs"
        Me.cbProjs.Size = New System.Drawing.Size(224, 21)
        Me.cbProjs.TabIndex = 1
        '
        'lblProjs
        '
        Me.lblProjs.Location = New System.Drawing.Point(166, 2)
        Me.lblProjs.Name = "lblProjs"
        Me.lblProjs.Size = New System.Drawing.Size(236, 16)
        Me.lblProjs.TabIndex = 2
        Me.lblProjs.Text = "Select project"
        '
        'lblFiles
        '
        Me.lblFiles.Location = New System.Drawing.Point(168, 56)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(216, 16)
        Me.lblFiles.TabIndex = 3
        Me.lblFiles.Text = "Select file to create"
        '
        'cbFiles
        '
        Me.cbFiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFiles.Location = New System.Drawing.Point(168, 75)
        Me.cbFiles.Name = "cbFiles"
        Me.cbFiles.Size = New System.Drawing.Size(224, 21)
        Me.cbFiles.TabIndex = 4
        '
        'lblFileName
        '
        Me.lblFileName.Location = New System.Drawing.Point(168, 112)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(216, 16)
        Me.lblFileName.TabIndex = 5
        Me.lblFileName.Text = "Enter the new file name"
        '
        'tbFileName
        '
        Me.tbFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbFileName.Location = New System.Drawing.Point(168, 131)
        Me.tbFileName.Name = "tbFileName"
        Me.tbFileName.Size = New System.Drawing.Size(220, 20)
        Me.tbFileName.TabIndex = 6
        Me.tbFileName.Text = ""
        '
        'btnCreateFile
        '
        Me.btnCreateFile.Enabled = False
        Me.btnCreateFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCreateFile.Location = New System.Drawing.Point(199, 160)
        Me.btnCreateFile.Name = "btnCreateFile"
        Me.btnCreateFile.Size = New System.Drawing.Size(96, 24)
        Me.btnCreateFile.TabIndex = 7
        Me.btnCreateFile.Text = "&Create file"
        '
        'btnExit
        '
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Location = New System.Drawing.Point(294, 160)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(64, 24)
        Me.btnExit.TabIndex = 8
        Me.btnExit.Text = "E&xit"
        '
        'StatBar
        '
        Me.StatBar.Location = New System.Drawing.Point(0, 186)
        Me.StatBar.Name = "StatBar"
        Me.StatBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatBarPane})
        Me.StatBar.ShowPanels = True
        Me.StatBar.Size = New System.Drawing.Size(398, 16)
        Me.StatBar.SizingGrip = False
        Me.StatBar.TabIndex = 9
        '
        'StatBarPane
        '
        Me.StatBarPane.Width = 398
        '
        'frmNewProjFile
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(398, 202)
        Me.Controls.Add(Me.StatBar)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnCreateFile)
        Me.Controls.Add(Me.tbFileName)
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.cbFiles)
        Me.Controls.Add(Me.lblFiles)
        Me.Controls.Add(Me.lblProjs)
        Me.Controls.Add(Me.cbProjs)
        Me.Controls.Add(Me.TVW)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewProjFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create new file in project"
        CType(Me.StatBarPane, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
