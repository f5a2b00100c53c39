Partial Public Class frmFindReplace
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        Owner = Nothing
        TopLevel = False

        m_RTB = Nothing
        m_Doc = Nothing
        modStartUp.FindReplaceDlg = Nothing

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlChoices As System.Windows.Forms.Panel
    Friend WithEvents btnChoiceFind As System.Windows.Forms.Button
    Friend WithEvents btnChoiceReplace As System.Windows.Forms.Button
    Friend WithEvents btnChoiceFindInFiles As System.Windows.Forms.Button
    Friend WithEvents btnChoiceReplaceInFiles As System.Windows.Forms.Button
    Friend WithEvents pnlFind As System.Windows.Forms.Panel
    Friend WithEvents lblFind As System.Windows.Forms.Label
    Friend WithEvents lblReplace As System.Windows.Forms.Label
    Friend WithEvents cmbFind As System.Windows.Forms.ComboBox
    Friend WithEvents cmbReplace As System.Windows.Forms.ComboBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnReplace As System.Windows.Forms.Button
    Friend WithEvents ckbWholeWord As System.Windows.Forms.CheckBox
    Friend WithEvents grpDirection As System.Windows.Forms.GroupBox
    Friend WithEvents rbFromStart As System.Windows.Forms.RadioButton
    Friend WithEvents rbDown As System.Windows.Forms.RadioButton
    Friend WithEvents rbUp As System.Windows.Forms.RadioButton
    Friend WithEvents ckbMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents lvwResults As System.Windows.Forms.ListView
    Friend WithEvents hdrDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuLocal As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCheckAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCheckOpened As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClearChecked As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCheckClosed As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenChecked As System.Windows.Forms.MenuItem
    Friend WithEvents btnReplaceAll As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlChoices = New System.Windows.Forms.Panel()
        Me.btnChoiceReplaceInFiles = New System.Windows.Forms.Button()
        Me.btnChoiceFindInFiles = New System.Windows.Forms.Button()
        Me.btnChoiceReplace = New System.Windows.Forms.Button()
        Me.btnChoiceFind = New System.Windows.Forms.Button()
        Me.pnlFind = New System.Windows.Forms.Panel()
        Me.btnReplaceAll = New System.Windows.Forms.Button()
        Me.grpDirection = New System.Windows.Forms.GroupBox()
        Me.rbUp = New System.Windows.Forms.RadioButton()
        Me.rbDown = New System.Windows.Forms.RadioButton()
        Me.rbFromStart = New System.Windows.Forms.RadioButton()
        Me.ckbWholeWord = New System.Windows.Forms.CheckBox()
        Me.ckbMatchCase = New System.Windows.Forms.CheckBox()
        Me.btnReplace = New System.Windows.Forms.Button()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.cmbReplace = New System.Windows.Forms.ComboBox()
        Me.lblReplace = New System.Windows.Forms.Label()
        Me.lblFind = New System.Windows.Forms.Label()
        Me.cmbFind = New System.Windows.Forms.ComboBox()
        Me.lvwResults = New System.Windows.Forms.ListView()
        Me.hdrDescription = New System.Windows.Forms.ColumnHeader()
        Me.mnuLocal = New System.Windows.Forms.ContextMenu()
        Me.mnuCheckAll = New System.Windows.Forms.MenuItem()
        Me.mnuCheckOpened = New System.Windows.Forms.MenuItem()
        Me.mnuCheckClosed = New System.Windows.Forms.MenuItem()
        Me.mnuClearChecked = New System.Windows.Forms.MenuItem()
        Me.mnuOpenChecked = New System.Windows.Forms.MenuItem()
        Me.pnlChoices.SuspendLayout()
        Me.pnlFind.SuspendLayout()
        Me.grpDirection.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlChoices
        '
        Me.pnlChoices.Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.pnlChoices.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlChoices.Controls.Add(Me.btnChoiceReplaceInFiles)
        Me.pnlChoices.Controls.Add(Me.btnChoiceFindInFiles)
        Me.pnlChoices.Controls.Add(Me.btnChoiceReplace)
        Me.pnlChoices.Controls.Add(Me.btnChoiceFind)
        Me.pnlChoices.DockPadding.All = 2
        Me.pnlChoices.Location = New System.Drawing.Point(0, 0)
        Me.pnlChoices.Name = "pnlChoices"
        Me.pnlChoices.Size = New System.Drawing.Size(120, 108)
        Me.pnlChoices.TabIndex = 0
        '
        'btnChoiceReplaceInFiles
        '
        Me.btnChoiceReplaceInFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceReplaceInFiles.Location = New System.Drawing.Point(2, 79)
        Me.btnChoiceReplaceInFiles.Name = "btnChoiceReplaceInFiles"
        Me.btnChoiceReplaceInFiles.Size = New System.Drawing.Size(114, 24)
        Me.btnChoiceReplaceInFiles.TabIndex = 3
        Me.btnChoiceReplaceInFiles.Text = "Replace in Files"
        '
        'btnChoiceFindInFiles
        '
        Me.btnChoiceFindInFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceFindInFiles.Location = New System.Drawing.Point(2, 54)
        Me.btnChoiceFindInFiles.Name = "btnChoiceFindInFiles"
        Me.btnChoiceFindInFiles.Size = New System.Drawing.Size(114, 24)
        Me.btnChoiceFindInFiles.TabIndex = 2
        Me.btnChoiceFindInFiles.Text = "Find in Files"
        '
        'btnChoiceReplace
        '
        Me.btnChoiceReplace.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceReplace.Location = New System.Drawing.Point(2, 29)
        Me.btnChoiceReplace.Name = "btnChoiceReplace"
        Me.btnChoiceReplace.Size = New System.Drawing.Size(114, 24)
        Me.btnChoiceReplace.TabIndex = 1
        Me.btnChoiceReplace.Text = "Replace"
        '
        'btnChoiceFind
        '
        Me.btnChoiceFind.Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnChoiceFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceFind.Location = New System.Drawing.Point(2, 3)
        Me.btnChoiceFind.Name = "btnChoiceFind"
        Me.btnChoiceFind.Size = New System.Drawing.Size(114, 24)
        Me.btnChoiceFind.TabIndex = 0
        Me.btnChoiceFind.Text = "Find"
        '
        'pnlFind
        '
        Me.pnlFind.Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.pnlFind.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFind.Controls.Add(Me.btnReplaceAll)
        Me.pnlFind.Controls.Add(Me.grpDirection)
        Me.pnlFind.Controls.Add(Me.ckbWholeWord)
        Me.pnlFind.Controls.Add(Me.ckbMatchCase)
        Me.pnlFind.Controls.Add(Me.btnReplace)
        Me.pnlFind.Controls.Add(Me.btnFind)
        Me.pnlFind.Controls.Add(Me.cmbReplace)
        Me.pnlFind.Controls.Add(Me.lblReplace)
        Me.pnlFind.Controls.Add(Me.lblFind)
        Me.pnlFind.Controls.Add(Me.cmbFind)
        Me.pnlFind.Location = New System.Drawing.Point(122, 0)
        Me.pnlFind.Name = "pnlFind"
        Me.pnlFind.Size = New System.Drawing.Size(358, 108)
        Me.pnlFind.TabIndex = 1
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReplaceAll.Location = New System.Drawing.Point(290, 47)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Size = New System.Drawing.Size(61, 32)
        Me.btnReplaceAll.TabIndex = 9
        Me.btnReplaceAll.Text = "Replace all"
        Me.btnReplaceAll.Visible = False
        '
        'grpDirection
        '
        Me.grpDirection.Controls.Add(Me.rbUp)
        Me.grpDirection.Controls.Add(Me.rbDown)
        Me.grpDirection.Controls.Add(Me.rbFromStart)
        Me.grpDirection.Location = New System.Drawing.Point(160, 45)
        Me.grpDirection.Name = "grpDirection"
        Me.grpDirection.Size = New System.Drawing.Size(126, 60)
        Me.grpDirection.TabIndex = 8
        Me.grpDirection.TabStop = False
        '
        'rbUp
        '
        Me.rbUp.Location = New System.Drawing.Point(8, 40)
        Me.rbUp.Name = "rbUp"
        Me.rbUp.Size = New System.Drawing.Size(60, 16)
        Me.rbUp.TabIndex = 2
        Me.rbUp.Text = "Up"
        '
        'rbDown
        '
        Me.rbDown.Checked = True
        Me.rbDown.Location = New System.Drawing.Point(8, 24)
        Me.rbDown.Name = "rbDown"
        Me.rbDown.Size = New System.Drawing.Size(60, 16)
        Me.rbDown.TabIndex = 1
        Me.rbDown.TabStop = True
        Me.rbDown.Text = "Down"
        '
        'rbFromStart
        '
        Me.rbFromStart.Location = New System.Drawing.Point(8, 9)
        Me.rbFromStart.Name = "rbFromStart"
        Me.rbFromStart.Size = New System.Drawing.Size(110, 16)
        Me.rbFromStart.TabIndex = 0
        Me.rbFromStart.Text = "From the top"
        '
        'ckbWholeWord
        '
        Me.ckbWholeWord.Location = New System.Drawing.Point(8, 80)
        Me.ckbWholeWord.Name = "ckbWholeWord"
        Me.ckbWholeWord.Size = New System.Drawing.Size(160, 16)
        Me.ckbWholeWord.TabIndex = 7
        Me.ckbWholeWord.Text = "Pouze celá slova"
        '
        'ckbMatchCase
        '
        Me.ckbMatchCase.Location = New System.Drawing.Point(8, 56)
        Me.ckbMatchCase.Name = "ckbMatchCase"
        Me.ckbMatchCase.Size = New System.Drawing.Size(160, 16)
        Me.ckbMatchCase.TabIndex = 6
        Me.ckbMatchCase.Text = "Rozlišovat velikost písmen"
        '
        'btnReplace
        '
        Me.btnReplace.Enabled = False
        Me.btnReplace.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReplace.Location = New System.Drawing.Point(290, 25)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Size = New System.Drawing.Size(61, 20)
        Me.btnReplace.TabIndex = 5
        Me.btnReplace.Text = "Replace"
        '
        'btnFind
        '
        Me.btnFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFind.Location = New System.Drawing.Point(290, 4)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(61, 20)
        Me.btnFind.TabIndex = 4
        Me.btnFind.Text = "Find"
        '
        'cmbReplace
        '
        Me.cmbReplace.Enabled = False
        Me.cmbReplace.Location = New System.Drawing.Point(71, 24)
        Me.cmbReplace.MaxDropDownItems = 15
        Me.cmbReplace.Name = "cmbReplace"
        Me.cmbReplace.Size = New System.Drawing.Size(215, 21)
        Me.cmbReplace.TabIndex = 3
        '
        'lblReplace
        '
        Me.lblReplace.AutoSize = True
        Me.lblReplace.Enabled = False
        Me.lblReplace.Location = New System.Drawing.Point(2, 28)
        Me.lblReplace.Name = "lblReplace"
        Me.lblReplace.Size = New System.Drawing.Size(69, 16)
        Me.lblReplace.TabIndex = 2
        Me.lblReplace.Text = "Replace with"
        '
        'lblFind
        '
        Me.lblFind.AutoSize = True
        Me.lblFind.Location = New System.Drawing.Point(2, 8)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(53, 16)
        Me.lblFind.TabIndex = 1
        Me.lblFind.Text = "Find what"
        '
        'cmbFind
        '
        Me.cmbFind.Location = New System.Drawing.Point(71, 4)
        Me.cmbFind.MaxDropDownItems = 15
        Me.cmbFind.Name = "cmbFind"
        Me.cmbFind.Size = New System.Drawing.Size(215, 21)
        Me.cmbFind.TabIndex = 0
        '
        'lvwResults
        '
        Me.lvwResults.Anchor = ((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lvwResults.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvwResults.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwResults.CheckBoxes = True
        Me.lvwResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.hdrDescription})
        Me.lvwResults.ContextMenu = Me.mnuLocal
        Me.lvwResults.FullRowSelect = True
        Me.lvwResults.GridLines = True
        Me.lvwResults.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwResults.LabelWrap = False
        Me.lvwResults.Location = New System.Drawing.Point(2, 112)
        Me.lvwResults.Name = "lvwResults"
        Me.lvwResults.Size = New System.Drawing.Size(478, 128)
        Me.lvwResults.TabIndex = 2
        Me.lvwResults.View = System.Windows.Forms.View.Details
        '
        'hdrDescription
        '
        Me.hdrDescription.Text = "Description"
        Me.hdrDescription.Width = 456
        '
        'mnuLocal
        '
        Me.mnuLocal.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCheckAll, Me.mnuCheckOpened, Me.mnuCheckClosed, Me.mnuClearChecked, Me.mnuOpenChecked})
        '
        'mnuCheckAll
        '
        Me.mnuCheckAll.Index = 0
        Me.mnuCheckAll.Text = "Check all"
        '
        'mnuCheckOpened
        '
        Me.mnuCheckOpened.Index = 1
        Me.mnuCheckOpened.Text = "Check opened only"
        '
        'mnuCheckClosed
        '
        Me.mnuCheckClosed.Index = 2
        Me.mnuCheckClosed.Text = "Check closed only"
        '
        'mnuClearChecked
        '
        Me.mnuClearChecked.Index = 3
        Me.mnuClearChecked.Text = "Clear checked"
        '
        'mnuOpenChecked
        '
        Me.mnuOpenChecked.Index = 4
        Me.mnuOpenChecked.Text = "Open checked"
        '
        'frmFindReplace
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(482, 242)
        Me.Controls.Add(Me.lvwResults)
        Me.Controls.Add(Me.pnlFind)
        Me.Controls.Add(Me.pnlChoices)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFindReplace"
        Me.ShowInTaskbar = False
        Me.Text = "Find & Replace"
        Me.pnlChoices.ResumeLayout(False)
        Me.pnlFind.ResumeLayout(False)
        Me.grpDirection.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
