' Builds the main editor window: it lays out the project tree, the tabbed side pane and the error
' list, fills the recent-file and recent-project submenus, and restores the saved window position
' and size. The constructor runs in a fixed order: the designer controls are created first, then
' the project handler is bound to the project tree, then strings and startup control settings are
' applied. Window geometry is applied after that, and the three panes are parented last. All of
' this happens between SuspendLayout and ResumeLayout. Three further fields hold data reserved for
' printing.
Option Strict On
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is assigned inside InitializeComponent, which the constructor calls
    ''' before anything else, so these are Nothing until then. WithEvents lets handlers bind through
    ''' Handles clauses, and reassigning a field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents mnucProjsDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewBottomPane As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' MainMenu1 is the form's menu bar; the File, Edit, View, Tools and Help items below hang from
    ''' it.
    ''' </summary>
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFile As System.Windows.Forms.MenuItem
    Friend WithEvents PrintDLG As System.Windows.Forms.PrintDialog
    Friend WithEvents mnucProjsNewFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileInProj As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsDecode As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsPack As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsUnpack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuToolsPBO As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileSQS As System.Windows.Forms.MenuItem
    Friend WithEvents tbBtnPBO As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuFileNewFileSQF As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewRightPane As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileEXT As System.Windows.Forms.MenuItem
    Friend WithEvents tbBtnProjNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnColorCalc As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuHelpBIS As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileCSV As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileHTM As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileOTH As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewProj As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpenProj As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpenFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents btnLeftClose As System.Windows.Forms.Button
    Friend WithEvents tvwProj As System.Windows.Forms.TreeView
    Friend WithEvents btnRightClose As System.Windows.Forms.Button
    Friend WithEvents lvwErrors As System.Windows.Forms.ListView
    Friend WithEvents mnuFileSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNewFileCPP As System.Windows.Forms.MenuItem
    Friend WithEvents btnRightCaption As System.Windows.Forms.Button
    Friend WithEvents btnDummy As System.Windows.Forms.Button
    Friend WithEvents ilTVWProj As System.Windows.Forms.ImageList
    Friend WithEvents FBDlg As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuToolsDebug As System.Windows.Forms.MenuItem
    Friend WithEvents tbBtnOptions As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnFileNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileCloseFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnucClassesLastItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileCloseProj As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilePrint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpMDE As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpOFP As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.MenuItem
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuToolsSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuToolsColorCalc As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdiClearClpbrd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditRedo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditUndo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents tbBtnDebug As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnucClassesBase As System.Windows.Forms.MenuItem
    Friend WithEvents tpClasses As System.Windows.Forms.TabPage
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnFind As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnProjSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnProjOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnFileSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnFileOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbBtnPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnucClassesRoot As System.Windows.Forms.MenuItem
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents tvwStruct As System.Windows.Forms.TreeView
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents Splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents ilTB As System.Windows.Forms.ImageList
    Friend WithEvents SFDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OFDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sbPaneFile As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbPaneSize As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbPaneLines As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sb As System.Windows.Forms.StatusBar
    Friend WithEvents mnucClassesParent As System.Windows.Forms.MenuItem
    Friend WithEvents tabEXT As System.Windows.Forms.TabControl
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents mnuViewLeftPane As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents tpTemplates As System.Windows.Forms.TabPage
    Friend WithEvents mnuFileSep5 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Starts with only what the designer puts in it; the constructor appends the UI.m_RecentProjs
    ''' items when that array exists.
    ''' </summary>
    Friend WithEvents mnuFileRecentProjs As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Filled the same way from UI.m_RecentFiles. If the array is Nothing, the submenu is left as
    ''' the designer built it.
    ''' </summary>
    Friend WithEvents mnuFileRecentFiles As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileSep4 As System.Windows.Forms.MenuItem
    Friend WithEvents tvwTemplates As System.Windows.Forms.TreeView
    Friend WithEvents tpLabels As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Context menus for the classes tab and the project tree. Their items are the mnucClasses* and
    ''' mnucProjs* fields declared around them.
    ''' </summary>
    Friend WithEvents mnucClasses As System.Windows.Forms.ContextMenu
    Friend WithEvents lvwLabels As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEditFindReplace As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjects As System.Windows.Forms.ContextMenu
    Friend WithEvents mnucProjsRename As System.Windows.Forms.MenuItem
    Friend WithEvents btnLeftCaption As System.Windows.Forms.Button
    Friend WithEvents mnucProjsSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsNewFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsDuplicate As System.Windows.Forms.MenuItem
    Friend WithEvents mnucProjsPaste As System.Windows.Forms.MenuItem

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container may be Nothing if no designer component registered with it, so
        ' it is disposed only when it exists and only on an explicit Dispose, not during
        ' finalization.
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

    Public Sub New()
        InitializeComponent()
        ' Layout is suspended so that the resizing and reparenting below trigger one layout pass
        ' at ResumeLayout instead of one per change.
        SuspendLayout()
        ' ProjectHandler is created here, before LoadStrings and SetUpControlsStartUp run, so it
        ' already exists when they do. It receives tvwProj, the project tree view that
        ' InitializeComponent has just created.
        ProjectHandler = New CProjectHandler(tvwProj)

        LoadStrings()
        SetUpControlsStartUp()
        ' Is and = share precedence and evaluate left to right, so this reads as (m_RecentFiles Is
        ' Nothing) = False, meaning the array exists. AssignMenuItemsClickHandler is called before
        ' the items are added to the submenu, with False for files here and True for projects
        ' below.
        If UI.m_RecentFiles Is Nothing = False Then
            AssignMenuItemsClickHandler(False)
            mnuFileRecentFiles.MenuItems.AddRange(UI.m_RecentFiles)
        End If
        If UI.m_RecentProjs Is Nothing = False Then
            AssignMenuItemsClickHandler(True)
            mnuFileRecentProjs.MenuItems.AddRange(UI.m_RecentProjs)
        End If
        ' UI.MDIFrameSize is typed as Object and holds one of two kinds of value. When it holds a
        ' FormWindowState, for example Maximized, only WindowState changes and Size keeps the
        ' designer default. Otherwise it is unboxed as a Size, and a value of any other type would
        ' throw InvalidCastException under Option Strict.
        Location = UI.MDIFrameLocation
        If TypeOf UI.MDIFrameSize Is FormWindowState Then
            WindowState = CType(UI.MDIFrameSize, FormWindowState)
        Else
            Size = CType(UI.MDIFrameSize, Size)
        End If
        ' Setting Parent moves each control into that container's Controls collection. The inner
        ' controls are placed into their panels first, and then the three panels are attached to
        ' the form.
        tvwProj.Parent = pnlLeft
        tabEXT.Parent = pnlRight
        lvwErrors.Parent = pnlBottom
        pnlLeft.Parent = Me
        pnlRight.Parent = Me
        pnlBottom.Parent = Me
        ' Runs the single layout pass that was deferred by SuspendLayout, now that size, state and
        ' parenting are all final.
        ResumeLayout()
    End Sub

    ''' <summary>
    ''' None of these three fields is set by the constructor, so each stays Nothing until some other
    ''' code assigns it.
    ''' </summary>
    Private m_nFileNameBytesIC() As Byte
    ''' <summary>
    ''' A StringReader hands back text one line at a time through ReadLine and returns Nothing once
    ''' the text is exhausted, which suits consuming a document page by page.
    ''' </summary>
    Private m_srStringToPrint As System.IO.StringReader
    Private m_PrintFont As System.Drawing.Font
End Class
