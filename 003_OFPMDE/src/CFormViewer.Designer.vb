Partial Class CFormViewer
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

    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents RTB As System.Windows.Forms.RichTextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CFormViewer))
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.RTB = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.Window
        Me.Splitter1.Location = New System.Drawing.Point(0, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(1, 309)
        Me.Splitter1.TabIndex = 5
        Me.Splitter1.TabStop = False
        '
        'RTB
        '
        Me.RTB.BackColor = System.Drawing.SystemColors.WindowText
        Me.RTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RTB.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.RTB.ForeColor = System.Drawing.Color.Gainsboro
        Me.RTB.Location = New System.Drawing.Point(1, 0)
        Me.RTB.Name = "RTB"
        Me.RTB.Size = New System.Drawing.Size(471, 309)
        Me.RTB.TabIndex = 6
        Me.RTB.Text = ""
        '
        'CFormViewer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(472, 309)
        Me.Controls.Add(Me.RTB)
        Me.Controls.Add(Me.Splitter1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "CFormViewer"
        Me.Text = "OFP MDE - Operation Flashpoint: Scripting Command Info"
        Me.ResumeLayout(False)

    End Sub

End Class
