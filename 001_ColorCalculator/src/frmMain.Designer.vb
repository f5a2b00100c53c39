Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
                m_TTT.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnColor As System.Windows.Forms.Button
    Friend WithEvents grpSelColor As System.Windows.Forms.GroupBox
    Friend WithEvents lblHEX As System.Windows.Forms.Label
    Friend WithEvents lblInt As System.Windows.Forms.Label
    Friend WithEvents tbHEX As System.Windows.Forms.TextBox
    Friend WithEvents tbInt As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents lblRGBA As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ColorDlg As System.Windows.Forms.ColorDialog
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents tbRGBA As System.Windows.Forms.TextBox
    Friend WithEvents tbRGB As System.Windows.Forms.TextBox
    Friend WithEvents pbSelColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblRGB As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnColor = New System.Windows.Forms.Button
        Me.grpSelColor = New System.Windows.Forms.GroupBox
        Me.pbSelColor = New System.Windows.Forms.PictureBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.tbRGBA = New System.Windows.Forms.TextBox
        Me.lblRGBA = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.tbRGB = New System.Windows.Forms.TextBox
        Me.tbInt = New System.Windows.Forms.TextBox
        Me.tbHEX = New System.Windows.Forms.TextBox
        Me.lblRGB = New System.Windows.Forms.Label
        Me.lblInt = New System.Windows.Forms.Label
        Me.lblHEX = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ColorDlg = New System.Windows.Forms.ColorDialog
        Me.grpSelColor.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'btnColor
        '
        Me.btnColor.BackColor = System.Drawing.Color.Gainsboro
        Me.btnColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnColor.Location = New System.Drawing.Point(78, 16)
        Me.btnColor.Name = "btnColor"
        Me.btnColor.Size = New System.Drawing.Size(118, 24)
        Me.btnColor.TabIndex = 1
        Me.btnColor.Text = "&Choose a color"
        '
        'grpSelColor
        '
        Me.grpSelColor.Controls.Add(Me.pbSelColor)
        Me.grpSelColor.Controls.Add(Me.Button4)
        Me.grpSelColor.Controls.Add(Me.tbRGBA)
        Me.grpSelColor.Controls.Add(Me.lblRGBA)
        Me.grpSelColor.Controls.Add(Me.Button3)
        Me.grpSelColor.Controls.Add(Me.Button2)
        Me.grpSelColor.Controls.Add(Me.Button1)
        Me.grpSelColor.Controls.Add(Me.tbRGB)
        Me.grpSelColor.Controls.Add(Me.tbInt)
        Me.grpSelColor.Controls.Add(Me.tbHEX)
        Me.grpSelColor.Controls.Add(Me.lblRGB)
        Me.grpSelColor.Controls.Add(Me.lblInt)
        Me.grpSelColor.Controls.Add(Me.lblHEX)
        Me.grpSelColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.grpSelColor.ForeColor = System.Drawing.SystemColors.Desktop
        Me.grpSelColor.Location = New System.Drawing.Point(4, 48)
        Me.grpSelColor.Name = "grpSelColor"
        Me.grpSelColor.Size = New System.Drawing.Size(266, 166)
        Me.grpSelColor.TabIndex = 2
        Me.grpSelColor.TabStop = False
        Me.grpSelColor.Text = " Selected color"
        '
        'pbSelColor
        '
        Me.pbSelColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbSelColor.Location = New System.Drawing.Point(10, 16)
        Me.pbSelColor.Name = "pbSelColor"
        Me.pbSelColor.Size = New System.Drawing.Size(248, 16)
        Me.pbSelColor.TabIndex = 12
        Me.pbSelColor.TabStop = False
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
        Me.Button4.Location = New System.Drawing.Point(237, 138)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(20, 20)
        Me.Button4.TabIndex = 11
        '
        'tbRGBA
        '
        Me.tbRGBA.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbRGBA.Location = New System.Drawing.Point(8, 138)
        Me.tbRGBA.MaxLength = 37
        Me.tbRGBA.Name = "tbRGBA"
        Me.tbRGBA.Size = New System.Drawing.Size(224, 20)
        Me.tbRGBA.TabIndex = 10
        Me.tbRGBA.Text = ""
        Me.tbRGBA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRGBA
        '
        Me.lblRGBA.AutoSize = True
        Me.lblRGBA.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblRGBA.Location = New System.Drawing.Point(8, 118)
        Me.lblRGBA.Name = "lblRGBA"
        Me.lblRGBA.Size = New System.Drawing.Size(205, 16)
        Me.lblRGBA.TabIndex = 9
        Me.lblRGBA.Text = "RGBA (OFP) format (A = Transparency)"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button3.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
        Me.Button3.Location = New System.Drawing.Point(237, 89)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(20, 20)
        Me.Button3.TabIndex = 8
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.Location = New System.Drawing.Point(237, 65)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(20, 20)
        Me.Button2.TabIndex = 7
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(237, 41)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(20, 20)
        Me.Button1.TabIndex = 6
        '
        'tbRGB
        '
        Me.tbRGB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbRGB.Location = New System.Drawing.Point(136, 89)
        Me.tbRGB.MaxLength = 11
        Me.tbRGB.Name = "tbRGB"
        Me.tbRGB.Size = New System.Drawing.Size(96, 20)
        Me.tbRGB.TabIndex = 5
        Me.tbRGB.Text = ""
        Me.tbRGB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbInt
        '
        Me.tbInt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbInt.Location = New System.Drawing.Point(136, 65)
        Me.tbInt.MaxLength = 8
        Me.tbInt.Name = "tbInt"
        Me.tbInt.Size = New System.Drawing.Size(96, 20)
        Me.tbInt.TabIndex = 4
        Me.tbInt.Text = ""
        Me.tbInt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbHEX
        '
        Me.tbHEX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbHEX.Location = New System.Drawing.Point(136, 41)
        Me.tbHEX.MaxLength = 7
        Me.tbHEX.Name = "tbHEX"
        Me.tbHEX.Size = New System.Drawing.Size(96, 20)
        Me.tbHEX.TabIndex = 3
        Me.tbHEX.Text = ""
        Me.tbHEX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRGB
        '
        Me.lblRGB.AutoSize = True
        Me.lblRGB.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblRGB.Location = New System.Drawing.Point(8, 93)
        Me.lblRGB.Name = "lblRGB"
        Me.lblRGB.Size = New System.Drawing.Size(95, 16)
        Me.lblRGB.TabIndex = 2
        Me.lblRGB.Text = "RGB bytes values"
        '
        'lblInt
        '
        Me.lblInt.AutoSize = True
        Me.lblInt.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblInt.Location = New System.Drawing.Point(8, 66)
        Me.lblInt.Name = "lblInt"
        Me.lblInt.Size = New System.Drawing.Size(70, 16)
        Me.lblInt.TabIndex = 1
        Me.lblInt.Text = "Integer value"
        '
        'lblHEX
        '
        Me.lblHEX.AutoSize = True
        Me.lblHEX.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblHEX.Location = New System.Drawing.Point(8, 43)
        Me.lblHEX.Name = "lblHEX"
        Me.lblHEX.Size = New System.Drawing.Size(125, 16)
        Me.lblHEX.TabIndex = 0
        Me.lblHEX.Text = "HEX value (HTML style)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Label1.Location = New System.Drawing.Point(56, 216)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(163, 14)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Created by Jan Dvorak (jan.dvorak@mail.example)"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(274, 234)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.grpSelColor)
        Me.Controls.Add(Me.btnColor)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = THIS_APP
        Me.grpSelColor.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
