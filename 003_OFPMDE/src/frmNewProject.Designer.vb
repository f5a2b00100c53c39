Partial Class frmNewProject
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
                If Not m_TTT Is Nothing Then m_TTT.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Desert Island", "Intro"}, -1)
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Everon", "Eden"}, -1)
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Kolgujev", "Cain"}, -1)
        Dim ListViewItem12 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Malden", "Abel"}, -1)
        Dim ListViewItem13 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Nogova", "Noe"}, -1)
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("music", 0)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("sounds", 0)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("init.sqs", 1)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("initIntro.sqs", 1)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("description.ext", 2)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("stringtable.csv", 3)
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("readme.txt", 4)
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmNewProject))
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnClose1 = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnCreate = New System.Windows.Forms.Button
        Me.lblConfirmNote = New System.Windows.Forms.Label
        Me.lblProjItems = New System.Windows.Forms.Label
        Me.lblDestination1 = New System.Windows.Forms.Label
        Me.lblIsland1 = New System.Windows.Forms.Label
        Me.lblMissionName1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.tbMissionName = New System.Windows.Forms.TextBox
        Me.lblMissionName = New System.Windows.Forms.Label
        Me.tbIslanExt = New System.Windows.Forms.TextBox
        Me.lblIslandNote = New System.Windows.Forms.Label
        Me.lblIsland = New System.Windows.Forms.Label
        Me.lvwIslands = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chIslandExt = New System.Windows.Forms.ColumnHeader
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnSelDir = New System.Windows.Forms.Button
        Me.tbDestination = New System.Windows.Forms.TextBox
        Me.lblDestination = New System.Windows.Forms.Label
        Me.lvwMissItems = New System.Windows.Forms.ListView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lvwMissItems)
        Me.Panel2.Controls.Add(Me.btnClose1)
        Me.Panel2.Controls.Add(Me.btnBack)
        Me.Panel2.Controls.Add(Me.btnCreate)
        Me.Panel2.Controls.Add(Me.lblConfirmNote)
        Me.Panel2.Controls.Add(Me.lblProjItems)
        Me.Panel2.Controls.Add(Me.lblDestination1)
        Me.Panel2.Controls.Add(Me.lblIsland1)
        Me.Panel2.Controls.Add(Me.lblMissionName1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(314, 311)
        Me.Panel2.TabIndex = 0
        '
        'btnClose1
        '
        Me.btnClose1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose1.Location = New System.Drawing.Point(200, 277)
        Me.btnClose1.Name = "btnClose1"
        Me.btnClose1.TabIndex = 8
        Me.btnClose1.Text = "Close"
        '
        'btnBack
        '
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBack.Location = New System.Drawing.Point(128, 277)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.TabIndex = 7
        Me.btnBack.Text = "Back"
        '
        'btnCreate
        '
        Me.btnCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCreate.Location = New System.Drawing.Point(41, 277)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(88, 23)
        Me.btnCreate.TabIndex = 6
        Me.btnCreate.Text = "Create project"
        '
        'lblConfirmNote
        '
        Me.lblConfirmNote.Location = New System.Drawing.Point(9, 216)
        Me.lblConfirmNote.Name = "lblConfirmNote"
        Me.lblConfirmNote.Size = New System.Drawing.Size(295, 48)
        Me.lblConfirmNote.TabIndex = 5
        Me.lblConfirmNote.Text = "Note"
        Me.lblConfirmNote.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblProjItems
        '
        Me.lblProjItems.AutoSize = True
        Me.lblProjItems.Location = New System.Drawing.Point(8, 80)
        Me.lblProjItems.Name = "lblProjItems"
        Me.lblProjItems.Size = New System.Drawing.Size(38, 16)
        Me.lblProjItems.TabIndex = 3
        Me.lblProjItems.Text = "Label4"
        '
        'lblDestination1
        '
        Me.lblDestination1.Location = New System.Drawing.Point(8, 56)
        Me.lblDestination1.Name = "lblDestination1"
        Me.lblDestination1.Size = New System.Drawing.Size(296, 14)
        Me.lblDestination1.TabIndex = 2
        Me.lblDestination1.Text = "Label3"
        '
        'lblIsland1
        '
        Me.lblIsland1.AutoSize = True
        Me.lblIsland1.Location = New System.Drawing.Point(8, 32)
        Me.lblIsland1.Name = "lblIsland1"
        Me.lblIsland1.Size = New System.Drawing.Size(38, 16)
        Me.lblIsland1.TabIndex = 1
        Me.lblIsland1.Text = "Label2"
        '
        'lblMissionName1
        '
        Me.lblMissionName1.AutoSize = True
        Me.lblMissionName1.Location = New System.Drawing.Point(8, 8)
        Me.lblMissionName1.Name = "lblMissionName1"
        Me.lblMissionName1.Size = New System.Drawing.Size(38, 16)
        Me.lblMissionName1.TabIndex = 0
        Me.lblMissionName1.Text = "Label1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tbMissionName)
        Me.Panel1.Controls.Add(Me.lblMissionName)
        Me.Panel1.Controls.Add(Me.tbIslanExt)
        Me.Panel1.Controls.Add(Me.lblIslandNote)
        Me.Panel1.Controls.Add(Me.lblIsland)
        Me.Panel1.Controls.Add(Me.lvwIslands)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnContinue)
        Me.Panel1.Controls.Add(Me.btnSelDir)
        Me.Panel1.Controls.Add(Me.tbDestination)
        Me.Panel1.Controls.Add(Me.lblDestination)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(314, 311)
        Me.Panel1.TabIndex = 1
        '
        'tbMissionName
        '
        Me.tbMissionName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbMissionName.Location = New System.Drawing.Point(8, 251)
        Me.tbMissionName.Name = "tbMissionName"
        Me.tbMissionName.Size = New System.Drawing.Size(296, 20)
        Me.tbMissionName.TabIndex = 15
        Me.tbMissionName.Text = ""
        '
        'lblMissionName
        '
        Me.lblMissionName.AutoSize = True
        Me.lblMissionName.Location = New System.Drawing.Point(10, 233)
        Me.lblMissionName.Name = "lblMissionName"
        Me.lblMissionName.Size = New System.Drawing.Size(76, 16)
        Me.lblMissionName.TabIndex = 14
        Me.lblMissionName.Text = "Mission Name"
        '
        'tbIslanExt
        '
        Me.tbIslanExt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbIslanExt.Location = New System.Drawing.Point(8, 201)
        Me.tbIslanExt.Name = "tbIslanExt"
        Me.tbIslanExt.Size = New System.Drawing.Size(296, 20)
        Me.tbIslanExt.TabIndex = 13
        Me.tbIslanExt.Text = ""
        '
        'lblIslandNote
        '
        Me.lblIslandNote.Location = New System.Drawing.Point(12, 169)
        Me.lblIslandNote.Name = "lblIslandNote"
        Me.lblIslandNote.Size = New System.Drawing.Size(292, 32)
        Me.lblIslandNote.TabIndex = 12
        Me.lblIslandNote.Text = "Island Note"
        '
        'lblIsland
        '
        Me.lblIsland.AutoSize = True
        Me.lblIsland.Location = New System.Drawing.Point(8, 56)
        Me.lblIsland.Name = "lblIsland"
        Me.lblIsland.Size = New System.Drawing.Size(69, 16)
        Me.lblIsland.TabIndex = 11
        Me.lblIsland.Text = "Select Island"
        '
        'lvwIslands
        '
        Me.lvwIslands.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwIslands.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chIslandExt})
        Me.lvwIslands.FullRowSelect = True
        Me.lvwIslands.GridLines = True
        Me.lvwIslands.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwIslands.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem9, ListViewItem10, ListViewItem11, ListViewItem12, ListViewItem13})
        Me.lvwIslands.Location = New System.Drawing.Point(8, 72)
        Me.lvwIslands.MultiSelect = False
        Me.lvwIslands.Name = "lvwIslands"
        Me.lvwIslands.Size = New System.Drawing.Size(296, 90)
        Me.lvwIslands.TabIndex = 10
        Me.lvwIslands.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name of island"
        Me.chName.Width = 196
        '
        'chIslandExt
        '
        Me.chIslandExt.Text = "Island extension"
        Me.chIslandExt.Width = 100
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Location = New System.Drawing.Point(163, 280)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 24)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "Close"
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnContinue.Enabled = False
        Me.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnContinue.Location = New System.Drawing.Point(76, 280)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(88, 24)
        Me.btnContinue.TabIndex = 8
        Me.btnContinue.Text = "Continue"
        '
        'btnSelDir
        '
        Me.btnSelDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelDir.Location = New System.Drawing.Point(281, 27)
        Me.btnSelDir.Name = "btnSelDir"
        Me.btnSelDir.Size = New System.Drawing.Size(24, 20)
        Me.btnSelDir.TabIndex = 7
        Me.btnSelDir.Text = "..."
        '
        'tbDestination
        '
        Me.tbDestination.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbDestination.Location = New System.Drawing.Point(6, 27)
        Me.tbDestination.Name = "tbDestination"
        Me.tbDestination.Size = New System.Drawing.Size(274, 20)
        Me.tbDestination.TabIndex = 6
        Me.tbDestination.Text = ""
        '
        'lblDestination
        '
        Me.lblDestination.AutoSize = True
        Me.lblDestination.Location = New System.Drawing.Point(9, 8)
        Me.lblDestination.Name = "lblDestination"
        Me.lblDestination.Size = New System.Drawing.Size(61, 16)
        Me.lblDestination.TabIndex = 5
        Me.lblDestination.Text = "Destination"
        '
        'lvwMissItems
        '
        Me.lvwMissItems.AutoArrange = False
        Me.lvwMissItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwMissItems.CheckBoxes = True
        Me.lvwMissItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwMissItems.FullRowSelect = True
        Me.lvwMissItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        ListViewItem1.Checked = True
        ListViewItem1.StateImageIndex = 1
        ListViewItem2.Checked = True
        ListViewItem2.StateImageIndex = 1
        ListViewItem3.Checked = True
        ListViewItem3.StateImageIndex = 1
        ListViewItem4.Checked = True
        ListViewItem4.StateImageIndex = 1
        ListViewItem5.Checked = True
        ListViewItem5.StateImageIndex = 1
        ListViewItem6.Checked = True
        ListViewItem6.StateImageIndex = 1
        ListViewItem7.Checked = True
        ListViewItem7.StateImageIndex = 1
        Me.lvwMissItems.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7})
        Me.lvwMissItems.Location = New System.Drawing.Point(24, 104)
        Me.lvwMissItems.MultiSelect = False
        Me.lvwMissItems.Name = "lvwMissItems"
        Me.lvwMissItems.Size = New System.Drawing.Size(264, 96)
        Me.lvwMissItems.SmallImageList = Me.ImageList1
        Me.lvwMissItems.TabIndex = 9
        Me.lvwMissItems.View = System.Windows.Forms.View.SmallIcon
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 255
        '
        'frmNewProject
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(314, 311)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNewProject"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmNewProject"
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnSelDir As System.Windows.Forms.Button
    Friend WithEvents tbDestination As System.Windows.Forms.TextBox
    Friend WithEvents lblDestination As System.Windows.Forms.Label
    Friend WithEvents lvwIslands As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chIslandExt As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblIsland As System.Windows.Forms.Label
    Friend WithEvents lblIslandNote As System.Windows.Forms.Label
    Friend WithEvents tbIslanExt As System.Windows.Forms.TextBox
    Friend WithEvents lblMissionName As System.Windows.Forms.Label
    Friend WithEvents tbMissionName As System.Windows.Forms.TextBox
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents lblConfirmNote As System.Windows.Forms.Label
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnClose1 As System.Windows.Forms.Button
    Friend WithEvents lblProjItems As System.Windows.Forms.Label
    Friend WithEvents lblDestination1 As System.Windows.Forms.Label
    Friend WithEvents lblIsland1 As System.Windows.Forms.Label
    Friend WithEvents lblMissionName1 As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwMissItems As System.Windows.Forms.ListView

End Class
