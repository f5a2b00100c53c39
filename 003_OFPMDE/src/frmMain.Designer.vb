Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.DateTime

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Splitter1 resizes pnlLeft because it is added to Controls just before pnlLeft, so it docks
    ''' right after pnlLeft. The Controls.Add order in InitializeComponent sets the docking order,
    ''' so keep each splitter next to its panel there. Unlike the other controls, it is Public, not
    ''' Friend.
    ''' </summary>
    Public WithEvents Splitter1 As System.Windows.Forms.Splitter

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileNew = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFile = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileSQS = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileSQF = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileEXT = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileCSV = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileCPP = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileHTM = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileOTH = New System.Windows.Forms.MenuItem
        Me.mnuFileNewFileInProj = New System.Windows.Forms.MenuItem
        Me.mnuFileNewProj = New System.Windows.Forms.MenuItem
        Me.mnuFileOpenProj = New System.Windows.Forms.MenuItem
        Me.mnuFileOpenFile = New System.Windows.Forms.MenuItem
        Me.mnuFileSep1 = New System.Windows.Forms.MenuItem
        Me.mnuFileSave = New System.Windows.Forms.MenuItem
        Me.mnuFileSaveAs = New System.Windows.Forms.MenuItem
        Me.mnuFileSep2 = New System.Windows.Forms.MenuItem
        Me.mnuFileCloseFile = New System.Windows.Forms.MenuItem
        Me.mnuFileCloseProj = New System.Windows.Forms.MenuItem
        Me.mnuFileSep3 = New System.Windows.Forms.MenuItem
        Me.mnuFilePrint = New System.Windows.Forms.MenuItem
        Me.mnuFileSep4 = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.mnuFileSep5 = New System.Windows.Forms.MenuItem
        Me.mnuFileRecentFiles = New System.Windows.Forms.MenuItem
        Me.mnuFileRecentProjs = New System.Windows.Forms.MenuItem
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuEditUndo = New System.Windows.Forms.MenuItem
        Me.mnuEditRedo = New System.Windows.Forms.MenuItem
        Me.mnuEditSep1 = New System.Windows.Forms.MenuItem
        Me.mnuEditCopy = New System.Windows.Forms.MenuItem
        Me.mnuEditCut = New System.Windows.Forms.MenuItem
        Me.mnuEditPaste = New System.Windows.Forms.MenuItem
        Me.mnuEdiClearClpbrd = New System.Windows.Forms.MenuItem
        Me.mnuEditSep2 = New System.Windows.Forms.MenuItem
        Me.mnuEditSelectAll = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.mnuEditFindReplace = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuViewLeftPane = New System.Windows.Forms.MenuItem
        Me.mnuViewRightPane = New System.Windows.Forms.MenuItem
        Me.mnuViewBottomPane = New System.Windows.Forms.MenuItem
        Me.mnuTools = New System.Windows.Forms.MenuItem
        Me.mnuToolsDebug = New System.Windows.Forms.MenuItem
        Me.mnuToolsPBO = New System.Windows.Forms.MenuItem
        Me.mnuToolsColorCalc = New System.Windows.Forms.MenuItem
        Me.mnuToolsSep1 = New System.Windows.Forms.MenuItem
        Me.mnuToolsOptions = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuHelpOFP = New System.Windows.Forms.MenuItem
        Me.mnuHelpBIS = New System.Windows.Forms.MenuItem
        Me.mnuHelpMDE = New System.Windows.Forms.MenuItem
        Me.mnuHelpSep1 = New System.Windows.Forms.MenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.tbBtnFileNew = New System.Windows.Forms.ToolBarButton
        Me.tbBtnFileOpen = New System.Windows.Forms.ToolBarButton
        Me.tbBtnFileSave = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbBtnProjNew = New System.Windows.Forms.ToolBarButton
        Me.tbBtnProjOpen = New System.Windows.Forms.ToolBarButton
        Me.tbBtnProjSave = New System.Windows.Forms.ToolBarButton
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbBtnCopy = New System.Windows.Forms.ToolBarButton
        Me.tbBtnPaste = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbBtnFind = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbBtnOptions = New System.Windows.Forms.ToolBarButton
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton
        Me.tbBtnDebug = New System.Windows.Forms.ToolBarButton
        Me.tbBtnColorCalc = New System.Windows.Forms.ToolBarButton
        Me.tbBtnPBO = New System.Windows.Forms.ToolBarButton
        Me.ilTB = New System.Windows.Forms.ImageList(Me.components)
        Me.sb = New System.Windows.Forms.StatusBar
        Me.sbPaneFile = New System.Windows.Forms.StatusBarPanel
        Me.sbPaneSize = New System.Windows.Forms.StatusBarPanel
        Me.sbPaneLines = New System.Windows.Forms.StatusBarPanel
        Me.pnlLeft = New System.Windows.Forms.Panel
        Me.btnLeftClose = New System.Windows.Forms.Button
        Me.tvwProj = New System.Windows.Forms.TreeView
        Me.mnucProjects = New System.Windows.Forms.ContextMenu
        Me.mnucProjsUnpack = New System.Windows.Forms.MenuItem
        Me.mnucProjsPack = New System.Windows.Forms.MenuItem
        Me.mnucProjsDecode = New System.Windows.Forms.MenuItem
        Me.mnucProjsOpen = New System.Windows.Forms.MenuItem
        Me.mnucProjsSep1 = New System.Windows.Forms.MenuItem
        Me.mnucProjsRename = New System.Windows.Forms.MenuItem
        Me.mnucProjsDelete = New System.Windows.Forms.MenuItem
        Me.mnucProjsDuplicate = New System.Windows.Forms.MenuItem
        Me.mnucProjsNewFolder = New System.Windows.Forms.MenuItem
        Me.mnucProjsSep2 = New System.Windows.Forms.MenuItem
        Me.mnucProjsCopy = New System.Windows.Forms.MenuItem
        Me.mnucProjsPaste = New System.Windows.Forms.MenuItem
        Me.ilTVWProj = New System.Windows.Forms.ImageList(Me.components)
        Me.btnLeftCaption = New System.Windows.Forms.Button
        Me.OFDlg = New System.Windows.Forms.OpenFileDialog
        Me.SFDlg = New System.Windows.Forms.SaveFileDialog
        Me.pnlRight = New System.Windows.Forms.Panel
        Me.btnRightClose = New System.Windows.Forms.Button
        Me.btnRightCaption = New System.Windows.Forms.Button
        Me.tabEXT = New System.Windows.Forms.TabControl
        Me.tpLabels = New System.Windows.Forms.TabPage
        Me.lvwLabels = New System.Windows.Forms.ListView
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.tpTemplates = New System.Windows.Forms.TabPage
        Me.tvwTemplates = New System.Windows.Forms.TreeView
        Me.tpClasses = New System.Windows.Forms.TabPage
        Me.tvwStruct = New System.Windows.Forms.TreeView
        Me.mnucClasses = New System.Windows.Forms.ContextMenu
        Me.mnucClassesParent = New System.Windows.Forms.MenuItem
        Me.mnucClassesRoot = New System.Windows.Forms.MenuItem
        Me.mnucClassesBase = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnucClassesLastItem = New System.Windows.Forms.MenuItem
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.lvwErrors = New System.Windows.Forms.ListView
        Me.Description = New System.Windows.Forms.ColumnHeader
        Me.Splitter3 = New System.Windows.Forms.Splitter
        Me.FBDlg = New System.Windows.Forms.FolderBrowserDialog
        Me.btnDummy = New System.Windows.Forms.Button
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.mnucProjsNewFile = New System.Windows.Forms.MenuItem
        Me.PrintDLG = New System.Windows.Forms.PrintDialog
        CType(Me.sbPaneFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbPaneSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbPaneLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLeft.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.tabEXT.SuspendLayout()
        Me.tpLabels.SuspendLayout()
        Me.tpTemplates.SuspendLayout()
        Me.tpClasses.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, _
                                                                             Me.mnuEdit, _
                                                                             Me.mnuView, _
                                                                             Me.mnuTools, _
                                                                             Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNew, _
                                                                           Me.mnuFileOpenProj, _
                                                                           Me.mnuFileOpenFile, _
                                                                           Me.mnuFileSep1, _
                                                                           Me.mnuFileSave, _
                                                                           Me.mnuFileSaveAs, _
                                                                           Me.mnuFileSep2, _
                                                                           Me.mnuFileCloseFile, _
                                                                           Me.mnuFileCloseProj, _
                                                                           Me.mnuFileSep3, _
                                                                           Me.mnuFilePrint, _
                                                                           Me.mnuFileSep4, _
                                                                           Me.mnuFileExit, _
                                                                           Me.mnuFileSep5, _
                                                                           Me.mnuFileRecentFiles, _
                                                                           Me.mnuFileRecentProjs})
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Index = 0
        Me.mnuFileNew.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNewFile, _
                                                                               Me.mnuFileNewFileInProj, _
                                                                               Me.mnuFileNewProj})
        Me.mnuFileNew.Text = "New"
        '
        'mnuFileNewFile
        '
        Me.mnuFileNewFile.Index = 0
        Me.mnuFileNewFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNewFileSQS, _
                                                                                   Me.mnuFileNewFileSQF, _
                                                                                   Me.mnuFileNewFileEXT, _
                                                                                   Me.mnuFileNewFileCSV, _
                                                                                   Me.mnuFileNewFileCPP, _
                                                                                   Me.mnuFileNewFileHTM, _
                                                                                   Me.mnuFileNewFileOTH})
        Me.mnuFileNewFile.Text = "File"
        '
        'mnuFileNewFileSQS
        '
        Me.mnuFileNewFileSQS.Index = 0
        Me.mnuFileNewFileSQS.Text = "*.SQS"
        '
        'mnuFileNewFileSQF
        '
        Me.mnuFileNewFileSQF.Index = 1
        Me.mnuFileNewFileSQF.Text = "*.SQF"
        '
        'mnuFileNewFileEXT
        '
        Me.mnuFileNewFileEXT.Index = 2
        Me.mnuFileNewFileEXT.Text = "*.EXT"
        '
        'mnuFileNewFileCSV
        '
        Me.mnuFileNewFileCSV.Index = 3
        Me.mnuFileNewFileCSV.Text = "*.CSV"
        '
        'mnuFileNewFileCPP
        '
        Me.mnuFileNewFileCPP.Index = 4
        Me.mnuFileNewFileCPP.Text = "*.CPP"
        '
        'mnuFileNewFileHTM
        '
        Me.mnuFileNewFileHTM.Index = 5
        Me.mnuFileNewFileHTM.Text = "*.HTM"
        '
        'mnuFileNewFileOTH
        '
        Me.mnuFileNewFileOTH.Index = 6
        Me.mnuFileNewFileOTH.Text = "Other"
        '
        'mnuFileNewFileInProj
        '
        Me.mnuFileNewFileInProj.Index = 1
        Me.mnuFileNewFileInProj.Text = "File in project ..."
        '
        'mnuFileNewProj
        '
        Me.mnuFileNewProj.Index = 2
        Me.mnuFileNewProj.Text = "Proj"
        '
        'mnuFileOpenProj
        '
        Me.mnuFileOpenProj.Index = 1
        Me.mnuFileOpenProj.Text = "Open Poject"
        '
        'mnuFileOpenFile
        '
        Me.mnuFileOpenFile.Index = 2
        Me.mnuFileOpenFile.Text = "Open File"
        '
        'mnuFileSep1
        '
        Me.mnuFileSep1.Index = 3
        Me.mnuFileSep1.Text = "-"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Index = 4
        Me.mnuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuFileSave.Text = "Save File"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Index = 5
        Me.mnuFileSaveAs.Text = "Save File As"
        '
        'mnuFileSep2
        '
        Me.mnuFileSep2.Index = 6
        Me.mnuFileSep2.Text = "-"
        '
        'mnuFileCloseFile
        '
        Me.mnuFileCloseFile.Index = 7
        Me.mnuFileCloseFile.Text = "Close File"
        '
        'mnuFileCloseProj
        '
        Me.mnuFileCloseProj.Index = 8
        Me.mnuFileCloseProj.Text = "Close Project"
        '
        'mnuFileSep3
        '
        Me.mnuFileSep3.Index = 9
        Me.mnuFileSep3.Text = "-"
        '
        'mnuFilePrint
        '
        Me.mnuFilePrint.Index = 10
        Me.mnuFilePrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.mnuFilePrint.Text = "Print"
        '
        'mnuFileSep4
        '
        Me.mnuFileSep4.Index = 11
        Me.mnuFileSep4.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 12
        Me.mnuFileExit.Text = "&Close"
        '
        'mnuFileSep5
        '
        Me.mnuFileSep5.Index = 13
        Me.mnuFileSep5.Text = "-"
        Me.mnuFileSep5.Visible = False
        '
        'mnuFileRecentFiles
        '
        Me.mnuFileRecentFiles.Index = 14
        Me.mnuFileRecentFiles.Text = "Recent Files"
        Me.mnuFileRecentFiles.Visible = False
        '
        'mnuFileRecentProjs
        '
        Me.mnuFileRecentProjs.Index = 15
        Me.mnuFileRecentProjs.Text = "Recent Projects"
        Me.mnuFileRecentProjs.Visible = False
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditUndo, _
                                                                           Me.mnuEditRedo, _
                                                                           Me.mnuEditSep1, _
                                                                           Me.mnuEditCopy, _
                                                                           Me.mnuEditCut, _
                                                                           Me.mnuEditPaste, _
                                                                           Me.mnuEdiClearClpbrd, _
                                                                           Me.mnuEditSep2, _
                                                                           Me.mnuEditSelectAll, _
                                                                           Me.MenuItem7, _
                                                                           Me.mnuEditFindReplace})
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditUndo
        '
        Me.mnuEditUndo.Index = 0
        Me.mnuEditUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.mnuEditUndo.Text = "Undo"
        '
        'mnuEditRedo
        '
        Me.mnuEditRedo.Index = 1
        Me.mnuEditRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ
        Me.mnuEditRedo.Text = "Redo"
        '
        'mnuEditSep1
        '
        Me.mnuEditSep1.Index = 2
        Me.mnuEditSep1.Text = "-"
        '
        'mnuEditCopy
        '
        Me.mnuEditCopy.Index = 3
        Me.mnuEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.mnuEditCopy.Text = "Copy"
        '
        'mnuEditCut
        '
        Me.mnuEditCut.Index = 4
        Me.mnuEditCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.mnuEditCut.Text = "Cut"
        '
        'mnuEditPaste
        '
        Me.mnuEditPaste.Index = 5
        Me.mnuEditPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.mnuEditPaste.Text = "Paste"
        '
        'mnuEdiClearClpbrd
        '
        Me.mnuEdiClearClpbrd.Index = 6
        Me.mnuEdiClearClpbrd.Text = "Clear Clipboard"
        '
        'mnuEditSep2
        '
        Me.mnuEditSep2.Index = 7
        Me.mnuEditSep2.Text = "-"
        '
        'mnuEditSelectAll
        '
        Me.mnuEditSelectAll.Index = 8
        Me.mnuEditSelectAll.Text = "Select all"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 9
        Me.MenuItem7.Text = "-"
        '
        'mnuEditFindReplace
        '
        Me.mnuEditFindReplace.Index = 10
        Me.mnuEditFindReplace.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.mnuEditFindReplace.Text = "Find && Replace"
        '
        'mnuView
        '
        Me.mnuView.Index = 2
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuViewLeftPane, _
                                                                           Me.mnuViewRightPane, _
                                                                           Me.mnuViewBottomPane})
        Me.mnuView.Text = "&View"
        '
        'mnuViewLeftPane
        '
        Me.mnuViewLeftPane.Index = 0
        Me.mnuViewLeftPane.RadioCheck = True
        Me.mnuViewLeftPane.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.mnuViewLeftPane.Text = "Left Pane"
        '
        'mnuViewRightPane
        '
        Me.mnuViewRightPane.Index = 1
        Me.mnuViewRightPane.RadioCheck = True
        Me.mnuViewRightPane.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.mnuViewRightPane.Text = "Right Pane"
        '
        'mnuViewBottomPane
        '
        Me.mnuViewBottomPane.Index = 2
        Me.mnuViewBottomPane.RadioCheck = True
        Me.mnuViewBottomPane.Shortcut = System.Windows.Forms.Shortcut.CtrlB
        Me.mnuViewBottomPane.Text = "Bottom Pane"
        '
        'mnuTools
        '
        Me.mnuTools.Index = 3
        Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuToolsDebug, _
                                                                             Me.mnuToolsPBO, _
                                                                             Me.mnuToolsColorCalc, _
                                                                             Me.mnuToolsSep1, _
                                                                             Me.mnuToolsOptions})
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsDebug
        '
        Me.mnuToolsDebug.Index = 0
        Me.mnuToolsDebug.Text = "Debug Console"
        '
        'mnuToolsPBO
        '
        Me.mnuToolsPBO.Index = 1
        Me.mnuToolsPBO.Text = "PBO Manager ..."
        '
        'mnuToolsColorCalc
        '
        Me.mnuToolsColorCalc.Index = 2
        Me.mnuToolsColorCalc.Text = "Color Calculator"
        '
        'mnuToolsSep1
        '
        Me.mnuToolsSep1.Index = 3
        Me.mnuToolsSep1.Text = "-"
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.Index = 4
        Me.mnuToolsOptions.Text = "Options"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 4
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpOFP, _
                                                                           Me.mnuHelpBIS, _
                                                                           Me.mnuHelpMDE, _
                                                                           Me.mnuHelpSep1, _
                                                                           Me.mnuHelpAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpOFP
        '
        Me.mnuHelpOFP.Index = 0
        Me.mnuHelpOFP.Text = "OFPEditorHelpCZ"
        '
        'mnuHelpBIS
        '
        Me.mnuHelpBIS.Index = 1
        Me.mnuHelpBIS.Text = "BIS Scripting Commands ..."
        '
        'mnuHelpMDE
        '
        Me.mnuHelpMDE.Index = 2
        Me.mnuHelpMDE.Text = "MDE Help"
        '
        'mnuHelpSep1
        '
        Me.mnuHelpSep1.Index = 3
        Me.mnuHelpSep1.Text = "-"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Index = 4
        Me.mnuHelpAbout.Text = "About OFP MDE ..."
        '
        'ToolBar1
        '
        Me.ToolBar1.AutoSize = False
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbBtnFileNew, _
                                                                               Me.tbBtnFileOpen, _
                                                                               Me.tbBtnFileSave, _
                                                                               Me.tbSep1, _
                                                                               Me.tbBtnProjNew, _
                                                                               Me.tbBtnProjOpen, _
                                                                               Me.tbBtnProjSave, _
                                                                               Me.tbSep2, _
                                                                               Me.tbBtnCopy, _
                                                                               Me.tbBtnPaste, _
                                                                               Me.tbSep3, _
                                                                               Me.tbBtnFind, _
                                                                               Me.tbSep4, _
                                                                               Me.tbBtnOptions, _
                                                                               Me.tbSep5, _
                                                                               Me.tbBtnDebug, _
                                                                               Me.tbBtnColorCalc, _
                                                                               Me.tbBtnPBO})
        Me.ToolBar1.ButtonSize = New System.Drawing.Size(16, 16)
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = Me.ilTB
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(632, 28)
        Me.ToolBar1.TabIndex = 1
        '
        'tbBtnFileNew
        '
        Me.tbBtnFileNew.ImageIndex = 0
        Me.tbBtnFileNew.Tag = "tbBtnFileNew"
        '
        'tbBtnFileOpen
        '
        Me.tbBtnFileOpen.ImageIndex = 1
        Me.tbBtnFileOpen.Tag = "tbBtnFileOpen"
        '
        'tbBtnFileSave
        '
        Me.tbBtnFileSave.ImageIndex = 2
        Me.tbBtnFileSave.Tag = "tbBtnFileSave"
        '
        'tbSep1
        '
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbBtnProjNew
        '
        Me.tbBtnProjNew.ImageIndex = 14
        Me.tbBtnProjNew.Tag = "tbBtnProjNew"
        '
        'tbBtnProjOpen
        '
        Me.tbBtnProjOpen.ImageIndex = 3
        Me.tbBtnProjOpen.Tag = "tbBtnProjOpen"
        '
        'tbBtnProjSave
        '
        Me.tbBtnProjSave.ImageIndex = 4
        Me.tbBtnProjSave.Tag = "tbBtnProjSave"
        '
        'tbSep2
        '
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbBtnCopy
        '
        Me.tbBtnCopy.ImageIndex = 5
        Me.tbBtnCopy.Tag = "tbBtnCopy"
        '
        'tbBtnPaste
        '
        Me.tbBtnPaste.ImageIndex = 8
        Me.tbBtnPaste.Tag = "tbBtnPaste"
        '
        'tbSep3
        '
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbBtnFind
        '
        Me.tbBtnFind.ImageIndex = 7
        Me.tbBtnFind.Tag = "tbBtnFind"
        '
        'tbSep4
        '
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbBtnOptions
        '
        Me.tbBtnOptions.ImageIndex = 6
        Me.tbBtnOptions.Tag = "tbBtnOptions"
        '
        'tbSep5
        '
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbBtnDebug
        '
        Me.tbBtnDebug.ImageIndex = 10
        Me.tbBtnDebug.Tag = "tbBtnDebug"
        '
        'tbBtnColorCalc
        '
        Me.tbBtnColorCalc.ImageIndex = 13
        Me.tbBtnColorCalc.Tag = "tbBtnColorCalc"
        '
        'tbBtnPBO
        '
        Me.tbBtnPBO.ImageIndex = 15
        Me.tbBtnPBO.Tag = "tbBtnPBO"
        '
        'ilTB
        '
        Me.ilTB.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilTB.ImageStream = CType(resources.GetObject("ilTB.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTB.TransparentColor = System.Drawing.Color.Transparent
        '
        'sb
        '
        Me.sb.Location = New System.Drawing.Point(0, 417)
        Me.sb.Name = "sb"
        Me.sb.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbPaneFile, _
                                                                         Me.sbPaneSize, _
                                                                         Me.sbPaneLines})
        Me.sb.ShowPanels = True
        Me.sb.Size = New System.Drawing.Size(632, 16)
        Me.sb.TabIndex = 8
        Me.sb.Text = "StatusBar1"
        '
        'sbPaneFile
        '
        Me.sbPaneFile.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbPaneFile.MinWidth = 100
        '
        'sbPaneSize
        '
        Me.sbPaneSize.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbPaneSize.MinWidth = 100
        '
        'sbPaneLines
        '
        Me.sbPaneLines.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbPaneLines.MinWidth = 100
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.btnLeftClose)
        Me.pnlLeft.Controls.Add(Me.tvwProj)
        Me.pnlLeft.Controls.Add(Me.btnLeftCaption)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeft.Location = New System.Drawing.Point(0, 28)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(176, 324)
        Me.pnlLeft.TabIndex = 9
        '
        'btnLeftClose
        '
        Me.btnLeftClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLeftClose.BackColor = System.Drawing.SystemColors.HotTrack
        Me.btnLeftClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLeftClose.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnLeftClose.ForeColor = System.Drawing.SystemColors.Info
        Me.btnLeftClose.Location = New System.Drawing.Point(152, 0)
        Me.btnLeftClose.Name = "btnLeftClose"
        Me.btnLeftClose.Size = New System.Drawing.Size(20, 20)
        Me.btnLeftClose.TabIndex = 2
        Me.btnLeftClose.Text = "X"
        '
        'tvwProj
        '
        Me.tvwProj.AllowDrop = True
        Me.tvwProj.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvwProj.BackColor = System.Drawing.Color.Ivory
        Me.tvwProj.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwProj.ContextMenu = Me.mnucProjects
        Me.tvwProj.HotTracking = True
        Me.tvwProj.ImageList = Me.ilTVWProj
        Me.tvwProj.Location = New System.Drawing.Point(3, 24)
        Me.tvwProj.Name = "tvwProj"
        Me.tvwProj.ShowRootLines = False
        Me.tvwProj.Size = New System.Drawing.Size(170, 299)
        Me.tvwProj.TabIndex = 1
        '
        'mnucProjects
        '
        Me.mnucProjects.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnucProjsUnpack, _
                                                                                 Me.mnucProjsPack, _
                                                                                 Me.mnucProjsDecode, _
                                                                                 Me.mnucProjsOpen, _
                                                                                 Me.mnucProjsSep1, _
                                                                                 Me.mnucProjsRename, _
                                                                                 Me.mnucProjsDelete, _
                                                                                 Me.mnucProjsDuplicate, _
                                                                                 Me.mnucProjsNewFolder, _
                                                                                 Me.mnucProjsNewFile, _
                                                                                 Me.mnucProjsSep2, _
                                                                                 Me.mnucProjsCopy, _
                                                                                 Me.mnucProjsPaste})
        '
        'mnucProjsUnpack
        '
        Me.mnucProjsUnpack.Index = 0
        Me.mnucProjsUnpack.Text = "Unpack ..."
        '
        'mnucProjsPack
        '
        Me.mnucProjsPack.Index = 1
        Me.mnucProjsPack.Text = "Pack ..."
        '
        'mnucProjsDecode
        '
        Me.mnucProjsDecode.Index = 2
        Me.mnucProjsDecode.Text = "Decode"
        '
        'mnucProjsOpen
        '
        Me.mnucProjsOpen.DefaultItem = True
        Me.mnucProjsOpen.Index = 3
        Me.mnucProjsOpen.Text = "Open"
        '
        'mnucProjsSep1
        '
        Me.mnucProjsSep1.Index = 4
        Me.mnucProjsSep1.Text = "-"
        '
        'mnucProjsRename
        '
        Me.mnucProjsRename.Index = 5
        Me.mnucProjsRename.Text = "Rename"
        '
        'mnucProjsDelete
        '
        Me.mnucProjsDelete.Index = 6
        Me.mnucProjsDelete.Text = "Delete"
        '
        'mnucProjsDuplicate
        '
        Me.mnucProjsDuplicate.Index = 7
        Me.mnucProjsDuplicate.Text = "Duplicate"
        '
        'mnucProjsNewFolder
        '
        Me.mnucProjsNewFolder.Index = 8
        Me.mnucProjsNewFolder.Text = "Create new folder"
        '
        'mnucProjsSep2
        '
        Me.mnucProjsSep2.Index = 10
        Me.mnucProjsSep2.Text = "-"
        '
        'mnucProjsCopy
        '
        Me.mnucProjsCopy.Index = 11
        Me.mnucProjsCopy.Text = "Copy to clipboard"
        '
        'mnucProjsPaste
        '
        Me.mnucProjsPaste.Index = 12
        Me.mnucProjsPaste.Text = "Paste"
        '
        'ilTVWProj
        '
        Me.ilTVWProj.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilTVWProj.ImageStream = CType(resources.GetObject("ilTVWProj.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTVWProj.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnLeftCaption
        '
        Me.btnLeftCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLeftCaption.BackColor = System.Drawing.SystemColors.HotTrack
        Me.btnLeftCaption.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLeftCaption.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnLeftCaption.ForeColor = System.Drawing.SystemColors.Info
        Me.btnLeftCaption.Location = New System.Drawing.Point(3, 0)
        Me.btnLeftCaption.Name = "btnLeftCaption"
        Me.btnLeftCaption.Size = New System.Drawing.Size(150, 20)
        Me.btnLeftCaption.TabIndex = 0
        Me.btnLeftCaption.Text = "Button1"
        '
        'OFDlg
        '
        Me.OFDlg.RestoreDirectory = True
        '
        'SFDlg
        '
        Me.SFDlg.Filter = "Soubory scriptů (*.sqs)|*.sqs|Soubory funkcí (*.sqf)|*.sqf|Soubory description (*.e" & _
            "xt)|*.ext|Soubory stringtable (*.csv)|*.csv|HTML soubory (*.htm, *.html)|*.htm;*" & _
            ".html|Všechny soubory (*.*)|*.*"
        Me.SFDlg.RestoreDirectory = True
        '
        'pnlRight
        '
        Me.pnlRight.BackColor = System.Drawing.SystemColors.Control
        Me.pnlRight.Controls.Add(Me.btnRightClose)
        Me.pnlRight.Controls.Add(Me.btnRightCaption)
        Me.pnlRight.Controls.Add(Me.tabEXT)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlRight.Location = New System.Drawing.Point(440, 28)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(192, 324)
        Me.pnlRight.TabIndex = 12
        '
        'btnRightClose
        '
        Me.btnRightClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRightClose.BackColor = System.Drawing.SystemColors.HotTrack
        Me.btnRightClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRightClose.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnRightClose.ForeColor = System.Drawing.SystemColors.Info
        Me.btnRightClose.Location = New System.Drawing.Point(168, 0)
        Me.btnRightClose.Name = "btnRightClose"
        Me.btnRightClose.Size = New System.Drawing.Size(20, 20)
        Me.btnRightClose.TabIndex = 1
        Me.btnRightClose.Text = "X"
        '
        'btnRightCaption
        '
        Me.btnRightCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRightCaption.BackColor = System.Drawing.SystemColors.HotTrack
        Me.btnRightCaption.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRightCaption.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnRightCaption.ForeColor = System.Drawing.SystemColors.Info
        Me.btnRightCaption.Location = New System.Drawing.Point(3, 0)
        Me.btnRightCaption.Name = "btnRightCaption"
        Me.btnRightCaption.Size = New System.Drawing.Size(165, 20)
        Me.btnRightCaption.TabIndex = 0
        Me.btnRightCaption.Text = "File structure"
        '
        'tabEXT
        '
        Me.tabEXT.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabEXT.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tabEXT.Controls.Add(Me.tpLabels)
        Me.tabEXT.Controls.Add(Me.tpTemplates)
        Me.tabEXT.Controls.Add(Me.tpClasses)
        Me.tabEXT.Location = New System.Drawing.Point(3, 24)
        Me.tabEXT.Name = "tabEXT"
        Me.tabEXT.SelectedIndex = 0
        Me.tabEXT.Size = New System.Drawing.Size(185, 299)
        Me.tabEXT.TabIndex = 6
        '
        'tpLabels
        '
        Me.tpLabels.Controls.Add(Me.lvwLabels)
        Me.tpLabels.Location = New System.Drawing.Point(4, 25)
        Me.tpLabels.Name = "tpLabels"
        Me.tpLabels.Size = New System.Drawing.Size(177, 270)
        Me.tpLabels.TabIndex = 0
        Me.tpLabels.Text = "Labels"
        '
        'lvwLabels
        '
        Me.lvwLabels.BackColor = System.Drawing.Color.AliceBlue
        Me.lvwLabels.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwLabels.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lvwLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwLabels.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lvwLabels.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lvwLabels.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwLabels.Location = New System.Drawing.Point(0, 0)
        Me.lvwLabels.MultiSelect = False
        Me.lvwLabels.Name = "lvwLabels"
        Me.lvwLabels.Size = New System.Drawing.Size(177, 270)
        Me.lvwLabels.TabIndex = 6
        Me.lvwLabels.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 170
        '
        'tpTemplates
        '
        Me.tpTemplates.Controls.Add(Me.tvwTemplates)
        Me.tpTemplates.Location = New System.Drawing.Point(4, 25)
        Me.tpTemplates.Name = "tpTemplates"
        Me.tpTemplates.Size = New System.Drawing.Size(177, 270)
        Me.tpTemplates.TabIndex = 4
        Me.tpTemplates.Text = "Templates"
        '
        'tvwTemplates
        '
        Me.tvwTemplates.BackColor = System.Drawing.Color.AliceBlue
        Me.tvwTemplates.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwTemplates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwTemplates.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tvwTemplates.ImageIndex = -1
        Me.tvwTemplates.Location = New System.Drawing.Point(0, 0)
        Me.tvwTemplates.Name = "tvwTemplates"
        Me.tvwTemplates.SelectedImageIndex = -1
        Me.tvwTemplates.ShowLines = False
        Me.tvwTemplates.ShowPlusMinus = False
        Me.tvwTemplates.ShowRootLines = False
        Me.tvwTemplates.Size = New System.Drawing.Size(177, 270)
        Me.tvwTemplates.TabIndex = 0
        '
        'tpClasses
        '
        Me.tpClasses.Controls.Add(Me.tvwStruct)
        Me.tpClasses.Location = New System.Drawing.Point(4, 25)
        Me.tpClasses.Name = "tpClasses"
        Me.tpClasses.Size = New System.Drawing.Size(177, 270)
        Me.tpClasses.TabIndex = 1
        Me.tpClasses.Text = "Classes"
        '
        'tvwStruct
        '
        Me.tvwStruct.BackColor = System.Drawing.Color.Ivory
        Me.tvwStruct.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvwStruct.ContextMenu = Me.mnucClasses
        Me.tvwStruct.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvwStruct.ImageList = Me.ilTVWProj
        Me.tvwStruct.Location = New System.Drawing.Point(0, 0)
        Me.tvwStruct.Name = "tvwStruct"
        Me.tvwStruct.Size = New System.Drawing.Size(177, 270)
        Me.tvwStruct.TabIndex = 4
        '
        'mnucClasses
        '
        Me.mnucClasses.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnucClassesParent, _
                                                                                Me.mnucClassesRoot, _
                                                                                Me.mnucClassesBase, _
                                                                                Me.MenuItem6, _
                                                                                Me.mnucClassesLastItem})
        '
        'mnucClassesParent
        '
        Me.mnucClassesParent.Index = 0
        Me.mnucClassesParent.Text = "Parent class"
        '
        'mnucClassesRoot
        '
        Me.mnucClassesRoot.Index = 1
        Me.mnucClassesRoot.Text = "Root class"
        '
        'mnucClassesBase
        '
        Me.mnucClassesBase.Index = 2
        Me.mnucClassesBase.Text = "Base class"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.Text = "-"
        '
        'mnucClassesLastItem
        '
        Me.mnucClassesLastItem.Index = 4
        Me.mnucClassesLastItem.Text = "Last item selected"
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.Color.White
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(439, 28)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(1, 324)
        Me.Splitter2.TabIndex = 13
        Me.Splitter2.TabStop = False
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.pnlBottom.Controls.Add(Me.lvwErrors)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.DockPadding.All = 6
        Me.pnlBottom.Location = New System.Drawing.Point(0, 353)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(632, 64)
        Me.pnlBottom.TabIndex = 14
        '
        'lvwErrors
        '
        Me.lvwErrors.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvwErrors.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Description})
        Me.lvwErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwErrors.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lvwErrors.FullRowSelect = True
        Me.lvwErrors.GridLines = True
        Me.lvwErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwErrors.HideSelection = False
        Me.lvwErrors.LabelWrap = False
        Me.lvwErrors.Location = New System.Drawing.Point(6, 6)
        Me.lvwErrors.MultiSelect = False
        Me.lvwErrors.Name = "lvwErrors"
        Me.lvwErrors.Size = New System.Drawing.Size(620, 52)
        Me.lvwErrors.TabIndex = 0
        Me.lvwErrors.View = System.Windows.Forms.View.Details
        '
        'Description
        '
        Me.Description.Text = "Description"
        Me.Description.Width = 600
        '
        'Splitter3
        '
        Me.Splitter3.BackColor = System.Drawing.Color.White
        Me.Splitter3.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.Splitter3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter3.Location = New System.Drawing.Point(0, 352)
        Me.Splitter3.Name = "Splitter3"
        Me.Splitter3.Size = New System.Drawing.Size(632, 1)
        Me.Splitter3.TabIndex = 15
        Me.Splitter3.TabStop = False
        '
        'btnDummy
        '
        Me.btnDummy.Location = New System.Drawing.Point(592, 8)
        Me.btnDummy.Name = "btnDummy"
        Me.btnDummy.Size = New System.Drawing.Size(16, 16)
        Me.btnDummy.TabIndex = 17
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.White
        Me.Splitter1.Location = New System.Drawing.Point(176, 28)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(1, 324)
        Me.Splitter1.TabIndex = 19
        Me.Splitter1.TabStop = False
        '
        'mnucProjsNewFile
        '
        Me.mnucProjsNewFile.Index = 9
        Me.mnucProjsNewFile.Text = "Create new file"
        '
        'PrintDLG
        '
        Me.PrintDLG.AllowPrintToFile = False
        Me.PrintDLG.AllowSelection = True
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(632, 433)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.Splitter3)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.sb)
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.btnDummy)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "frmMain"
        Me.Text = "Form1"
        CType(Me.sbPaneFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbPaneSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbPaneLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLeft.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.tabEXT.ResumeLayout(False)
        Me.tpLabels.ResumeLayout(False)
        Me.tpTemplates.ResumeLayout(False)
        Me.tpClasses.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region


End Class
