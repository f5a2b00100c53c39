' Runs the main MDI window's frame: pane visibility, status bar, code tabs, localized captions,
' startup and shutdown, and the File menu, including printing. Each pane property keeps its panel,
' splitter and View menu item in step. SetupCodeTabs chooses tabs and panes from the document
' type, and RefreshSB fills the status bar from the current or a given document. Printing shares
' two fields across calls: mnuFilePrint_Click sets m_PrintFont and m_srStringToPrint before
' pd.Print. PrintPage then reads from that reader once per page and may replace it. Option Strict
' Off lets the recent-item handlers read sender.Text late bound.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports SHEditBox
Imports SHEditBox.DOC_TYPES


Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

#Region "Properties"

    ''' <summary>
    ''' The getter reports the panel's own visibility. The setter can overrule the requested value:
    ''' without a ProjectHandler, or with zero projects, the pane stays hidden and its menu item is
    ''' disabled.
    ''' </summary>
    Public Property ShowLeftPane() As Boolean
        Get
            Return pnlLeft.Visible
        End Get
        Set(ByVal Visible As Boolean)
            ' Visible is a ByVal copy, so reassigning it only changes what the rest of this setter
            ' applies, not the caller's variable.
            If ProjectHandler Is Nothing Then
                Visible = False
                mnuViewLeftPane.Enabled = False
            Else
                If Not (ProjectHandler.ProjectsCount = 0) Then
                    mnuViewLeftPane.Enabled = True
                    ' The caption is rebuilt on every show or hide request, so the project count
                    ' stays current whenever the pane is toggled.
                    btnLeftCaption.Text = FormatMsg(GetRsc("FRM_L_TITLE_PROJ"), ProjectHandler.ProjectsCount) & " "
                Else
                    Visible = False
                    mnuViewLeftPane.Enabled = False
                End If
            End If

            'menu items
            Splitter1.Visible = Visible
            pnlLeft.Visible = Visible
            mnuViewLeftPane.Checked = CBool(IIf(Visible, True, False))
            ' The menu text names the next action, so a visible pane gets the "off" caption and a
            ' hidden one gets the "on" caption.
            mnuViewLeftPane.Text = CStr(IIf(Visible, GetRsc("MNU_VIEW_LEFT_PANE_OFF"), GetRsc("MNU_VIEW_LEFT_PANE_ON")))
        End Set
    End Property
    ''' <summary>
    ''' Unlike the left pane, this one has no project precondition, and its menu item is enabled on
    ''' every set.
    ''' </summary>
    Public Property ShowRightPane() As Boolean
        Get
            Return pnlRight.Visible
        End Get
        Set(ByVal Visible As Boolean)
            pnlRight.Visible = Visible
            Splitter2.Visible = Visible

            'menu items
            mnuViewRightPane.Checked = Visible
            mnuViewRightPane.Text = CStr(IIf(Visible, GetRsc("MNU_VIEW_RIGHT_PANE_OFF"), GetRsc("MNU_VIEW_RIGHT_PANE_ON")))
            mnuViewRightPane.Enabled = True
        End Set
    End Property
    ''' <summary>
    ''' Mirrors ShowRightPane for the bottom panel and Splitter3, with no precondition on projects
    ''' or documents.
    ''' </summary>
    Public Property ShowBottomPane() As Boolean
        Get
            Return pnlBottom.Visible
        End Get
        Set(ByVal Visible As Boolean)
            pnlBottom.Visible = Visible
            Splitter3.Visible = Visible

            'menu items
            mnuViewBottomPane.Checked = Visible
            mnuViewBottomPane.Text = CStr(IIf(Visible, GetRsc("MNU_VIEW_BOTTOM_PANE_OFF"), GetRsc("MNU_VIEW_BOTTOM_PANE_ON")))
            mnuViewBottomPane.Enabled = True
        End Set
    End Property

#End Region


#Region "Subs and Functions"

	''' <summary>
	''' A document ID of -1 stands for giCurDoc. bSizesOnly leaves the path pane untouched and
	''' refreshes only size and line count. With no document open, all three panes are blanked.
	''' </summary>
	Public Sub RefreshSB(Optional ByVal iDocID As Integer = -1, Optional ByVal bSizesOnly As Boolean = False)
		Dim iSize As Integer
		Dim oDoc As frmDoc
		
		If iDocID = -1 Then
			iDocID = giCurDoc
		End If
		
        ' Only the open-document check guards the lookup; a nonnegative iDocID is used as given.
        If IsAnyDocOpen() Then
            oDoc = Docs(iDocID)
            If Not (bSizesOnly) Then
                sbPaneFile.Text = oDoc.FilePath & oDoc.FileName
            End If
            iSize = oDoc.RTB.DataLength
            sbPaneSize.Text = FormatMsg(GetRsc("SB_SIZE"), iSize)
            ' An empty document shows 0 lines whatever LinesCount returns; for example, a
            ' DataLength of 0 prints 0 even if the editor counts one empty line.
            sbPaneLines.Text = FormatMsg(GetRsc("SB_LINES"), IIf(iSize = 0, 0, oDoc.RTB.LinesCount))
            oDoc = Nothing
        Else
            sbPaneFile.Text = ""
            sbPaneSize.Text = ""
            sbPaneLines.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds tabEXT's pages from scratch inside SuspendLayout/ResumeLayout, then shows or hides
    ''' the frame's right and bottom panes for the type. Showing a pane is skipped when the user
    ''' switched it off (the *OffByUser flags), while hiding always applies.
    ''' </summary>
    Public Sub SetupCodeTabs(Optional ByVal ForType As DOC_TYPES = 0)
        Dim AnyDoc As Boolean

        AnyDoc = IsAnyDocOpen()

        With tabEXT
            .SuspendLayout()
            .TabPages.Clear()
            If Not AnyDoc Then
                MDIFrame.ShowBottomPane = False
                MDIFrame.ShowRightPane = False
            Else
                ' SQS and CSV get the labels tab, with a CSV-specific caption. SQF gets the bottom
                ' pane only. EXT and CPP get classes and templates, and SQM gets classes alone.
                ' Any other type, including the default 0, hides both panes.
                Select Case ForType
                    Case SQS, CSV
                        If Not (UI.BottomPaneOffByUser) Then MDIFrame.ShowBottomPane = True
                        If ForType = CSV Then
                            tpLabels.Text = GetRsc("FRM_R_TAB_LABELS_CSV")
                        Else
                            tpLabels.Text = GetRsc("FRM_R_TAB_LABELS")
                        End If
                        tpLabels.Visible = True
                        .TabPages.Add(tpLabels)

                        If Not (UI.RightPaneOffByUser) Then MDIFrame.ShowRightPane = True
                    Case SQF
                        If Not (UI.BottomPaneOffByUser) Then MDIFrame.ShowBottomPane = True
                        MDIFrame.ShowRightPane = False
                    Case EXT, CPP
                        If Not (UI.BottomPaneOffByUser) Then MDIFrame.ShowBottomPane = True
                        .TabPages.Add(tpClasses)
                        .TabPages.Add(tpTemplates)

                        If Not (UI.RightPaneOffByUser) Then MDIFrame.ShowRightPane = True
                    Case SQM
                        If Not (UI.BottomPaneOffByUser) Then MDIFrame.ShowBottomPane = True
                        .TabPages.Add(tpClasses)

                        If Not (UI.RightPaneOffByUser) Then MDIFrame.ShowRightPane = True
                    Case Else
                        MDIFrame.ShowBottomPane = False
                        MDIFrame.ShowRightPane = False
                End Select
            End If

            'last selected tab for this doc
            On Error Resume Next
            ' A negative SelCodeTabID means no tab was remembered for this document, so the first
            ' tab is selected.
            If Docs(giCurDoc).SelCodeTabID > -1 Then
                .SelectedIndex = Docs(giCurDoc).SelCodeTabID
            Else
                .SelectedIndex = 0
            End If

            .ResumeLayout()
        End With

    End Sub

    ''' <summary>
    ''' Hands GetClassName this form's window handle and a 255-character buffer of null characters.
    ''' The caller receives the filled buffer through ByRef and the call's return value.
    ''' </summary>
    Public Function GetMyClassName(ByRef sWndClass As String) As Integer
        Dim nSize As Integer

        nSize = 255
        sWndClass = New String(Chr(0), nSize)
        GetMyClassName = GetClassName(Me.Handle, sWndClass, nSize)
    End Function

#End Region


#Region "Menus stuff"

    ''' <summary>
    ''' Sets every user-visible caption, tooltip and dialog filter from the resource strings.
    ''' ProjectHandler must already exist when this runs, because the left caption reads its
    ''' ProjectsCount without the Nothing check that ShowLeftPane makes.
    ''' </summary>
    Friend Sub LoadStrings()

        Me.Text = GetRsc("APP_TITLE")

        'main menu
        'file
        mnuFile.Text = GetRsc("MNU_FILE")
        mnuFileNew.Text = GetRsc("MNU_FILE_NEW")
        mnuFileNewFile.Text = GetRsc("MNU_FILE_NEW_FILE")
        mnuFileNewFileSQS.Text = GetRsc("MNU_FILE_NEW_FILE_SQS")
        mnuFileNewFileSQF.Text = GetRsc("MNU_FILE_NEW_FILE_SQF")
        mnuFileNewFileEXT.Text = GetRsc("MNU_FILE_NEW_FILE_EXT")
        mnuFileNewFileCSV.Text = GetRsc("MNU_FILE_NEW_FILE_CSV")
        mnuFileNewFileCPP.Text = GetRsc("MNU_FILE_NEW_FILE_CPP")
        mnuFileNewFileHTM.Text = GetRsc("MNU_FILE_NEW_FILE_HTM")
        mnuFileNewFileOTH.Text = GetRsc("MNU_FILE_NEW_FILE_OTH")
        mnuFileNewFileInProj.Text = GetRsc("MNU_FILE_NEW_PROJ_FILE")
        mnuFileNewProj.Text = GetRsc("MNU_FILE_NEW_PROJ")
        mnuFileOpenFile.Text = GetRsc("MNU_FILE_OPEN_FILE")
        mnuFileOpenProj.Text = GetRsc("MNU_FILE_OPEN_PROJ")
        mnuFileSave.Text = GetRsc("MNU_FILE_SAVE")
        mnuFileSaveAs.Text = GetRsc("MNU_FILE_SAVE_AS")
        mnuFileCloseFile.Text = GetRsc("MNU_FILE_CLOSE_FILE")
        mnuFileCloseProj.Text = GetRsc("MNU_FILE_CLOSE_PROJ")
        mnuFilePrint.Text = GetRsc("MNU_FILE_PRINT")
        mnuFileExit.Text = GetRsc("MNU_FILE_EXIT")
        mnuFileRecentFiles.Text = GetRsc("MNU_FILE_RECENT_FILES")
        mnuFileRecentProjs.Text = GetRsc("MNU_FILE_RECENT_PROJS")

        'edit
        mnuEdit.Text = GetRsc("MNU_EDIT")
        mnuEditUndo.Text = GetRsc("MNU_EDIT_UNDO")
        mnuEditRedo.Text = GetRsc("MNU_EDIT_REDO")
        mnuEditCopy.Text = GetRsc("MNU_EDIT_COPY")
        mnuEditCut.Text = GetRsc("MNU_EDIT_CUT")
        mnuEditPaste.Text = GetRsc("MNU_EDIT_PASTE")
        mnuEdiClearClpbrd.Text = GetRsc("MNU_EDIT_CLEAR_CLPBRD")
        mnuEditSelectAll.Text = GetRsc("MNU_EDIT_SELECT_ALL")
        mnuEditFindReplace.Text = GetRsc("MNU_EDIT_FIND_REPLACE")

        'view
        mnuView.Text = GetRsc("MNU_VIEW")
        ' These reset the pane items to their "on" captions whatever the panes' state; the pane
        ' setters overwrite them on their next assignment.
        mnuViewLeftPane.Text = GetRsc("MNU_VIEW_LEFT_PANE_ON")
        mnuViewRightPane.Text = GetRsc("MNU_VIEW_RIGHT_PANE_ON")
        mnuViewBottomPane.Text = GetRsc("MNU_VIEW_BOTTOM_PANE_ON")

        'tools
        mnuTools.Text = GetRsc("MNU_TOOLS")
        mnuToolsDebug.Text = GetRsc("MNU_TOOLS_DEBUG")
        mnuToolsColorCalc.Text = GetRsc("MNU_TOOLS_COLORCALC")
        mnuToolsOptions.Text = GetRsc("MNU_TOOLS_OPTIONS")

        'help
        mnuHelp.Text = GetRsc("MNU_HELP")
        mnuHelpOFP.Text = GetRsc("MNU_HELP_OFP")
        mnuHelpMDE.Text = GetRsc("MNU_HELP_MDE")
        mnuHelpAbout.Text = GetRsc("MNU_HELP_ABOUT")

        'right frame captions
        btnLeftCaption.Text = FormatMsg(GetRsc("FRM_L_TITLE_PROJ"), ProjectHandler.ProjectsCount) & " "
        btnRightCaption.Text = GetRsc("FRM_R_TITLE_STRUCT")

        'tabs
        tpLabels.Text = GetRsc("FRM_R_TAB_LABELS")
        tpClasses.Text = GetRsc("FRM_R_TAB_CLASSES")
        tpTemplates.Text = GetRsc("FRM_R_TAB_TEMPLATES")

        'other
        OFDlg.Filter = GetDLGFilter()
        SFDlg.Filter = GetDLGFilter()

        'toolbar
        tbBtnFileNew.ToolTipText = GetRsc("TTT_TB_FILE_NEW")
        tbBtnFileOpen.ToolTipText = GetRsc("TTT_TB_FILE_OPEN")
        tbBtnFileSave.ToolTipText = GetRsc("TTT_TB_FILE_SAVE")
        tbBtnProjNew.ToolTipText = GetRsc("TTT_TB_PROJ_NEW")
        tbBtnProjOpen.ToolTipText = GetRsc("TTT_TB_PROJ_OPEN")
        tbBtnProjSave.ToolTipText = GetRsc("TTT_TB_PROJ_CLOSE")
        tbBtnCopy.ToolTipText = GetRsc("TTT_TB_COPY")
        tbBtnPaste.ToolTipText = GetRsc("TTT_TB_PASTE")
        tbBtnFind.ToolTipText = GetRsc("TTT_TB_FINDREPLACE")
        tbBtnOptions.ToolTipText = GetRsc("TTT_TB_OPTIONS")
        tbBtnDebug.ToolTipText = GetRsc("TTT_TB_DEBUG_CONSOLE")
        tbBtnColorCalc.ToolTipText = GetRsc("TTT_TB_COLOR_CALC")
        tbBtnPBO.ToolTipText = GetRsc("TTT_TB_PBO_MANAGER")

        'right click context menu for projects
        mnucProjsUnpack.Text = GetRsc("MNUC_PROJ_UNPACK")
        mnucProjsPack.Text = GetRsc("MNUC_PROJ_PACK")
        mnucProjsDecode.Text = GetRsc("MNUC_PROJ_DECODE")
        mnucProjsOpen.Text = GetRsc("MNUC_PROJ_OPEN")
        mnucProjsRename.Text = GetRsc("MNUC_PROJ_RENAME")
        mnucProjsDelete.Text = GetRsc("MNUC_PROJ_DELETE")
        mnucProjsDuplicate.Text = GetRsc("MNUC_PROJ_DUPLICATE")
        mnucProjsNewFolder.Text = GetRsc("MNUC_PROJ_NEW_FOLDER")
        mnucProjsNewFile.Text = GetRsc("MNUC_PROJ_NEW_FILE")
        mnucProjsCopy.Text = GetRsc("MNUC_PROJ_COPY")
        mnucProjsPaste.Text = GetRsc("MNUC_PROJ_PASTE")

        'right click context menu for classes
        mnucClassesParent.Text = GetRsc("MNUC_CLASSES_PARENT")
        mnucClassesRoot.Text = GetRsc("MNUC_CLASSES_ROOT")
        mnucClassesBase.Text = GetRsc("MNUC_CLASSES_BASE")
        mnucClassesLastItem.Text = GetRsc("MNUC_CLASSES_LAST")

    End Sub

#End Region

    ''' <summary>
    ''' Hides all three panes. Through ShowLeftPane this also disables the left-pane menu item when
    ''' there are no projects.
    ''' </summary>
    Private Sub SetUpControlsStartUp()
        ShowLeftPane = False
        ShowRightPane = False
        ShowBottomPane = False
    End Sub

    ''' <summary>
    ''' Wires every item currently in the chosen recent list. Each call adds one more handler per
    ''' item, so items that were already wired would then run their click twice. The handlers take
    ''' the item's Text as the path to open.
    ''' </summary>
    Private Sub AssignMenuItemsClickHandler(Optional ByVal bRecentProjects As Boolean = False)
        Dim mnuRecentFile As MenuItem

        If bRecentProjects Then
            For Each mnuRecentFile In UI.m_RecentProjs
                AddHandler mnuRecentFile.Click, AddressOf mnuFileRecentProject_Clicked
            Next
        Else
            For Each mnuRecentFile In UI.m_RecentFiles
                AddHandler mnuRecentFile.Click, AddressOf mnuFileRecentFile_Clicked
            Next
        End If
    End Sub

    ''' <summary>
    ''' UI.MDIFrameSize holds either a FormWindowState or a Size, and the type test picks which one
    ''' to restore. DoEvents lets pending window messages run before a document is closed or
    ''' focused.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'set window to the last used dimensions
        Me.Location = UI.MDIFrameLocation
        If TypeOf UI.MDIFrameSize Is FormWindowState Then
            Me.WindowState = CType(UI.MDIFrameSize, FormWindowState)
        Else
            Me.Size = CType(UI.MDIFrameSize, System.Drawing.Size)
        End If
        ' When the startup option is NOFILE and the global flag asks for it, document 0 is closed
        ' once and the flag is cleared so this happens only one time.
        If gbCloseFileOnStartup AndAlso (UI.FileOnStartup = CUIProperties.STARTUP_FILE.NOFILE) Then
            System.Windows.Forms.Application.DoEvents()
            FileClose(0, True)
            gbCloseFileOnStartup = False
        Else
            System.Windows.Forms.Application.DoEvents()
            ' If no document exists at giCurDoc, the focus calls fail and loading just ends. Show and
            ' BringToFront make a document shown before the frame visible and laid out below the tabs
            ' (Mono keeps it hidden and behind them).
            Try
                Docs(giCurDoc).Show()
                Docs(giCurDoc).BringToFront()
                Docs(giCurDoc).Focus()
                Docs(giCurDoc).RTB.Focus()
            Catch exc As System.Exception
                Exit Sub
            End Try
        End If
    End Sub

	''' <summary>
	''' Decides whether the window may close. Unsaved changes trigger Yes/No/Cancel: Cancel keeps it
	''' open, and Yes saves through CloseAllDocs(True) and rechecks. No falls through and closes
	''' without saving. Settings are saved only once closing is certain, and bExiting is set before
	''' Application.Exit so the repeated event returns at once.
	''' </summary>
	Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Dim msg As String
		Dim style As MsgBoxStyle
		Dim response As MsgBoxResult
		Dim bAnyDocChanged As Boolean

		' Mono raises Closing once more for the Application.Exit below; Windows raises only FormClosing there.
		Static bExiting As Boolean
		If bExiting Then Exit Sub

		'check for unsaved docs
		bAnyDocChanged = IsAnyDocChanged()

		If bAnyDocChanged Then
			msg = FormatMsg(GetRsc("MSG_Q_CLOSING_MDI"))
			style = MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question
            ' The caption comes straight from the resource manager with the UI culture, not
            ' through GetRsc.
            response = MsgBox(msg, style, UI.RM.GetString("APP_TITLE_SHORT", UI.CI))
			If response = MsgBoxResult.Cancel Then
				e.Cancel = True
				Exit Sub
			ElseIf response = MsgBoxResult.Yes Then
				CloseAllDocs(True)
				' A Save As cancelled there keeps the application open.
				If IsAnyDocChanged() Then e.Cancel = True : Exit Sub
			End If
		Else
			' With nothing unsaved, a confirmation is asked only when the VerifyClosingApp setting
			' is on; any answer other than Yes cancels.
			If UI.VerifyClosingApp Then
				msg = FormatMsg(GetRsc("MSG_Q_CLOSING_MDI_ANYWAY"))
                style = CType(MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgBoxStyle)
                response = MsgBox(msg, style, UI.RM.GetString("APP_TITLE_SHORT", UI.CI))
				If response = MsgBoxResult.No OrElse response = MsgBoxResult.Cancel Then
					e.Cancel = True
					Exit Sub
				End If
			End If
		End If
		
		'save ui settings
		UI.SaveSettings()

		'exit application
		bExiting = True
		System.Windows.Forms.Application.Exit()
	End Sub
	
#Region "Menus"

	''' <summary>
	''' Runs each time the File menu opens, so item states always match the moment. Each recent
	''' submenu shows only when its list is nonempty, and separator 5 shows only when at least one
	''' of them does.
	''' </summary>
	Private Sub mnuFile_Select(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFile.Select
		If (UI.RecentFilesCount > 0) OrElse (UI.RecentProjectsCount > 0) Then
			If UI.RecentFilesCount > 0 Then
                mnuFileRecentFiles.Visible = True
			Else
                mnuFileRecentFiles.Visible = False
            End If
            If UI.RecentProjectsCount > 0 Then
                mnuFileRecentProjs.Visible = True
            Else
                mnuFileRecentProjs.Visible = False
			End If
            mnuFileSep5.Visible = True
		Else
            mnuFileRecentFiles.Visible = False
            mnuFileRecentProjs.Visible = False
            mnuFileSep5.Visible = False
        End If

        ' Save, Save As and Close File need an open document; Close Project needs at least one
        ' project.
        If IsAnyDocOpen() Then
            mnuFileSave.Enabled = True
            mnuFileSaveAs.Enabled = True
            mnuFileCloseFile.Enabled = True
        Else
            mnuFileSave.Enabled = False
            mnuFileSaveAs.Enabled = False
            mnuFileCloseFile.Enabled = False
        End If

        If ProjectHandler.ProjectsCount > 0 Then
            mnuFileCloseProj.Enabled = True
        Else
            mnuFileCloseProj.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Creating a file inside a project is offered only while at least one project is loaded.
    ''' </summary>
    Private Sub mnuFileNew_Select(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew.Select
        If ProjectHandler.ProjectsCount > 0 Then
            mnuFileNewFileInProj.Enabled = True
        Else
            mnuFileNewFileInProj.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each New File handler opens an empty document of one type and then focuses whatever document
    ''' giCurDoc indexes after that call.
    ''' </summary>
    Private Sub mnuFileNewFileSQS_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileSQS.Click
        FileOpenEmpty(SQS)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileSQF_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileSQF.Click
        FileOpenEmpty(SQF)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileEXT_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileEXT.Click
        FileOpenEmpty(EXT)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileCSV_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileCSV.Click
        FileOpenEmpty(CSV)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileCPP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileCPP.Click
        FileOpenEmpty(CPP)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileHTM_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileHTM.Click
        FileOpenEmpty(HTM)
        Docs(giCurDoc).Focus()
    End Sub
    Private Sub mnuFileNewFileOTH_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileOTH.Click
        FileOpenEmpty(OTH)
        Docs(giCurDoc).Focus()
    End Sub
    ''' <summary>
    ''' The dialog's result is not examined here; the form is disposed once it closes.
    ''' </summary>
    Private Sub mnuFileNewFileInProj_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewFileInProj.Click
        Dim oFORM As New frmNewProjFile

        'new project name dialog
        oFORM.ShowDialog()
        oFORM.Dispose()

    End Sub
    ''' <summary>
    ''' A project is created only when the dialog returns OK, using the path it collected.
    ''' </summary>
    Private Sub mnuFileNewProj_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNewProj.Click
        Dim oFORM As New frmNewProject

        'new project name dialog
        If (oFORM.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ProjectHandler.CreateProject(oFORM.NewProjectPath)
        End If
        oFORM.Dispose()
        oFORM = Nothing

    End Sub
    ''' <summary>
    ''' Passes Nothing where the new-project and recent-project handlers pass a path.
    ''' </summary>
    Private Sub mnuFileOpenProj_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileOpenProj.Click
        'open project
        ProjectHandler.CreateProject(Nothing)

    End Sub
    Private Sub mnuFileOpenFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileOpenFile.Click
        FileOpen("", True)
    End Sub
    ''' <summary>
    ''' Only Save checks for an open document here; Save As and Close File pass -1 unguarded.
    ''' </summary>
    Private Sub mnuFileSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileSave.Click
        If IsAnyDocOpen() Then FileSave(-1)
    End Sub
    Private Sub mnuFileSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileSaveAs.Click
        FileSaveAs(-1)
    End Sub
    Private Sub mnuFileCloseFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileCloseFile.Click
        FileClose(-1, True)
    End Sub
    Private Sub mnuFileCloseProj_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileCloseProj.Click
        ProjectHandler.CloseProjects()
    End Sub
    ''' <summary>
    ''' Pre-selects the Selection range when text is selected, so the print dialog can offer it.
    ''' After OK, the range the user kept decides whether the selection or the whole text is loaded
    ''' into m_srStringToPrint. pd.Print then raises PrintPage once per page while HasMorePages is
    ''' True. A fresh PrintDocument and handler are made per call and disposed afterwards.
    ''' </summary>
    Private Sub mnuFilePrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilePrint.Click
        Dim enc As Encoding = System.Text.Encoding.Default
        Dim JobName As String
        Dim pd As PrintDocument

        If Not IsAnyDocOpen() Then Exit Sub

        'get file name as default jobname
        JobName = Docs(giCurDoc).FileName

        'create a printing document
        pd = New PrintDocument()
        pd.DocumentName = JobName

        pd.PrinterSettings.Collate = True
        If Docs(giCurDoc).RTB.SelectionLength > 0 Then
            pd.PrinterSettings.PrintRange = PrintRange.Selection
        Else
            pd.PrinterSettings.PrintRange = PrintRange.AllPages
        End If

        'assign to common dialog printing doc
        PrintDLG.Document = pd


        'Add the event handler for the PrintPage event
        AddHandler pd.PrintPage, AddressOf Me.PrintPage

        'Show the printing dialog to allow multiple copies e.g.
        If (PrintDLG.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            ' Margins are in hundredths of an inch, so 10 gives a tenth of an inch on each side.
            pd.OriginAtMargins = True

            With pd.DefaultPageSettings.Margins
                .Left = 10
                .Top = 10
                .Right = 10
                .Bottom = 10
            End With

            'Set printFont to the editor font
            m_PrintFont = UI.Font

            ' Get the printing part
            If pd.PrinterSettings.PrintRange = PrintRange.Selection Then
                m_srStringToPrint = New StringReader(Docs(giCurDoc).RTB.SelectedText)
            Else
                m_srStringToPrint = New StringReader(Docs(giCurDoc).RTB.Text)
            End If

            ' Now Print!
            pd.Print()
        End If

        pd.Dispose()
        pd = Nothing
        System.GC.Collect()
    End Sub
    ''' <summary>
    ''' Prints one page from the shared reader. Lines wider than the margin width minus a 40-unit
    ''' gap are split into rows, and a red brace marks each row that continues. If the page fills
    ''' mid-line, the unprinted rest of that line is pushed back in front of the remaining text for
    ''' the next page.
    ''' </summary>
    Private Sub PrintPage(ByVal sender As Object, ByVal ev As PrintPageEventArgs)
        Dim iLinesPrinted As Integer
        Dim iSubLine As Integer
        Dim sLine As String
        Dim iStartPos As Integer
        Dim fLeftMargin As Single
        Dim fLinesPerPage As Single = 0
        Dim fRightGap As Single
        Dim sPart As String
        Dim szLine As SizeF
        Dim fParts As Single
        Dim fTopMargin As Single
        Dim fYPos As Single = 0

        fLeftMargin = ev.MarginBounds.Left
        fTopMargin = ev.MarginBounds.Top
        fRightGap = 40

        'lines that fit on one page
        fLinesPerPage = ev.MarginBounds.Height / m_PrintFont.GetHeight(ev.Graphics)

        Do While iLinesPrinted < fLinesPerPage
            sLine = m_srStringToPrint.ReadLine()
            If sLine Is Nothing Then
                Exit Do
            End If

            'how many printed lines this line needs
            szLine = ev.Graphics.MeasureString(sLine, m_PrintFont)
            If szLine.Width > ev.MarginBounds.Width - fRightGap Then
                ' This is an estimate of the rows needed, for example a width of 1000 against 800
                ' - 40 = 760 gives about 1.32. The actual count comes from trimming, because the
                ' loop also continues while iStartPos has not reached the line's end.
                fParts = szLine.Width / (ev.MarginBounds.Width - fRightGap)
            Else
                fParts = 1
            End If

            sPart = sLine
            iStartPos = 0
            ' For a line that fits, fParts is 1 and iStartPos stays 0, so exactly one row is drawn
            ' with the whole line.
            Do While iSubLine < fParts OrElse (fParts > 1 AndAlso iStartPos < sLine.Length)
                'rest of the line goes to the next page
                If iLinesPrinted + iSubLine >= fLinesPerPage Then
                    If iStartPos < sLine.Length Then
                        ' The reader is replaced by the line's unprinted tail, a line break and
                        ' everything not yet read, so the next PrintPage call starts there and
                        ' Peek sees more text.
                        m_srStringToPrint = New StringReader(sLine.Substring(iStartPos) & vbCrLf & m_srStringToPrint.ReadToEnd())
                    End If
                    Exit Do
                End If
                sPart = sLine.Substring(iStartPos)
                If fParts > 1 Then
                    'cut the part until it fits in the page width
                    Do While MeasureStringWidth(sPart, ev.Graphics, m_PrintFont) > ev.MarginBounds.Width - fRightGap
                        sPart = sPart.Substring(0, sPart.Length - 1)
                    Loop
                    iStartPos = iStartPos + sPart.Length
                End If

                ' Each row's y is the top margin plus the rows already on this page times the font
                ' height.
                fYPos = fTopMargin + (iLinesPrinted + iSubLine) * m_PrintFont.GetHeight(ev.Graphics)
                ev.Graphics.DrawString(sPart, m_PrintFont, Brushes.Black, fLeftMargin, fYPos, New StringFormat())
                iSubLine = iSubLine + 1

                'mark wrapped lines
                If iSubLine < fParts OrElse (fParts > 1 AndAlso iStartPos < sLine.Length) Then
                    ev.Graphics.DrawString("}", m_PrintFont, Brushes.Red, fLeftMargin + MeasureStringWidth(sPart, ev.Graphics, m_PrintFont) + 3, fYPos + m_PrintFont.GetHeight(ev.Graphics) / 2, New StringFormat())
                End If
            Loop

            ' Page rows advance by the number of rows this source line used, and the per-line
            ' counters are reset for the next line.
            iLinesPrinted = iLinesPrinted + iSubLine
            iSubLine = 0
            fParts = 0
        Loop

        'more pages to print?
        If m_srStringToPrint.Peek() <> -1 Then
            ev.HasMorePages = True
        Else
            ev.HasMorePages = False
        End If
    End Sub
    ''' <summary>
    ''' Gives the width from Graphics.MeasureString; PrintPage uses it both to trim wrapped parts
    ''' and to place the brace after a part.
    ''' </summary>
    Friend Function MeasureStringWidth(ByVal s As String, ByVal g As Graphics, ByVal fnt As Font) As Single
        Return g.MeasureString(s, fnt).Width
    End Function
	''' <summary>
	''' Goes through Close so that frmMain_Closing's unsaved-changes prompt and settings save still
	''' run.
	''' </summary>
	Private Sub mnuFileExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExit.Click
		Me.Close()
	End Sub

    ''' <summary>
    ''' Wired by AssignMenuItemsClickHandler. The clicked item's Text is late bound and used as the
    ''' file path, and the document giCurDoc then indexes is focused.
    ''' </summary>
    Friend Sub mnuFileRecentFile_Clicked(ByVal sender As System.Object, ByVal e As EventArgs)
        FileOpen(sender.Text, True)
        Docs(giCurDoc).Focus()
    End Sub
    ''' <summary>
    ''' The recent project item's Text is passed to CreateProject as the project path.
    ''' </summary>
    Friend Sub mnuFileRecentProject_Clicked(ByVal sender As System.Object, ByVal e As EventArgs)
        ProjectHandler.CreateProject(sender.Text)
    End Sub

#End Region

End Class
