Partial Class frmUIOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkAssocPBO As System.Windows.Forms.CheckBox
    Friend WithEvents lblFixedPitch As System.Windows.Forms.Label
    Friend WithEvents cbFonts As System.Windows.Forms.ComboBox
    Friend WithEvents nudFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFontPreview As System.Windows.Forms.Label
    Friend WithEvents chkVerifyClosingApp As System.Windows.Forms.CheckBox
    Friend WithEvents chkQKMShowInQuotes As System.Windows.Forms.CheckBox
    Friend WithEvents rbInfoHeadersEN As System.Windows.Forms.RadioButton
    Friend WithEvents rbInfoHeadersCZ As System.Windows.Forms.RadioButton
    Friend WithEvents chkInfoHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents grpInfoHeaders As System.Windows.Forms.GroupBox
    Friend WithEvents chkPathsJPG As System.Windows.Forms.CheckBox
    Friend WithEvents tbPathsJPG As System.Windows.Forms.TextBox
    Friend WithEvents btnPathsJPG As System.Windows.Forms.Button
    Friend WithEvents btnPathsPAA As System.Windows.Forms.Button
    Friend WithEvents btnPathsMP3 As System.Windows.Forms.Button
    Friend WithEvents chkPathsPAA As System.Windows.Forms.CheckBox
    Friend WithEvents tbPathsPAA As System.Windows.Forms.TextBox
    Friend WithEvents chkPathsMP3 As System.Windows.Forms.CheckBox
End Class
