Partial Class frmTabs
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
    Friend WithEvents ctlTab As System.Windows.Forms.TabControl
    Friend WithEvents btnClose As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTabs))
        Me.ctlTab = New System.Windows.Forms.TabControl()

        Me.btnClose = New System.Windows.Forms.Button()

        Me.SuspendLayout()
        '
        'ctlTab
        '
        Me.ctlTab.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right
        Me.ctlTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.ctlTab.HotTrack = True
        Me.ctlTab.ItemSize = New System.Drawing.Size(0, 22)
        Me.ctlTab.Location = New System.Drawing.Point(0, 2)
        Me.ctlTab.Name = "ctlTab"
        Me.ctlTab.Padding = New System.Drawing.Point(3, 3)
        Me.ctlTab.SelectedIndex = 0
        Me.ctlTab.Size = New System.Drawing.Size(520, 22)
        Me.ctlTab.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(527, 6)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(16, 16)
        Me.btnClose.TabIndex = 1
        '
        'frmTabs
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 22)
        Me.ControlBox = False
        Me.Controls.Add(Me.ctlTab)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmTabs"
        Me.ResumeLayout(False)

    End Sub

End Class
