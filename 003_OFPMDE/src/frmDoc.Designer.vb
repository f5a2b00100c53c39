Partial Class frmDoc

    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbQKM As System.Windows.Forms.ListBox
    Public WithEvents RTB As SHEditBox.RTB
    Friend WithEvents mnucCH As System.Windows.Forms.ContextMenu
    Friend WithEvents mnucCHExplain As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RTB = New SHEditBox.RTB()
        Me.mnucCH = New System.Windows.Forms.ContextMenu()
        Me.mnucCHExplain = New System.Windows.Forms.MenuItem()
        Me.lbQKM = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.RTB)
        Me.Panel1.Controls.Add(Me.lbQKM)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.DockPadding.All = 3
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1024, 768)
        Me.Panel1.TabIndex = 0
        '
        'RTB
        '
        Me.RTB.AcceptsTab = True
        Me.RTB.BackColor = System.Drawing.SystemColors.Window
        Me.RTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RTB.ContextMenu = Me.mnucCH
        Me.RTB.DetectUrls = False
        Me.RTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTB.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.RTB.Location = New System.Drawing.Point(3, 3)
        Me.RTB.Name = "RTB"
        Me.RTB.Size = New System.Drawing.Size(1014, 758)
        Me.RTB.TabIndex = 1
        Me.RTB.Text = ""
        Me.RTB.Visible = False
        Me.RTB.WordWrap = False
        '
        'mnucCH
        '
        Me.mnucCH.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnucCHExplain})
        '
        'mnucCHExplain
        '
        Me.mnucCHExplain.Index = 0
        Me.mnucCHExplain.Text = "Explain Command"
        '
        'lbQKM
        '
        Me.lbQKM.BackColor = System.Drawing.Color.Ivory
        Me.lbQKM.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbQKM.Location = New System.Drawing.Point(126, 72)
        Me.lbQKM.Name = "lbQKM"
        Me.lbQKM.Size = New System.Drawing.Size(150, 160)
        Me.lbQKM.TabIndex = 0
        Me.lbQKM.TabStop = False
        Me.lbQKM.Visible = False
        '
        'frmDoc
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmDoc"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
