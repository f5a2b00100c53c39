' Options dialog for the editor's user-interface settings. The constructor hands a working
' CUIProperties object to the global settings' CloneMe, then sets up tooltips, strings and fonts,
' and shows the font size held in that object. It then tags each tree node with the panel it
' stands for and calls SwitchPanel. The m_bLoading flag stays True for the whole constructor and
' is cleared only as its last step.
#Region "Usings "

Imports Microsoft
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports Microsoft.Win32

Imports VB = Microsoft.VisualBasic

#End Region ' Usings

Partial Public Class frmUIOptions
    Inherits System.Windows.Forms.Form

#Region "Winform Designer Generated Code"
    ''' <summary>
    ''' WithEvents on these control fields lets handler methods bind to them with Handles clauses,
    ''' and moves those handlers when a field is assigned a new control.
    ''' </summary>
    Friend WithEvents chkSHCommentsOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbStartupFile As System.Windows.Forms.ComboBox
    Friend WithEvents lblStartupFile As System.Windows.Forms.Label
    Friend WithEvents pbColorIncorrect As System.Windows.Forms.PictureBox
    Friend WithEvents pbColorQuotes As System.Windows.Forms.PictureBox
    Friend WithEvents pbColorComment As System.Windows.Forms.PictureBox
    Friend WithEvents lblColorIncorrect As System.Windows.Forms.Label
    Friend WithEvents lblColorQuotes As System.Windows.Forms.Label
    Friend WithEvents lblColorComment As System.Windows.Forms.Label
    Friend WithEvents rbSignfHandlCheck As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbPathsMP3 As System.Windows.Forms.TextBox
    Friend WithEvents btnPathsOGG As System.Windows.Forms.Button
    Friend WithEvents tbPathsOGG As System.Windows.Forms.TextBox
    Friend WithEvents chkPathsOGG As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblPathsJPG As System.Windows.Forms.Label
    Friend WithEvents lblPathsPAA As System.Windows.Forms.Label
    Friend WithEvents lblPathsMP3 As System.Windows.Forms.Label
    Friend WithEvents lblPathsOGG As System.Windows.Forms.Label
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents chkFirstChar1 As System.Windows.Forms.CheckBox
    Friend WithEvents rbQKMOneChar As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' One open-file dialog field for the form, separate from the colour picker declared further
    ''' down.
    ''' </summary>
    Friend WithEvents OFDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents rbQKMTwoChars As System.Windows.Forms.RadioButton
    Friend WithEvents rbQKMThreeChars As System.Windows.Forms.RadioButton
    Friend WithEvents rbQKMDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents chkAssocCPP As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssocCSV As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssocEXT As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssocSQM As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssocSQF As System.Windows.Forms.CheckBox
    Friend WithEvents chkAssocSQS As System.Windows.Forms.CheckBox
#End Region

    ''' <summary>
    ''' Container for designer-created components; Dispose releases it only when it is not Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    'to remember a panel
    Dim m_CurPanel As Panel
    'to remember a temporary UI settings
    Dim m_TmpUI As New CUIProperties
    'tooltips
    Dim m_TTT As ToolTip
    ''' <summary>
    ''' Each node's Tag holds the Panel it stands for, assigned in the constructor; nodes keep no
    ''' other link to their panel.
    ''' </summary>
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    'allows us to change the FILE_ASSOCIATION
    Dim m_SysFileAssoc As FILES_ASSOCIATION
    ''' <summary>
    ''' Second FILES_ASSOCIATION value, held beside m_SysFileAssoc.
    ''' </summary>
    Dim m_FormFileAssoc As FILES_ASSOCIATION
    ' the localized fonts
    Private m_LocaleFonts As SHEditBox.GDIFont.LocaleFonts
    ''' <summary>
    ''' True from field initialization until the constructor's final statement, so it covers every
    ''' step of setup, including setting the font size value and the first SwitchPanel call.
    ''' </summary>
    Dim m_bLoading As Boolean = True
    Friend WithEvents btnSaveExit As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents pnlCommon As System.Windows.Forms.Panel
    Friend WithEvents pnlSH As System.Windows.Forms.Panel
    Friend WithEvents lblAssocTitle As System.Windows.Forms.Label
    Friend WithEvents imgL As System.Windows.Forms.ImageList
    Friend WithEvents pnlLangs As System.Windows.Forms.Panel
    Friend WithEvents rbCZ As System.Windows.Forms.RadioButton
    Friend WithEvents rbENG As System.Windows.Forms.RadioButton
    Friend WithEvents grpHelps As System.Windows.Forms.GroupBox
    Friend WithEvents chkUnderlineIncorrect As System.Windows.Forms.CheckBox
    Friend WithEvents pbColorLabel As System.Windows.Forms.PictureBox
    Friend WithEvents pbColorKwd As System.Windows.Forms.PictureBox
    Friend WithEvents lblColorKwd As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents chkDLGPaths As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' NumericUpDown controls for the recent project and file list sizes; their Minimum and Maximum
    ''' bound the values the user can pick.
    ''' </summary>
    Friend WithEvents udRecentProjs As System.Windows.Forms.NumericUpDown
    Friend WithEvents udRecentFiles As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkSplash As System.Windows.Forms.CheckBox
    Friend WithEvents lblRecentProjs As System.Windows.Forms.Label
    Friend WithEvents lblRecentFiles As System.Windows.Forms.Label
    Friend WithEvents lblColorLabel As System.Windows.Forms.Label
    Friend WithEvents chkCasing As System.Windows.Forms.CheckBox
    Friend WithEvents pnlOthers As System.Windows.Forms.Panel
    Friend WithEvents btnFontColor As System.Windows.Forms.Button
    Friend WithEvents lblBckgColor As System.Windows.Forms.Label
    Friend WithEvents btnBckgColor As System.Windows.Forms.Button
    Friend WithEvents lblFontColor As System.Windows.Forms.Label
    Friend WithEvents lblFontSize As System.Windows.Forms.Label
    Friend WithEvents lblFontName As System.Windows.Forms.Label
    Friend WithEvents pnlPaths As System.Windows.Forms.Panel
    Friend WithEvents pnlAssoc As System.Windows.Forms.Panel
    Friend WithEvents pnlCC As System.Windows.Forms.Panel
    Friend WithEvents pnlQKM As System.Windows.Forms.Panel
    ''' <summary>
    ''' Colour picker field, separate from the open-file dialog above.
    ''' </summary>
    Friend WithEvents ColorDlg As System.Windows.Forms.ColorDialog
    Friend WithEvents rbHelpBIS As System.Windows.Forms.RadioButton
    Friend WithEvents chkFirstCHar As System.Windows.Forms.CheckBox
    Friend WithEvents rbHelpCZ As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCasingNoQuotes As System.Windows.Forms.RadioButton
    Friend WithEvents rbCasingAlways As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbCasingNormal As System.Windows.Forms.RadioButton
    Friend WithEvents rbSignfHandlConvert As System.Windows.Forms.RadioButton
    Friend WithEvents rbD As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' The order matters: m_TmpUI is handed to CloneMe before anything reads from it, and every
    ''' node tag is set before SwitchPanel runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The font size shown below is read from m_TmpUI, so this call has to come before that
        ' read.
        modStartUp.UI.CloneMe(m_TmpUI)
        SetToolTips()
        ' Makes the MDI frame held in modStartUp the owner of this dialog.
        Me.Owner = modStartUp.MDIFrame
        LoadStrings()
        LoadFonts()
        ' The box is filled from m_TmpUI, the working copy, and not from modStartUp.UI directly.
        nudFontSize.Value = m_TmpUI.FontSize
        ' Fixed indices assume at least seven top-level nodes, with node 1 having at least two
        ' children; a shorter tree throws ArgumentOutOfRangeException here.
        TreeView1.Nodes(0).Tag = pnlLangs
        TreeView1.Nodes(1).Tag = pnlCommon
        ' Node 1 and its first child both map to pnlCommon, so selecting either one shows the same
        ' panel.
        TreeView1.Nodes(1).Nodes(0).Tag = pnlCommon
        TreeView1.Nodes(1).Nodes(1).Tag = pnlOthers
        TreeView1.Nodes(2).Tag = pnlSH
        TreeView1.Nodes(3).Tag = pnlCC
        TreeView1.Nodes(4).Tag = pnlQKM
        TreeView1.Nodes(5).Tag = pnlAssoc
        TreeView1.Nodes(6).Tag = pnlPaths
        ' Runs after every Tag is assigned, and while m_bLoading is still True.
        SwitchPanel(Nothing)
        ' Cleared last, so m_bLoading reads True during every setup step above.
        m_bLoading = False
    End Sub

    ''' <summary>
    ''' Releases the components container only when disposing is True, which is the explicit Dispose
    ''' path rather than finalization; the base class Dispose runs in both cases.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class ' frmUIOptions
