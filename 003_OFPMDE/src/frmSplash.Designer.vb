Partial Class frmSplash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblAppName As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblAuthor As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblWebAuthor As System.Windows.Forms.Label
    Friend WithEvents lblWebApp As System.Windows.Forms.Label
    Friend WithEvents llEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents llWebAuthor As System.Windows.Forms.LinkLabel
    Friend WithEvents llWebApp As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSplash))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblAppName = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblAuthor = New System.Windows.Forms.Label
        Me.lblEmail = New System.Windows.Forms.Label
        Me.lblWebAuthor = New System.Windows.Forms.Label
        Me.lblWebApp = New System.Windows.Forms.Label
        Me.llEmail = New System.Windows.Forms.LinkLabel
        Me.llWebAuthor = New System.Windows.Forms.LinkLabel
        Me.llWebApp = New System.Windows.Forms.LinkLabel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(88, 80)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'lblAppName
        '
        Me.lblAppName.AutoSize = True
        Me.lblAppName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblAppName.Location = New System.Drawing.Point(104, 16)
        Me.lblAppName.Name = "lblAppName"
        Me.lblAppName.Size = New System.Drawing.Size(213, 16)
        Me.lblAppName.TabIndex = 1
        Me.lblAppName.Text = "OFP Mission Development Environment"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(104, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(43, 16)
        Me.lblVersion.TabIndex = 2
        Me.lblVersion.Text = "Version"
        '
        'lblAuthor
        '
        Me.lblAuthor.AutoSize = True
        Me.lblAuthor.Location = New System.Drawing.Point(104, 64)
        Me.lblAuthor.Name = "lblAuthor"
        Me.lblAuthor.Size = New System.Drawing.Size(38, 16)
        Me.lblAuthor.TabIndex = 3
        Me.lblAuthor.Text = "Author"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(104, 88)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(79, 16)
        Me.lblEmail.TabIndex = 4
        Me.lblEmail.Text = "Author's e-mail"
        '
        'lblWebAuthor
        '
        Me.lblWebAuthor.AutoSize = True
        Me.lblWebAuthor.Location = New System.Drawing.Point(104, 112)
        Me.lblWebAuthor.Name = "lblWebAuthor"
        Me.lblWebAuthor.Size = New System.Drawing.Size(90, 16)
        Me.lblWebAuthor.TabIndex = 5
        Me.lblWebAuthor.Text = "Author's web site"
        '
        'lblWebApp
        '
        Me.lblWebApp.AutoSize = True
        Me.lblWebApp.Location = New System.Drawing.Point(104, 136)
        Me.lblWebApp.Name = "lblWebApp"
        Me.lblWebApp.Size = New System.Drawing.Size(104, 16)
        Me.lblWebApp.TabIndex = 6
        Me.lblWebApp.Text = "Application web site"
        '
        'llEmail
        '
        Me.llEmail.AutoSize = True
        Me.llEmail.Location = New System.Drawing.Point(237, 88)
        Me.llEmail.Name = "llEmail"
        Me.llEmail.Size = New System.Drawing.Size(95, 16)
        Me.llEmail.TabIndex = 7
        Me.llEmail.TabStop = True
        Me.llEmail.Text = "author@missions.example"
        '
        'llWebAuthor
        '
        Me.llWebAuthor.Location = New System.Drawing.Point(237, 112)
        Me.llWebAuthor.Name = "llWebAuthor"
        Me.llWebAuthor.TabIndex = 8
        Me.llWebAuthor.TabStop = True
        Me.llWebAuthor.Text = "http://missions.example"
        '
        'llWebApp
        '
        Me.llWebApp.AutoSize = True
        Me.llWebApp.Location = New System.Drawing.Point(237, 136)
        Me.llWebApp.Name = "llWebApp"
        Me.llWebApp.Size = New System.Drawing.Size(133, 16)
        Me.llWebApp.TabIndex = 9
        Me.llWebApp.TabStop = True
        Me.llWebApp.Text = "http://missions.example/editor/"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblDescription)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(372, 112)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(4, 13)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(364, 91)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.Tag = ""
        Me.lblDescription.Text = "Description"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 3000
        '
        'frmSplash
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(378, 287)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.llWebApp)
        Me.Controls.Add(Me.llEmail)
        Me.Controls.Add(Me.lblWebApp)
        Me.Controls.Add(Me.lblWebAuthor)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.lblAuthor)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblAppName)
        Me.Controls.Add(Me.llWebAuthor)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OFP Mission Development Environment"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
