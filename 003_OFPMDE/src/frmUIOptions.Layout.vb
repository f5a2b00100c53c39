Partial Public Class frmUIOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmUIOptions))
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.imgL = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveExit = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.pnlCommon = New System.Windows.Forms.Panel()
        Me.lblFixedPitch = New System.Windows.Forms.Label()
        Me.nudFontSize = New System.Windows.Forms.NumericUpDown()
        Me.cbFonts = New System.Windows.Forms.ComboBox()
        Me.lblFontPreview = New System.Windows.Forms.Label()
        Me.chkVerifyClosingApp = New System.Windows.Forms.CheckBox()
        Me.lblBckgColor = New System.Windows.Forms.Label()
        Me.btnBckgColor = New System.Windows.Forms.Button()
        Me.btnFontColor = New System.Windows.Forms.Button()
        Me.lblFontColor = New System.Windows.Forms.Label()
        Me.lblFontSize = New System.Windows.Forms.Label()
        Me.lblFontName = New System.Windows.Forms.Label()
        Me.pnlSH = New System.Windows.Forms.Panel()
        Me.lblColorLabel = New System.Windows.Forms.Label()
        Me.pbColorLabel = New System.Windows.Forms.PictureBox()
        Me.chkSHCommentsOnly = New System.Windows.Forms.CheckBox()
        Me.pbColorIncorrect = New System.Windows.Forms.PictureBox()
        Me.pbColorQuotes = New System.Windows.Forms.PictureBox()
        Me.pbColorComment = New System.Windows.Forms.PictureBox()
        Me.lblColorIncorrect = New System.Windows.Forms.Label()
        Me.lblColorQuotes = New System.Windows.Forms.Label()
        Me.lblColorComment = New System.Windows.Forms.Label()
        Me.pbColorKwd = New System.Windows.Forms.PictureBox()
        Me.lblColorKwd = New System.Windows.Forms.Label()
        Me.pnlLangs = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.grpHelps = New System.Windows.Forms.GroupBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.rbHelpBIS = New System.Windows.Forms.RadioButton()
        Me.rbHelpCZ = New System.Windows.Forms.RadioButton()
        Me.rbD = New System.Windows.Forms.RadioButton()
        Me.rbENG = New System.Windows.Forms.RadioButton()
        Me.rbCZ = New System.Windows.Forms.RadioButton()
        Me.pnlQKM = New System.Windows.Forms.Panel()
        Me.chkQKMShowInQuotes = New System.Windows.Forms.CheckBox()
        Me.chkFirstChar1 = New System.Windows.Forms.CheckBox()
        Me.rbQKMDisabled = New System.Windows.Forms.RadioButton()
        Me.rbQKMThreeChars = New System.Windows.Forms.RadioButton()
        Me.rbQKMTwoChars = New System.Windows.Forms.RadioButton()
        Me.rbQKMOneChar = New System.Windows.Forms.RadioButton()
        Me.pnlCC = New System.Windows.Forms.Panel()
        Me.chkUnderlineIncorrect = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbSignfHandlCheck = New System.Windows.Forms.RadioButton()
        Me.rbSignfHandlConvert = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbCasingNormal = New System.Windows.Forms.RadioButton()
        Me.rbCasingAlways = New System.Windows.Forms.RadioButton()
        Me.rbCasingNoQuotes = New System.Windows.Forms.RadioButton()
        Me.chkFirstCHar = New System.Windows.Forms.CheckBox()
        Me.chkCasing = New System.Windows.Forms.CheckBox()
        Me.pnlAssoc = New System.Windows.Forms.Panel()
        Me.chkAssocCPP = New System.Windows.Forms.CheckBox()
        Me.chkAssocCSV = New System.Windows.Forms.CheckBox()
        Me.chkAssocEXT = New System.Windows.Forms.CheckBox()
        Me.chkAssocSQM = New System.Windows.Forms.CheckBox()
        Me.chkAssocSQF = New System.Windows.Forms.CheckBox()
        Me.chkAssocSQS = New System.Windows.Forms.CheckBox()
        Me.lblAssocTitle = New System.Windows.Forms.Label()
        Me.pnlPaths = New System.Windows.Forms.Panel()
        Me.btnPathsJPG = New System.Windows.Forms.Button()
        Me.tbPathsJPG = New System.Windows.Forms.TextBox()
        Me.chkPathsJPG = New System.Windows.Forms.CheckBox()
        Me.lblPathsJPG = New System.Windows.Forms.Label()
        Me.btnPathsPAA = New System.Windows.Forms.Button()
        Me.btnPathsMP3 = New System.Windows.Forms.Button()
        Me.tbPathsPAA = New System.Windows.Forms.TextBox()
        Me.chkPathsPAA = New System.Windows.Forms.CheckBox()
        Me.lblPathsPAA = New System.Windows.Forms.Label()
        Me.tbPathsMP3 = New System.Windows.Forms.TextBox()
        Me.chkPathsMP3 = New System.Windows.Forms.CheckBox()
        Me.lblPathsMP3 = New System.Windows.Forms.Label()
        Me.btnPathsOGG = New System.Windows.Forms.Button()
        Me.tbPathsOGG = New System.Windows.Forms.TextBox()
        Me.chkPathsOGG = New System.Windows.Forms.CheckBox()
        Me.lblPathsOGG = New System.Windows.Forms.Label()
        Me.pnlOthers = New System.Windows.Forms.Panel()
        Me.grpInfoHeaders = New System.Windows.Forms.GroupBox()
        Me.chkInfoHeaders = New System.Windows.Forms.CheckBox()
        Me.rbInfoHeadersEN = New System.Windows.Forms.RadioButton()
        Me.rbInfoHeadersCZ = New System.Windows.Forms.RadioButton()
        Me.cbStartupFile = New System.Windows.Forms.ComboBox()
        Me.lblStartupFile = New System.Windows.Forms.Label()
        Me.chkDLGPaths = New System.Windows.Forms.CheckBox()
        Me.udRecentProjs = New System.Windows.Forms.NumericUpDown()
        Me.udRecentFiles = New System.Windows.Forms.NumericUpDown()
        Me.chkSplash = New System.Windows.Forms.CheckBox()
        Me.lblRecentProjs = New System.Windows.Forms.Label()
        Me.lblRecentFiles = New System.Windows.Forms.Label()
        Me.ColorDlg = New System.Windows.Forms.ColorDialog()
        Me.OFDlg = New System.Windows.Forms.OpenFileDialog()
        Me.chkAssocPBO = New System.Windows.Forms.CheckBox()
        Me.pnlCommon.SuspendLayout()
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSH.SuspendLayout()
        Me.pnlLangs.SuspendLayout()
        Me.grpHelps.SuspendLayout()
        Me.pnlQKM.SuspendLayout()
        Me.pnlCC.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlAssoc.SuspendLayout()
        Me.pnlPaths.SuspendLayout()
        Me.pnlOthers.SuspendLayout()
        Me.grpInfoHeaders.SuspendLayout()
        CType(Me.udRecentProjs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udRecentFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TreeView1
        '
        Me.TreeView1.BackColor = System.Drawing.Color.Ivory
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Left
        Me.TreeView1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TreeView1.ImageList = Me.imgL
        Me.TreeView1.Location = New System.Drawing.Point(6, 6)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Languages"), New System.Windows.Forms.TreeNode("Common Properties", 1, 1, New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Font & Doc"), New System.Windows.Forms.TreeNode("Others")}), New System.Windows.Forms.TreeNode("Syntax Highlighter"), New System.Windows.Forms.TreeNode("Code Checker"), New System.Windows.Forms.TreeNode("Quick Keyword Menu"), New System.Windows.Forms.TreeNode("Files Associations"), New System.Windows.Forms.TreeNode("Paths")})
        Me.TreeView1.Size = New System.Drawing.Size(152, 251)
        Me.TreeView1.TabIndex = 0
        '
        'imgL
        '
        Me.imgL.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgL.ImageStream = CType(resources.GetObject("imgL.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgL.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnSaveExit
        '
        Me.btnSaveExit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnSaveExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveExit.Location = New System.Drawing.Point(169, 232)
        Me.btnSaveExit.Name = "btnSaveExit"
        Me.btnSaveExit.Size = New System.Drawing.Size(96, 24)
        Me.btnSaveExit.TabIndex = 1
        Me.btnSaveExit.Text = "&Save && Exit"
        '
        'btnExit
        '
        Me.btnExit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Location = New System.Drawing.Point(264, 232)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 24)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "&Exit"
        '
        'btnDefault
        '
        Me.btnDefault.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnDefault.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDefault.Location = New System.Drawing.Point(335, 232)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(72, 24)
        Me.btnDefault.TabIndex = 3
        Me.btnDefault.Text = "&Default"
        '
        'pnlCommon
        '
        Me.pnlCommon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlCommon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCommon.Controls.Add(Me.lblFixedPitch)
        Me.pnlCommon.Controls.Add(Me.nudFontSize)
        Me.pnlCommon.Controls.Add(Me.cbFonts)
        Me.pnlCommon.Controls.Add(Me.lblFontPreview)
        Me.pnlCommon.Controls.Add(Me.chkVerifyClosingApp)
        Me.pnlCommon.Controls.Add(Me.lblBckgColor)
        Me.pnlCommon.Controls.Add(Me.btnBckgColor)
        Me.pnlCommon.Controls.Add(Me.btnFontColor)
        Me.pnlCommon.Controls.Add(Me.lblFontColor)
        Me.pnlCommon.Controls.Add(Me.lblFontSize)
        Me.pnlCommon.Controls.Add(Me.lblFontName)
        Me.pnlCommon.Location = New System.Drawing.Point(168, 8)
        Me.pnlCommon.Name = "pnlCommon"
        Me.pnlCommon.Size = New System.Drawing.Size(242, 218)
        Me.pnlCommon.TabIndex = 4
        '
        'lblFixedPitch
        '
        Me.lblFixedPitch.Location = New System.Drawing.Point(6, 48)
        Me.lblFixedPitch.Name = "lblFixedPitch"
        Me.lblFixedPitch.Size = New System.Drawing.Size(224, 16)
        Me.lblFixedPitch.TabIndex = 12
        '
        'nudFontSize
        '
        Me.nudFontSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nudFontSize.Location = New System.Drawing.Point(200, 24)
        Me.nudFontSize.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.nudFontSize.Minimum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.nudFontSize.Name = "nudFontSize"
        Me.nudFontSize.ReadOnly = True
        Me.nudFontSize.Size = New System.Drawing.Size(36, 20)
        Me.nudFontSize.TabIndex = 11
        Me.nudFontSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudFontSize.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'cbFonts
        '
        Me.cbFonts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFonts.Location = New System.Drawing.Point(7, 24)
        Me.cbFonts.Name = "cbFonts"
        Me.cbFonts.Size = New System.Drawing.Size(190, 21)
        Me.cbFonts.TabIndex = 10
        '
        'lblFontPreview
        '
        Me.lblFontPreview.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblFontPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFontPreview.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblFontPreview.Location = New System.Drawing.Point(8, 66)
        Me.lblFontPreview.Name = "lblFontPreview"
        Me.lblFontPreview.Size = New System.Drawing.Size(224, 32)
        Me.lblFontPreview.TabIndex = 9
        Me.lblFontPreview.Text = "AaBbCcXxYyZy - ČčŘřŽž"
        Me.lblFontPreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkVerifyClosingApp
        '
        Me.chkVerifyClosingApp.Checked = True
        Me.chkVerifyClosingApp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVerifyClosingApp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkVerifyClosingApp.Location = New System.Drawing.Point(8, 173)
        Me.chkVerifyClosingApp.Name = "chkVerifyClosingApp"
        Me.chkVerifyClosingApp.Size = New System.Drawing.Size(224, 24)
        Me.chkVerifyClosingApp.TabIndex = 8
        Me.chkVerifyClosingApp.Text = "Always ask before application closes"
        '
        'lblBckgColor
        '
        Me.lblBckgColor.AutoSize = True
        Me.lblBckgColor.Location = New System.Drawing.Point(8, 149)
        Me.lblBckgColor.Name = "lblBckgColor"
        Me.lblBckgColor.Size = New System.Drawing.Size(59, 16)
        Me.lblBckgColor.TabIndex = 7
        Me.lblBckgColor.Text = "Bckg Color"
        '
        'btnBckgColor
        '
        Me.btnBckgColor.BackColor = System.Drawing.Color.White
        Me.btnBckgColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBckgColor.Location = New System.Drawing.Point(104, 141)
        Me.btnBckgColor.Name = "btnBckgColor"
        Me.btnBckgColor.Size = New System.Drawing.Size(128, 24)
        Me.btnBckgColor.TabIndex = 6
        '
        'btnFontColor
        '
        Me.btnFontColor.BackColor = System.Drawing.Color.Black
        Me.btnFontColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFontColor.Location = New System.Drawing.Point(104, 109)
        Me.btnFontColor.Name = "btnFontColor"
        Me.btnFontColor.Size = New System.Drawing.Size(128, 24)
        Me.btnFontColor.TabIndex = 5
        '
        'lblFontColor
        '
        Me.lblFontColor.AutoSize = True
        Me.lblFontColor.Location = New System.Drawing.Point(8, 117)
        Me.lblFontColor.Name = "lblFontColor"
        Me.lblFontColor.Size = New System.Drawing.Size(57, 16)
        Me.lblFontColor.TabIndex = 4
        Me.lblFontColor.Text = "Font Color"
        '
        'lblFontSize
        '
        Me.lblFontSize.AutoSize = True
        Me.lblFontSize.Location = New System.Drawing.Point(198, 8)
        Me.lblFontSize.Name = "lblFontSize"
        Me.lblFontSize.Size = New System.Drawing.Size(26, 16)
        Me.lblFontSize.TabIndex = 2
        Me.lblFontSize.Text = "Size"
        '
        'lblFontName
        '
        Me.lblFontName.AutoSize = True
        Me.lblFontName.Location = New System.Drawing.Point(8, 8)
        Me.lblFontName.Name = "lblFontName"
        Me.lblFontName.Size = New System.Drawing.Size(60, 16)
        Me.lblFontName.TabIndex = 0
        Me.lblFontName.Text = "Font Name"
        '
        'pnlSH
        '
        Me.pnlSH.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlSH.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSH.Controls.Add(Me.lblColorLabel)
        Me.pnlSH.Controls.Add(Me.pbColorLabel)
        Me.pnlSH.Controls.Add(Me.chkSHCommentsOnly)
        Me.pnlSH.Controls.Add(Me.pbColorIncorrect)
        Me.pnlSH.Controls.Add(Me.pbColorQuotes)
        Me.pnlSH.Controls.Add(Me.pbColorComment)
        Me.pnlSH.Controls.Add(Me.lblColorIncorrect)
        Me.pnlSH.Controls.Add(Me.lblColorQuotes)
        Me.pnlSH.Controls.Add(Me.lblColorComment)
        Me.pnlSH.Controls.Add(Me.pbColorKwd)
        Me.pnlSH.Controls.Add(Me.lblColorKwd)
        Me.pnlSH.Location = New System.Drawing.Point(168, 8)
        Me.pnlSH.Name = "pnlSH"
        Me.pnlSH.Size = New System.Drawing.Size(242, 218)
        Me.pnlSH.TabIndex = 5
        '
        'lblColorLabel
        '
        Me.lblColorLabel.Location = New System.Drawing.Point(0, 160)
        Me.lblColorLabel.Name = "lblColorLabel"
        Me.lblColorLabel.Size = New System.Drawing.Size(240, 16)
        Me.lblColorLabel.TabIndex = 12
        Me.lblColorLabel.Text = "Labels Color (*.SQS Only)"
        Me.lblColorLabel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pbColorLabel
        '
        Me.pbColorLabel.BackColor = System.Drawing.Color.Navy
        Me.pbColorLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorLabel.Location = New System.Drawing.Point(8, 176)
        Me.pbColorLabel.Name = "pbColorLabel"
        Me.pbColorLabel.Size = New System.Drawing.Size(224, 16)
        Me.pbColorLabel.TabIndex = 11
        Me.pbColorLabel.TabStop = False
        '
        'chkSHCommentsOnly
        '
        Me.chkSHCommentsOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSHCommentsOnly.Location = New System.Drawing.Point(8, 197)
        Me.chkSHCommentsOnly.Name = "chkSHCommentsOnly"
        Me.chkSHCommentsOnly.Size = New System.Drawing.Size(224, 16)
        Me.chkSHCommentsOnly.TabIndex = 10
        Me.chkSHCommentsOnly.Text = "Colorize Comments Only"
        '
        'pbColorIncorrect
        '
        Me.pbColorIncorrect.BackColor = System.Drawing.Color.Red
        Me.pbColorIncorrect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorIncorrect.Location = New System.Drawing.Point(8, 141)
        Me.pbColorIncorrect.Name = "pbColorIncorrect"
        Me.pbColorIncorrect.Size = New System.Drawing.Size(224, 16)
        Me.pbColorIncorrect.TabIndex = 8
        Me.pbColorIncorrect.TabStop = False
        '
        'pbColorQuotes
        '
        Me.pbColorQuotes.BackColor = System.Drawing.Color.DarkMagenta
        Me.pbColorQuotes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorQuotes.Location = New System.Drawing.Point(8, 105)
        Me.pbColorQuotes.Name = "pbColorQuotes"
        Me.pbColorQuotes.Size = New System.Drawing.Size(224, 16)
        Me.pbColorQuotes.TabIndex = 7
        Me.pbColorQuotes.TabStop = False
        '
        'pbColorComment
        '
        Me.pbColorComment.BackColor = System.Drawing.Color.Green
        Me.pbColorComment.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorComment.Location = New System.Drawing.Point(8, 68)
        Me.pbColorComment.Name = "pbColorComment"
        Me.pbColorComment.Size = New System.Drawing.Size(224, 16)
        Me.pbColorComment.TabIndex = 6
        Me.pbColorComment.TabStop = False
        '
        'lblColorIncorrect
        '
        Me.lblColorIncorrect.Location = New System.Drawing.Point(8, 124)
        Me.lblColorIncorrect.Name = "lblColorIncorrect"
        Me.lblColorIncorrect.Size = New System.Drawing.Size(224, 16)
        Me.lblColorIncorrect.TabIndex = 4
        Me.lblColorIncorrect.Text = "Incorrect Code Underline Color"
        Me.lblColorIncorrect.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblColorQuotes
        '
        Me.lblColorQuotes.Location = New System.Drawing.Point(8, 88)
        Me.lblColorQuotes.Name = "lblColorQuotes"
        Me.lblColorQuotes.Size = New System.Drawing.Size(224, 16)
        Me.lblColorQuotes.TabIndex = 3
        Me.lblColorQuotes.Text = "Quoted Text Color"
        Me.lblColorQuotes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblColorComment
        '
        Me.lblColorComment.Location = New System.Drawing.Point(8, 52)
        Me.lblColorComment.Name = "lblColorComment"
        Me.lblColorComment.Size = New System.Drawing.Size(224, 16)
        Me.lblColorComment.TabIndex = 2
        Me.lblColorComment.Text = "Comments Color"
        Me.lblColorComment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbColorKwd
        '
        Me.pbColorKwd.BackColor = System.Drawing.Color.Blue
        Me.pbColorKwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorKwd.Location = New System.Drawing.Point(8, 34)
        Me.pbColorKwd.Name = "pbColorKwd"
        Me.pbColorKwd.Size = New System.Drawing.Size(224, 16)
        Me.pbColorKwd.TabIndex = 1
        Me.pbColorKwd.TabStop = False
        '
        'lblColorKwd
        '
        Me.lblColorKwd.Location = New System.Drawing.Point(8, 8)
        Me.lblColorKwd.Name = "lblColorKwd"
        Me.lblColorKwd.Size = New System.Drawing.Size(224, 24)
        Me.lblColorKwd.TabIndex = 0
        Me.lblColorKwd.Text = "Keywords && String Sets Names(CSV) Color"
        Me.lblColorKwd.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlLangs
        '
        Me.pnlLangs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlLangs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLangs.Controls.Add(Me.PictureBox3)
        Me.pnlLangs.Controls.Add(Me.PictureBox2)
        Me.pnlLangs.Controls.Add(Me.PictureBox1)
        Me.pnlLangs.Controls.Add(Me.grpHelps)
        Me.pnlLangs.Controls.Add(Me.rbD)
        Me.pnlLangs.Controls.Add(Me.rbENG)
        Me.pnlLangs.Controls.Add(Me.rbCZ)
        Me.pnlLangs.Location = New System.Drawing.Point(168, 8)
        Me.pnlLangs.Name = "pnlLangs"
        Me.pnlLangs.Size = New System.Drawing.Size(242, 218)
        Me.pnlLangs.TabIndex = 6
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(112, 64)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(40, 24)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 6
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(112, 37)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(40, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 5
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(112, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(40, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'grpHelps
        '
        Me.grpHelps.Controls.Add(Me.PictureBox5)
        Me.grpHelps.Controls.Add(Me.PictureBox4)
        Me.grpHelps.Controls.Add(Me.rbHelpBIS)
        Me.grpHelps.Controls.Add(Me.rbHelpCZ)
        Me.grpHelps.Location = New System.Drawing.Point(16, 112)
        Me.grpHelps.Name = "grpHelps"
        Me.grpHelps.Size = New System.Drawing.Size(208, 96)
        Me.grpHelps.TabIndex = 3
        Me.grpHelps.TabStop = False
        Me.grpHelps.Text = "Dynamic Context Help"
        '
        'PictureBox5
        '
        Me.PictureBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(160, 52)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(40, 24)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 6
        Me.PictureBox5.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(160, 16)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(40, 24)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 5
        Me.PictureBox4.TabStop = False
        '
        'rbHelpBIS
        '
        Me.rbHelpBIS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbHelpBIS.Location = New System.Drawing.Point(16, 56)
        Me.rbHelpBIS.Name = "rbHelpBIS"
        Me.rbHelpBIS.Size = New System.Drawing.Size(160, 16)
        Me.rbHelpBIS.TabIndex = 1
        Me.rbHelpBIS.Tag = "\Help\comref.html"
        Me.rbHelpBIS.Text = "BIS : Scripting Commands"
        '
        'rbHelpCZ
        '
        Me.rbHelpCZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbHelpCZ.Location = New System.Drawing.Point(16, 24)
        Me.rbHelpCZ.Name = "rbHelpCZ"
        Me.rbHelpCZ.Size = New System.Drawing.Size(128, 16)
        Me.rbHelpCZ.TabIndex = 0
        Me.rbHelpCZ.Tag = "\Help\OFPEditorHelpCZ.chm"
        Me.rbHelpCZ.Text = "OFP Editor Help CZ"
        '
        'rbD
        '
        Me.rbD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbD.Location = New System.Drawing.Point(24, 68)
        Me.rbD.Name = "rbD"
        Me.rbD.Size = New System.Drawing.Size(64, 16)
        Me.rbD.TabIndex = 2
        Me.rbD.Tag = "2"
        Me.rbD.Text = "Deutsch"
        Me.rbD.Visible = False
        '
        'rbENG
        '
        Me.rbENG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbENG.Location = New System.Drawing.Point(24, 42)
        Me.rbENG.Name = "rbENG"
        Me.rbENG.Size = New System.Drawing.Size(64, 16)
        Me.rbENG.TabIndex = 1
        Me.rbENG.Tag = "1"
        Me.rbENG.Text = "English"
        '
        'rbCZ
        '
        Me.rbCZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCZ.Location = New System.Drawing.Point(24, 16)
        Me.rbCZ.Name = "rbCZ"
        Me.rbCZ.Size = New System.Drawing.Size(64, 16)
        Me.rbCZ.TabIndex = 0
        Me.rbCZ.Tag = "0"
        Me.rbCZ.Text = "Čeština"
        '
        'pnlQKM
        '
        Me.pnlQKM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlQKM.Controls.Add(Me.chkQKMShowInQuotes)
        Me.pnlQKM.Controls.Add(Me.chkFirstChar1)
        Me.pnlQKM.Controls.Add(Me.rbQKMDisabled)
        Me.pnlQKM.Controls.Add(Me.rbQKMThreeChars)
        Me.pnlQKM.Controls.Add(Me.rbQKMTwoChars)
        Me.pnlQKM.Controls.Add(Me.rbQKMOneChar)
        Me.pnlQKM.Location = New System.Drawing.Point(168, 8)
        Me.pnlQKM.Name = "pnlQKM"
        Me.pnlQKM.Size = New System.Drawing.Size(242, 218)
        Me.pnlQKM.TabIndex = 7
        '
        'chkQKMShowInQuotes
        '
        Me.chkQKMShowInQuotes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkQKMShowInQuotes.Location = New System.Drawing.Point(8, 168)
        Me.chkQKMShowInQuotes.Name = "chkQKMShowInQuotes"
        Me.chkQKMShowInQuotes.Size = New System.Drawing.Size(224, 16)
        Me.chkQKMShowInQuotes.TabIndex = 9
        Me.chkQKMShowInQuotes.Text = "Show in quoted text"
        '
        'chkFirstChar1
        '
        Me.chkFirstChar1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFirstChar1.Location = New System.Drawing.Point(8, 195)
        Me.chkFirstChar1.Name = "chkFirstChar1"
        Me.chkFirstChar1.Size = New System.Drawing.Size(216, 16)
        Me.chkFirstChar1.TabIndex = 8
        Me.chkFirstChar1.Text = "Keywords' first letter - Upper Case"
        '
        'rbQKMDisabled
        '
        Me.rbQKMDisabled.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbQKMDisabled.Location = New System.Drawing.Point(8, 13)
        Me.rbQKMDisabled.Name = "rbQKMDisabled"
        Me.rbQKMDisabled.Size = New System.Drawing.Size(224, 16)
        Me.rbQKMDisabled.TabIndex = 7
        Me.rbQKMDisabled.Text = "Function disabled"
        '
        'rbQKMThreeChars
        '
        Me.rbQKMThreeChars.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbQKMThreeChars.Location = New System.Drawing.Point(8, 121)
        Me.rbQKMThreeChars.Name = "rbQKMThreeChars"
        Me.rbQKMThreeChars.Size = New System.Drawing.Size(224, 40)
        Me.rbQKMThreeChars.TabIndex = 6
        Me.rbQKMThreeChars.Text = "Show when three written letters match some keyword's first three letters"
        '
        'rbQKMTwoChars
        '
        Me.rbQKMTwoChars.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbQKMTwoChars.Location = New System.Drawing.Point(8, 79)
        Me.rbQKMTwoChars.Name = "rbQKMTwoChars"
        Me.rbQKMTwoChars.Size = New System.Drawing.Size(224, 40)
        Me.rbQKMTwoChars.TabIndex = 5
        Me.rbQKMTwoChars.Text = "Show when two written letters match some keyword's first two letters"
        '
        'rbQKMOneChar
        '
        Me.rbQKMOneChar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbQKMOneChar.Location = New System.Drawing.Point(8, 39)
        Me.rbQKMOneChar.Name = "rbQKMOneChar"
        Me.rbQKMOneChar.Size = New System.Drawing.Size(224, 40)
        Me.rbQKMOneChar.TabIndex = 4
        Me.rbQKMOneChar.Text = "Show when one written letter matches some keyword's first letter"
        '
        'pnlCC
        '
        Me.pnlCC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCC.Controls.Add(Me.chkUnderlineIncorrect)
        Me.pnlCC.Controls.Add(Me.GroupBox1)
        Me.pnlCC.Location = New System.Drawing.Point(168, 8)
        Me.pnlCC.Name = "pnlCC"
        Me.pnlCC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlCC.Size = New System.Drawing.Size(242, 218)
        Me.pnlCC.TabIndex = 8
        '
        'chkUnderlineIncorrect
        '
        Me.chkUnderlineIncorrect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkUnderlineIncorrect.Location = New System.Drawing.Point(8, 9)
        Me.chkUnderlineIncorrect.Name = "chkUnderlineIncorrect"
        Me.chkUnderlineIncorrect.Size = New System.Drawing.Size(224, 16)
        Me.chkUnderlineIncorrect.TabIndex = 14
        Me.chkUnderlineIncorrect.Text = "Underline Incrorrect Code"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.chkFirstCHar)
        Me.GroupBox1.Controls.Add(Me.chkCasing)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(234, 184)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbSignfHandlCheck)
        Me.GroupBox3.Controls.Add(Me.rbSignfHandlConvert)
        Me.GroupBox3.Location = New System.Drawing.Point(4, 119)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(226, 60)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "class/#define"
        '
        'rbSignfHandlCheck
        '
        Me.rbSignfHandlCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSignfHandlCheck.Location = New System.Drawing.Point(5, 37)
        Me.rbSignfHandlCheck.Name = "rbSignfHandlCheck"
        Me.rbSignfHandlCheck.Size = New System.Drawing.Size(215, 16)
        Me.rbSignfHandlCheck.TabIndex = 14
        Me.rbSignfHandlCheck.Text = "Check when lower cases only"
        '
        'rbSignfHandlConvert
        '
        Me.rbSignfHandlConvert.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbSignfHandlConvert.Location = New System.Drawing.Point(5, 16)
        Me.rbSignfHandlConvert.Name = "rbSignfHandlConvert"
        Me.rbSignfHandlConvert.Size = New System.Drawing.Size(200, 16)
        Me.rbSignfHandlConvert.TabIndex = 13
        Me.rbSignfHandlConvert.Text = "Always convert to lower cases"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbCasingNormal)
        Me.GroupBox2.Controls.Add(Me.rbCasingAlways)
        Me.GroupBox2.Controls.Add(Me.rbCasingNoQuotes)
        Me.GroupBox2.Location = New System.Drawing.Point(4, 24)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(226, 68)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        '
        'rbCasingNormal
        '
        Me.rbCasingNormal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCasingNormal.Location = New System.Drawing.Point(5, 10)
        Me.rbCasingNormal.Name = "rbCasingNormal"
        Me.rbCasingNormal.Size = New System.Drawing.Size(214, 16)
        Me.rbCasingNormal.TabIndex = 11
        Me.rbCasingNormal.Text = "Except quoted text, comments, labels"
        '
        'rbCasingAlways
        '
        Me.rbCasingAlways.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCasingAlways.Location = New System.Drawing.Point(5, 47)
        Me.rbCasingAlways.Name = "rbCasingAlways"
        Me.rbCasingAlways.Size = New System.Drawing.Size(203, 16)
        Me.rbCasingAlways.TabIndex = 10
        Me.rbCasingAlways.Text = "Always"
        '
        'rbCasingNoQuotes
        '
        Me.rbCasingNoQuotes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbCasingNoQuotes.Location = New System.Drawing.Point(5, 29)
        Me.rbCasingNoQuotes.Name = "rbCasingNoQuotes"
        Me.rbCasingNoQuotes.Size = New System.Drawing.Size(211, 16)
        Me.rbCasingNoQuotes.TabIndex = 9
        Me.rbCasingNoQuotes.Text = "Always except quoted text"
        '
        'chkFirstCHar
        '
        Me.chkFirstCHar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFirstCHar.Location = New System.Drawing.Point(9, 99)
        Me.chkFirstCHar.Name = "chkFirstCHar"
        Me.chkFirstCHar.Size = New System.Drawing.Size(214, 16)
        Me.chkFirstCHar.TabIndex = 6
        Me.chkFirstCHar.Text = "Keywords' first letter - Upper Case"
        '
        'chkCasing
        '
        Me.chkCasing.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkCasing.Location = New System.Drawing.Point(10, 8)
        Me.chkCasing.Name = "chkCasing"
        Me.chkCasing.Size = New System.Drawing.Size(200, 16)
        Me.chkCasing.TabIndex = 1
        Me.chkCasing.Text = "Set up keywords' characters"
        '
        'pnlAssoc
        '
        Me.pnlAssoc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlAssoc.Controls.Add(Me.chkAssocPBO)
        Me.pnlAssoc.Controls.Add(Me.chkAssocCPP)
        Me.pnlAssoc.Controls.Add(Me.chkAssocCSV)
        Me.pnlAssoc.Controls.Add(Me.chkAssocEXT)
        Me.pnlAssoc.Controls.Add(Me.chkAssocSQM)
        Me.pnlAssoc.Controls.Add(Me.chkAssocSQF)
        Me.pnlAssoc.Controls.Add(Me.chkAssocSQS)
        Me.pnlAssoc.Controls.Add(Me.lblAssocTitle)
        Me.pnlAssoc.Location = New System.Drawing.Point(168, 8)
        Me.pnlAssoc.Name = "pnlAssoc"
        Me.pnlAssoc.Size = New System.Drawing.Size(242, 218)
        Me.pnlAssoc.TabIndex = 9
        '
        'chkAssocCPP
        '
        Me.chkAssocCPP.Location = New System.Drawing.Point(10, 167)
        Me.chkAssocCPP.Name = "chkAssocCPP"
        Me.chkAssocCPP.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocCPP.TabIndex = 6
        Me.chkAssocCPP.Text = ".CPP"
        '
        'chkAssocCSV
        '
        Me.chkAssocCSV.Location = New System.Drawing.Point(10, 143)
        Me.chkAssocCSV.Name = "chkAssocCSV"
        Me.chkAssocCSV.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocCSV.TabIndex = 5
        Me.chkAssocCSV.Text = ".CSV"
        '
        'chkAssocEXT
        '
        Me.chkAssocEXT.Location = New System.Drawing.Point(10, 119)
        Me.chkAssocEXT.Name = "chkAssocEXT"
        Me.chkAssocEXT.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocEXT.TabIndex = 4
        Me.chkAssocEXT.Text = ".EXT"
        '
        'chkAssocSQM
        '
        Me.chkAssocSQM.Location = New System.Drawing.Point(10, 95)
        Me.chkAssocSQM.Name = "chkAssocSQM"
        Me.chkAssocSQM.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocSQM.TabIndex = 3
        Me.chkAssocSQM.Text = ".SQM"
        '
        'chkAssocSQF
        '
        Me.chkAssocSQF.Location = New System.Drawing.Point(10, 71)
        Me.chkAssocSQF.Name = "chkAssocSQF"
        Me.chkAssocSQF.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocSQF.TabIndex = 2
        Me.chkAssocSQF.Text = ".SQF"
        '
        'chkAssocSQS
        '
        Me.chkAssocSQS.Location = New System.Drawing.Point(10, 47)
        Me.chkAssocSQS.Name = "chkAssocSQS"
        Me.chkAssocSQS.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocSQS.TabIndex = 1
        Me.chkAssocSQS.Text = ".SQS"
        '
        'lblAssocTitle
        '
        Me.lblAssocTitle.Location = New System.Drawing.Point(8, 6)
        Me.lblAssocTitle.Name = "lblAssocTitle"
        Me.lblAssocTitle.Size = New System.Drawing.Size(224, 34)
        Me.lblAssocTitle.TabIndex = 0
        Me.lblAssocTitle.Text = "Associate following files extensions to this application :"
        '
        'pnlPaths
        '
        Me.pnlPaths.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPaths.Controls.Add(Me.btnPathsJPG)
        Me.pnlPaths.Controls.Add(Me.tbPathsJPG)
        Me.pnlPaths.Controls.Add(Me.chkPathsJPG)
        Me.pnlPaths.Controls.Add(Me.lblPathsJPG)
        Me.pnlPaths.Controls.Add(Me.btnPathsPAA)
        Me.pnlPaths.Controls.Add(Me.btnPathsMP3)
        Me.pnlPaths.Controls.Add(Me.tbPathsPAA)
        Me.pnlPaths.Controls.Add(Me.chkPathsPAA)
        Me.pnlPaths.Controls.Add(Me.lblPathsPAA)
        Me.pnlPaths.Controls.Add(Me.tbPathsMP3)
        Me.pnlPaths.Controls.Add(Me.chkPathsMP3)
        Me.pnlPaths.Controls.Add(Me.lblPathsMP3)
        Me.pnlPaths.Controls.Add(Me.btnPathsOGG)
        Me.pnlPaths.Controls.Add(Me.tbPathsOGG)
        Me.pnlPaths.Controls.Add(Me.chkPathsOGG)
        Me.pnlPaths.Controls.Add(Me.lblPathsOGG)
        Me.pnlPaths.Location = New System.Drawing.Point(168, 8)
        Me.pnlPaths.Name = "pnlPaths"
        Me.pnlPaths.Size = New System.Drawing.Size(242, 218)
        Me.pnlPaths.TabIndex = 10
        '
        'btnPathsJPG
        '
        Me.btnPathsJPG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPathsJPG.Location = New System.Drawing.Point(211, 193)
        Me.btnPathsJPG.Name = "btnPathsJPG"
        Me.btnPathsJPG.Size = New System.Drawing.Size(24, 20)
        Me.btnPathsJPG.TabIndex = 15
        Me.btnPathsJPG.Text = "..."
        '
        'tbPathsJPG
        '
        Me.tbPathsJPG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPathsJPG.Location = New System.Drawing.Point(5, 193)
        Me.tbPathsJPG.Name = "tbPathsJPG"
        Me.tbPathsJPG.Size = New System.Drawing.Size(204, 20)
        Me.tbPathsJPG.TabIndex = 14
        Me.tbPathsJPG.Text = ""
        '
        'chkPathsJPG
        '
        Me.chkPathsJPG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPathsJPG.Location = New System.Drawing.Point(5, 177)
        Me.chkPathsJPG.Name = "chkPathsJPG"
        Me.chkPathsJPG.Size = New System.Drawing.Size(216, 16)
        Me.chkPathsJPG.TabIndex = 13
        Me.chkPathsJPG.Text = "Use default"
        '
        'lblPathsJPG
        '
        Me.lblPathsJPG.Location = New System.Drawing.Point(5, 161)
        Me.lblPathsJPG.Name = "lblPathsJPG"
        Me.lblPathsJPG.Size = New System.Drawing.Size(232, 16)
        Me.lblPathsJPG.TabIndex = 12
        Me.lblPathsJPG.Text = "Program pro prohlížení *.JPG, *.BMP, *.GIF"
        Me.lblPathsJPG.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPathsPAA
        '
        Me.btnPathsPAA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPathsPAA.Location = New System.Drawing.Point(211, 139)
        Me.btnPathsPAA.Name = "btnPathsPAA"
        Me.btnPathsPAA.Size = New System.Drawing.Size(24, 20)
        Me.btnPathsPAA.TabIndex = 11
        Me.btnPathsPAA.Text = "..."
        '
        'btnPathsMP3
        '
        Me.btnPathsMP3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPathsMP3.Location = New System.Drawing.Point(210, 85)
        Me.btnPathsMP3.Name = "btnPathsMP3"
        Me.btnPathsMP3.Size = New System.Drawing.Size(24, 20)
        Me.btnPathsMP3.TabIndex = 10
        Me.btnPathsMP3.Text = "..."
        '
        'tbPathsPAA
        '
        Me.tbPathsPAA.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPathsPAA.Location = New System.Drawing.Point(5, 139)
        Me.tbPathsPAA.Name = "tbPathsPAA"
        Me.tbPathsPAA.Size = New System.Drawing.Size(204, 20)
        Me.tbPathsPAA.TabIndex = 9
        Me.tbPathsPAA.Text = ""
        '
        'chkPathsPAA
        '
        Me.chkPathsPAA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPathsPAA.Location = New System.Drawing.Point(5, 123)
        Me.chkPathsPAA.Name = "chkPathsPAA"
        Me.chkPathsPAA.Size = New System.Drawing.Size(216, 16)
        Me.chkPathsPAA.TabIndex = 8
        Me.chkPathsPAA.Text = "Use default"
        '
        'lblPathsPAA
        '
        Me.lblPathsPAA.Location = New System.Drawing.Point(5, 108)
        Me.lblPathsPAA.Name = "lblPathsPAA"
        Me.lblPathsPAA.Size = New System.Drawing.Size(232, 16)
        Me.lblPathsPAA.TabIndex = 7
        Me.lblPathsPAA.Text = "Program pro prohlížení *.PAA"
        Me.lblPathsPAA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbPathsMP3
        '
        Me.tbPathsMP3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPathsMP3.Location = New System.Drawing.Point(4, 85)
        Me.tbPathsMP3.Name = "tbPathsMP3"
        Me.tbPathsMP3.Size = New System.Drawing.Size(204, 20)
        Me.tbPathsMP3.TabIndex = 6
        Me.tbPathsMP3.Text = ""
        '
        'chkPathsMP3
        '
        Me.chkPathsMP3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPathsMP3.Location = New System.Drawing.Point(5, 69)
        Me.chkPathsMP3.Name = "chkPathsMP3"
        Me.chkPathsMP3.Size = New System.Drawing.Size(216, 16)
        Me.chkPathsMP3.TabIndex = 5
        Me.chkPathsMP3.Text = "Use default"
        '
        'lblPathsMP3
        '
        Me.lblPathsMP3.Location = New System.Drawing.Point(4, 53)
        Me.lblPathsMP3.Name = "lblPathsMP3"
        Me.lblPathsMP3.Size = New System.Drawing.Size(232, 16)
        Me.lblPathsMP3.TabIndex = 4
        Me.lblPathsMP3.Text = "Program pro pro přehrávání *.MP3, *.WAV"
        Me.lblPathsMP3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPathsOGG
        '
        Me.btnPathsOGG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPathsOGG.Location = New System.Drawing.Point(210, 31)
        Me.btnPathsOGG.Name = "btnPathsOGG"
        Me.btnPathsOGG.Size = New System.Drawing.Size(24, 20)
        Me.btnPathsOGG.TabIndex = 3
        Me.btnPathsOGG.Text = "..."
        '
        'tbPathsOGG
        '
        Me.tbPathsOGG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbPathsOGG.Location = New System.Drawing.Point(4, 31)
        Me.tbPathsOGG.Name = "tbPathsOGG"
        Me.tbPathsOGG.Size = New System.Drawing.Size(204, 20)
        Me.tbPathsOGG.TabIndex = 2
        Me.tbPathsOGG.Text = ""
        '
        'chkPathsOGG
        '
        Me.chkPathsOGG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPathsOGG.Location = New System.Drawing.Point(5, 15)
        Me.chkPathsOGG.Name = "chkPathsOGG"
        Me.chkPathsOGG.Size = New System.Drawing.Size(216, 16)
        Me.chkPathsOGG.TabIndex = 1
        Me.chkPathsOGG.Text = "Use default"
        '
        'lblPathsOGG
        '
        Me.lblPathsOGG.Location = New System.Drawing.Point(4, 0)
        Me.lblPathsOGG.Name = "lblPathsOGG"
        Me.lblPathsOGG.Size = New System.Drawing.Size(232, 16)
        Me.lblPathsOGG.TabIndex = 0
        Me.lblPathsOGG.Text = "Program pro přehrávání *.OGG"
        Me.lblPathsOGG.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlOthers
        '
        Me.pnlOthers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOthers.Controls.Add(Me.grpInfoHeaders)
        Me.pnlOthers.Controls.Add(Me.cbStartupFile)
        Me.pnlOthers.Controls.Add(Me.lblStartupFile)
        Me.pnlOthers.Controls.Add(Me.chkDLGPaths)
        Me.pnlOthers.Controls.Add(Me.udRecentProjs)
        Me.pnlOthers.Controls.Add(Me.udRecentFiles)
        Me.pnlOthers.Controls.Add(Me.chkSplash)
        Me.pnlOthers.Controls.Add(Me.lblRecentProjs)
        Me.pnlOthers.Controls.Add(Me.lblRecentFiles)
        Me.pnlOthers.Location = New System.Drawing.Point(168, 8)
        Me.pnlOthers.Name = "pnlOthers"
        Me.pnlOthers.Size = New System.Drawing.Size(242, 218)
        Me.pnlOthers.TabIndex = 11
        '
        'grpInfoHeaders
        '
        Me.grpInfoHeaders.Controls.Add(Me.chkInfoHeaders)
        Me.grpInfoHeaders.Controls.Add(Me.rbInfoHeadersEN)
        Me.grpInfoHeaders.Controls.Add(Me.rbInfoHeadersCZ)
        Me.grpInfoHeaders.Location = New System.Drawing.Point(4, 96)
        Me.grpInfoHeaders.Name = "grpInfoHeaders"
        Me.grpInfoHeaders.Size = New System.Drawing.Size(232, 72)
        Me.grpInfoHeaders.TabIndex = 9
        Me.grpInfoHeaders.TabStop = False
        Me.grpInfoHeaders.Text = "Insert file information headers"
        '
        'chkInfoHeaders
        '
        Me.chkInfoHeaders.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkInfoHeaders.Location = New System.Drawing.Point(9, 14)
        Me.chkInfoHeaders.Name = "chkInfoHeaders"
        Me.chkInfoHeaders.Size = New System.Drawing.Size(212, 16)
        Me.chkInfoHeaders.TabIndex = 9
        Me.chkInfoHeaders.Text = "Enabled"
        '
        'rbInfoHeadersEN
        '
        Me.rbInfoHeadersEN.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbInfoHeadersEN.Location = New System.Drawing.Point(8, 52)
        Me.rbInfoHeadersEN.Name = "rbInfoHeadersEN"
        Me.rbInfoHeadersEN.Size = New System.Drawing.Size(200, 16)
        Me.rbInfoHeadersEN.TabIndex = 1
        Me.rbInfoHeadersEN.Text = "English"
        '
        'rbInfoHeadersCZ
        '
        Me.rbInfoHeadersCZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbInfoHeadersCZ.Location = New System.Drawing.Point(8, 33)
        Me.rbInfoHeadersCZ.Name = "rbInfoHeadersCZ"
        Me.rbInfoHeadersCZ.Size = New System.Drawing.Size(200, 16)
        Me.rbInfoHeadersCZ.TabIndex = 0
        Me.rbInfoHeadersCZ.Text = "Czech"
        '
        'cbStartupFile
        '
        Me.cbStartupFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStartupFile.DropDownWidth = 135
        Me.cbStartupFile.Location = New System.Drawing.Point(114, 190)
        Me.cbStartupFile.Name = "cbStartupFile"
        Me.cbStartupFile.Size = New System.Drawing.Size(120, 21)
        Me.cbStartupFile.TabIndex = 7
        '
        'lblStartupFile
        '
        Me.lblStartupFile.AutoSize = True
        Me.lblStartupFile.Location = New System.Drawing.Point(8, 195)
        Me.lblStartupFile.Name = "lblStartupFile"
        Me.lblStartupFile.Size = New System.Drawing.Size(80, 16)
        Me.lblStartupFile.TabIndex = 6
        Me.lblStartupFile.Text = "File On Startup"
        '
        'chkDLGPaths
        '
        Me.chkDLGPaths.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDLGPaths.Location = New System.Drawing.Point(8, 46)
        Me.chkDLGPaths.Name = "chkDLGPaths"
        Me.chkDLGPaths.Size = New System.Drawing.Size(224, 48)
        Me.chkDLGPaths.TabIndex = 5
        Me.chkDLGPaths.Text = "Separate File Paths"
        '
        'udRecentProjs
        '
        Me.udRecentProjs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.udRecentProjs.Location = New System.Drawing.Point(200, 22)
        Me.udRecentProjs.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.udRecentProjs.Name = "udRecentProjs"
        Me.udRecentProjs.Size = New System.Drawing.Size(32, 20)
        Me.udRecentProjs.TabIndex = 4
        Me.udRecentProjs.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'udRecentFiles
        '
        Me.udRecentFiles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.udRecentFiles.Location = New System.Drawing.Point(200, 3)
        Me.udRecentFiles.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.udRecentFiles.Name = "udRecentFiles"
        Me.udRecentFiles.Size = New System.Drawing.Size(32, 20)
        Me.udRecentFiles.TabIndex = 3
        Me.udRecentFiles.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'chkSplash
        '
        Me.chkSplash.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkSplash.Location = New System.Drawing.Point(8, 170)
        Me.chkSplash.Name = "chkSplash"
        Me.chkSplash.Size = New System.Drawing.Size(224, 16)
        Me.chkSplash.TabIndex = 2
        Me.chkSplash.Text = "Splash Screen"
        '
        'lblRecentProjs
        '
        Me.lblRecentProjs.AutoSize = True
        Me.lblRecentProjs.Location = New System.Drawing.Point(8, 26)
        Me.lblRecentProjs.Name = "lblRecentProjs"
        Me.lblRecentProjs.Size = New System.Drawing.Size(84, 16)
        Me.lblRecentProjs.TabIndex = 1
        Me.lblRecentProjs.Text = "Recent Projects"
        '
        'lblRecentFiles
        '
        Me.lblRecentFiles.AutoSize = True
        Me.lblRecentFiles.Location = New System.Drawing.Point(8, 3)
        Me.lblRecentFiles.Name = "lblRecentFiles"
        Me.lblRecentFiles.Size = New System.Drawing.Size(67, 16)
        Me.lblRecentFiles.TabIndex = 0
        Me.lblRecentFiles.Text = "Recent Files"
        '
        'chkAssocPBO
        '
        Me.chkAssocPBO.Location = New System.Drawing.Point(8, 192)
        Me.chkAssocPBO.Name = "chkAssocPBO"
        Me.chkAssocPBO.Size = New System.Drawing.Size(224, 16)
        Me.chkAssocPBO.TabIndex = 7
        Me.chkAssocPBO.Text = ".PBO"
        '
        'frmUIOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(418, 263)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSaveExit)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.pnlAssoc)
        Me.Controls.Add(Me.pnlCC)
        Me.Controls.Add(Me.pnlQKM)
        Me.Controls.Add(Me.pnlSH)
        Me.Controls.Add(Me.pnlOthers)
        Me.Controls.Add(Me.pnlCommon)
        Me.Controls.Add(Me.pnlLangs)
        Me.Controls.Add(Me.pnlPaths)
        Me.DockPadding.All = 6
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUIOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.pnlCommon.ResumeLayout(False)
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSH.ResumeLayout(False)
        Me.pnlLangs.ResumeLayout(False)
        Me.grpHelps.ResumeLayout(False)
        Me.pnlQKM.ResumeLayout(False)
        Me.pnlCC.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.pnlAssoc.ResumeLayout(False)
        Me.pnlPaths.ResumeLayout(False)
        Me.pnlOthers.ResumeLayout(False)
        Me.grpInfoHeaders.ResumeLayout(False)
        CType(Me.udRecentProjs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udRecentFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
