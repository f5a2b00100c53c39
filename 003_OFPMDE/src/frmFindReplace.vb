' Provides a modeless find and replace dialog. It searches the active editor's byte buffer forward
' or backward, replaces matches one at a time or all at once, and in its in-files modes scans the
' folders of checked projects and rewrites checked files. Each command first copies the dialog's
' options and the bytes to search into m_FRI through GetFRInfo and GetCharBytes; FindForward,
' FindReverse and ReplaceInFile then read that structure. m_ResultState records what the result
' list holds, and the in-files commands use it as a step counter: a project list leads to a file
' scan, and a file list leads to narrowing or replacing. Closing only hides the form, so its mode
' and list persist between shows.
Option Strict On

Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Text

Imports SHEditBox

''' <summary>
''' Keeps one instance alive across uses: the Closing handler cancels and hides, and the Show
''' overloads rebuild the defaults only when the owner changes.
''' </summary>
Public Class frmFindReplace
    ''' <summary>
    ''' Mode chosen with the four choice buttons. FIND and REPLACE work on the active editor, while
    ''' FIND_IN and REPLACE_IN work on files below checked project folders. ExecuteCommand turns a
    ''' replace state into its find counterpart when the Find button is used.
    ''' </summary>
    Private Enum FR_STATE
        FIND = 0
        REPLACE = 1
        FIND_IN = 2
        REPLACE_IN = 3
    End Enum

    ''' <summary>
    ''' Search direction from the radio buttons. GetFRInfo turns it into a start offset, and only UP
    ''' sends ExecuteCommand to FindReverse; FROM_START is a forward search from offset 0.
    ''' </summary>
    Private Enum DIRECTIONS
        DOWN = 0
        UP = 1
        FROM_START = 2
    End Enum

    ''' <summary>
    ''' Which button started a command; FIND makes the replace modes search without replacing for
    ''' that call.
    ''' </summary>
    Private Enum FR_ACTIONS
        FIND = 0
        REPLACE = 1
    End Enum

    ''' <summary>
    ''' Snapshot of one search taken from the dialog. CharBytes is the byte buffer searched, either
    ''' the editor's own array or a file's raw contents. StartPosition is the byte offset where the
    ''' scan begins, and File names the file to read in the in-files modes.
    ''' </summary>
    Private Structure FR_INFO
        Dim State As FR_STATE
        Dim Direction As DIRECTIONS
        Dim FindWhat As String
        Dim ReplaceWith As String
        Dim File As String
        Dim MatchCase As Boolean
        Dim WholeWord As Boolean
        Dim StartPosition As Integer
        Dim CharBytes() As Byte
    End Structure

    ''' <summary>
    ''' What lvwResults currently holds: MESSAGE lines have no tag, PROJECTS items carry a
    ''' PROJECT_NODE_INFO, and FILES and FILES_REPLACED items carry a FileInfo. The context menu and
    ''' the next in-files command choose their behavior from it.
    ''' </summary>
    Private Enum RESULT_STATES
        EMPTY = 0
        MESSAGE = 1
        PROJECTS = 2
        FILES = 3
        FILES_REPLACED = 4
    End Enum

    ''' <summary>
    ''' ShowWindow with SW_SHOWNA displays the window in its current state without activating it;
    ''' the Deactivate handler uses it.
    ''' </summary>
    Private Const SW_SHOWNA As Integer = 8
    Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As IntPtr, _
            ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Document and editor the current command works on. GetFRInfo points them at the active
    ''' document, and FindInFile may switch them to another open document.
    ''' </summary>
    Private m_Doc As frmDoc
    Private m_RTB As RTB
    ''' <summary>
    ''' Set by Hide and cleared by the Show overloads, so Deactivate does not bring back a form that
    ''' was hidden.
    ''' </summary>
    Private m_FormHidden As Boolean
    Private m_CurrentState As FR_STATE
    ''' <summary>
    ''' Options of the last command. Fields that are not rewritten keep their earlier values; for
    ''' example, Direction stays as it was when no direction radio button is checked.
    ''' </summary>
    Private m_FRI As FR_INFO
    Private m_FormSizeCollapsed As Size
    Private m_FormSizeExpanded As Size
    ''' <summary>
    ''' Widest item text measured in the result list, in the units GetStringLenInPoints returns.
    ''' Every clear resets it to the list's client width, so the column only widens for text wider
    ''' than the visible list.
    ''' </summary>
    Private m_iLongestResultString As Int32
    Private m_ResultState As RESULT_STATES
    ''' <summary>
    ''' Converts between the find and replace strings and the byte buffers; string lengths are used
    ''' as byte counts throughout the searches.
    ''' </summary>
    Private Enc As Encoding

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The editor's bytes (RTB.m_CharBytes) are in the default ANSI code page.
        Enc = Encoding.Default
        GetFormSizes()
    End Sub

    ''' <summary>
    ''' Expanded shows the result list below the panels; collapsed ends above it. Taken again on
    ''' Load, which scales the layout to the font (AutoScaleBaseSize).
    ''' </summary>
    Private Sub GetFormSizes() Handles MyBase.Load
        ' SizeFromClientSize adds the border and caption, so assigning these values to Size yields
        ' exactly the wanted client height. Expanded reaches two pixels past the bottom of the
        ' list; collapsed stops at the list's top edge, which leaves the list outside the client
        ' area.
        m_FormSizeExpanded = SizeFromClientSize(New Size(ClientSize.Width, lvwResults.Bottom + 2))
        m_FormSizeCollapsed = SizeFromClientSize(New Size(ClientSize.Width, lvwResults.Top))
    End Sub

    ''' <summary>
    ''' With no open document the form disposes itself and leaves m_Doc and m_RTB as they were;
    ''' otherwise both point at the active document.
    ''' </summary>
    Private Sub GetCurrentRtb()
        If Not IsAnyDocOpen() Then
            Dispose(True)
            Exit Sub
        End If

        m_Doc = Docs(giCurDoc)
        m_RTB = Docs(giCurDoc).RTB
    End Sub

    ''' <summary>
    ''' Switches the dialog into the mode of the pressed choice button. It sets m_CurrentState,
    ''' which GetFRInfo copies into every later command, and paints that button red and the others
    ''' black. Direction applies only to the editor modes, the replace box and button only to
    ''' replace modes, and Replace All only to single-document replace. The form collapses for
    ''' editor modes and expands for in-files modes so the list shows. pnlFind is re-enabled here
    ''' because the project checks disable it when no project is open.
    ''' </summary>
    Private Sub HighlightChoice(ByVal btn As Button)
        Dim btnBuffer As Button
        Dim colsOtherButtons As Collection
        Dim bEnableReplace As Boolean

        colsOtherButtons = New Collection
        pnlFind.Enabled = True

        ' Gathers the three other choice buttons so the loop below can reset their color.
        If btn IsNot btnChoiceFind Then colsOtherButtons.Add(btnChoiceFind)
        If btn IsNot btnChoiceReplace Then colsOtherButtons.Add(btnChoiceReplace)
        If btn IsNot btnChoiceFindInFiles Then colsOtherButtons.Add(btnChoiceFindInFiles)
        If btn IsNot btnChoiceReplaceInFiles Then colsOtherButtons.Add(btnChoiceReplaceInFiles)

        btn.ForeColor = Color.Red

        If btn Is btnChoiceFind Then
            m_CurrentState = FR_STATE.FIND
            grpDirection.Enabled = True
            btnReplaceAll.Visible = False
            bEnableReplace = False
            Size = m_FormSizeCollapsed
        ElseIf btn Is btnChoiceReplace Then
            m_CurrentState = FR_STATE.REPLACE
            grpDirection.Enabled = True
            btnReplaceAll.Visible = True
            bEnableReplace = True
            Size = m_FormSizeCollapsed
        ElseIf btn Is btnChoiceFindInFiles Then
            m_CurrentState = FR_STATE.FIND_IN
            grpDirection.Enabled = False
            btnReplaceAll.Visible = False
            bEnableReplace = False
            Size = m_FormSizeExpanded
        ElseIf btn Is btnChoiceReplaceInFiles Then
            m_CurrentState = FR_STATE.REPLACE_IN
            grpDirection.Enabled = False
            btnReplaceAll.Visible = False
            bEnableReplace = True
            Size = m_FormSizeExpanded
        End If

        lblReplace.Enabled = bEnableReplace
        cmbReplace.Enabled = bEnableReplace
        btnReplace.Enabled = bEnableReplace

        For Each btnBuffer In colsOtherButtons
            btnBuffer.ForeColor = Color.Black
        Next

        colsOtherButtons = Nothing
    End Sub

    Private Sub SetDefaults()
        LoadCaptions()
        HighlightChoice(btnChoiceFind)
    End Sub

    ''' <summary>
    ''' First step of an in-files search: lists every open project as a checkable item tagged with
    ''' its PROJECT_NODE_INFO, for the user to pick before pressing Find. With no project open, only
    ''' a message is shown and pnlFind is disabled until the next choice button re-enables it.
    ''' </summary>
    Private Sub GetProjects()
        Dim fnsi As CProjectHandler.PROJECT_NODE_INFO

        If ProjectHandler.ProjectsCount = 0 Then
            AddResultItem(GetRsc("ERR_FR_NOPROJECTOPENED"), Nothing, , , True)
            pnlFind.Enabled = False
            m_ResultState = RESULT_STATES.MESSAGE
            Exit Sub
        End If

        ' Cleared here because the items below are added with bClearResults False, so they
        ' accumulate.
        lvwResults.Items.Clear()
        m_iLongestResultString = lvwResults.ClientRectangle.Width

        For Each fnsi In ProjectHandler.m_Projs
            AddResultItem(fnsi.Text, fnsi, False, True)
        Next fnsi

        Expand()
        m_ResultState = RESULT_STATES.PROJECTS
    End Sub

    ''' <summary>
    ''' Converts the checked project items into directories to scan. A checked item without a
    ''' project node, or whose node's Tag path is not an existing directory, is removed from the
    ''' list instead. The array grows by one element per accepted folder and stays Nothing when none
    ''' qualifies, which FindInFiles reads as nothing to scan. Example: three checked projects, one
    ''' of whose folders no longer exists, give a two-element array.
    ''' </summary>
    Private Sub GetDirectories(ByRef Directories() As System.IO.DirectoryInfo)
        Dim nIndex As Int32
        Dim lviItem As ListViewItem
        Dim fnsiInfo As CProjectHandler.PROJECT_NODE_INFO

        If ProjectHandler.ProjectsCount = 0 Then
            AddResultItem(GetRsc("ERR_FR_NOPROJECTOPENED"), Nothing, , , True)
            pnlFind.Enabled = False
            m_ResultState = RESULT_STATES.MESSAGE
            Exit Sub
        End If

        nIndex = -1

        For Each lviItem In lvwResults.CheckedItems()
            fnsiInfo = CType(lviItem.Tag, CProjectHandler.PROJECT_NODE_INFO)
            If fnsiInfo.PojectNode Is Nothing Then
                lvwResults.Items.Remove(lviItem)
            ElseIf System.IO.Directory.Exists(CType(fnsiInfo.PojectNode.Tag, String)) Then
                nIndex += 1
                ReDim Preserve Directories(nIndex)
                Directories(nIndex) = New System.IO.DirectoryInfo(CType(fnsiInfo.PojectNode.Tag, String))
            Else
                lvwResults.Items.Remove(lviItem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills every caption from the resource strings on each SetDefaults, so the texts follow
    ''' GetRsc's current values.
    ''' </summary>
    Private Sub LoadCaptions()
        Text = GetRsc("FRM_FR")
        btnChoiceFind.Text = GetRsc("FRM_FR_BTN_CHOICE_FIND")
        btnChoiceReplace.Text = GetRsc("FRM_FR_BTN_CHOICE_REPLACE")
        btnChoiceFindInFiles.Text = GetRsc("FRM_FR_BTN_CHOICE_FINDINFILES")
        btnChoiceReplaceInFiles.Text = GetRsc("FRM_FR_BTN_CHOICE_REPLACEINFILES")
        btnFind.Text = GetRsc("FRM_FR_BTN_FIND")
        btnReplace.Text = GetRsc("FRM_FR_BTN_REPLACE")
        btnReplaceAll.Text = GetRsc("FRM_FR_BTN_REPLACEALL")
        lblFind.Text = GetRsc("FRM_FR_LBL_FIND")
        lblReplace.Text = GetRsc("FRM_FR_LBL_REPLACE")
        ckbMatchCase.Text = GetRsc("FRM_FR_CKB_MATCHCASE")
        ckbWholeWord.Text = GetRsc("FRM_FR_CKB_WHOLEWORD")
        rbFromStart.Text = GetRsc("FRM_FR_RB_FROMSTART")
        rbDown.Text = GetRsc("FRM_FR_RB_DOWN")
        rbUp.Text = GetRsc("FRM_FR_RB_UP")
        mnuCheckAll.Text = GetRsc("FRM_FR_MNU_LOCAL_CHECKALL")
        mnuCheckOpened.Text = GetRsc("FRM_FR_MNU_LOCAL_CHECKOPENED")
        mnuClearChecked.Text = GetRsc("FRM_FR_MNU_LOCAL_CLEARCHECKED")
        mnuCheckClosed.Text = GetRsc("FRM_FR_MNU_LOCAL_CHECKCLOSED")
        mnuOpenChecked.Text = GetRsc("FRM_FR_MNU_LOCAL_OPENCHECKED")
    End Sub

    ''' <summary>
    ''' Adds one line to the result list. bClearResults empties the list first and resets the width
    ''' tracking. bCheckBoxes sets check boxes for the whole list, so the last call decides. bExpand
    ''' opens the form to show the list. When the text is wider than anything measured so far, the
    ''' column grows to that width plus 24 with check boxes or 6 without. Example: with a client
    ''' width of 300, a 420-wide text in a checked list makes the column 444 and the tracked width
    ''' 420. Any error is swallowed, and that line is simply not shown.
    ''' </summary>
    Private Sub AddResultItem(ByVal sText As String, ByVal oTag As Object, _
                Optional ByVal bClearResults As Boolean = True, _
                Optional ByVal bCheckBoxes As Boolean = False, _
                Optional ByVal bExpand As Boolean = False)
        Dim lviItem As ListViewItem
        Dim nLen As Int32

        Try
            lviItem = New ListViewItem(sText)
            lviItem.Tag = oTag

            lvwResults.BeginUpdate()

            If bClearResults Then
                lvwResults.Items.Clear()
                m_iLongestResultString = lvwResults.ClientRectangle.Width
            End If

            lvwResults.CheckBoxes = bCheckBoxes

            lvwResults.Items.Add(lviItem)

            nLen = GetStringLenInPoints(lvwResults, sText)
            If nLen > m_iLongestResultString Then
                hdrDescription.Width = nLen + CType(IIf(lvwResults.CheckBoxes, 24, 6), Int32)
                m_iLongestResultString = nLen
            End If
            lvwResults.EndUpdate()
            If bExpand Then Size = m_FormSizeExpanded
        Catch ex As Exception
            'IgnoreError
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a recent-entry history in both combo boxes, cmbFind on the first pass and cmbReplace
    ''' on the second. When the typed text matches no item exactly, with case counting, it is put at
    ''' the top ahead of the old items; a text already listed leaves the order alone. Example: items
    ''' foo and bar with the text Baz become Baz, foo, bar, while the text foo changes nothing.
    ''' Entries that differ only in case are kept as separate items.
    ''' </summary>
    Private Sub CheckComboStrings()
        Dim sList() As String
        Dim sItem As String
        Dim bNew As Boolean
        Dim nBuffer As Byte
        Dim cmbCheck As ComboBox

        For nBuffer = 0 To 1
            bNew = True
            cmbCheck = CType(IIf(nBuffer = 0, cmbFind, cmbReplace), ComboBox)
            For Each sItem In cmbCheck.Items
                If StrComp(sItem, cmbCheck.Text, CompareMethod.Binary) = 0 Then
                    bNew = False
                    Exit For
                End If
            Next sItem
            If bNew Then
                cmbCheck.BeginUpdate()
                ' An empty list gives a zero-length array, so only the new text is added.
                ReDim sList(cmbCheck.Items.Count - 1)
                cmbCheck.Items.CopyTo(sList, 0)
                cmbCheck.Items.Clear()
                cmbCheck.Items.Add(cmbCheck.Text)
                cmbCheck.Items.AddRange(sList)
                cmbCheck.EndUpdate()
            End If
        Next nBuffer
    End Sub

    Private Sub Expand()
        Size = m_FormSizeExpanded
    End Sub

    Private Sub Collapse()
        Size = m_FormSizeCollapsed
    End Sub

    ''' <summary>
    ''' Whenever the dialog loses activation it is shown again without taking activation, unless
    ''' Hide put it away on purpose.
    ''' </summary>
    Private Sub frmFindReplace_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If Not m_FormHidden Then ShowWindow(Me.Handle, SW_SHOWNA)
    End Sub

    Private Sub btnChoiceFind_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnChoiceFind.MouseDown
        HighlightChoice(CType(sender, Button))
    End Sub

    Private Sub btnChoiceReplace_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnChoiceReplace.MouseDown
        HighlightChoice(CType(sender, Button))
    End Sub

    ''' <summary>
    ''' Find in files always starts from a fresh project list, dropping any earlier file list.
    ''' </summary>
    Private Sub btnChoiceFindInFiles_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnChoiceFindInFiles.MouseDown
        HighlightChoice(CType(sender, Button))
        GetProjects()
    End Sub

    ''' <summary>
    ''' A file list from an earlier Find in files is kept so its checked files can be replaced; any
    ''' other list is replaced by the projects.
    ''' </summary>
    Private Sub btnChoiceReplaceInFiles_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnChoiceReplaceInFiles.MouseDown
        HighlightChoice(CType(sender, Button))
        If m_ResultState <> RESULT_STATES.FILES Then GetProjects()
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        ' The typed texts enter the history before the command runs.
        CheckComboStrings()
        ExecuteCommand(FR_ACTIONS.FIND)
    End Sub

    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        CheckComboStrings()
        ExecuteCommand(FR_ACTIONS.REPLACE)
    End Sub

    ''' <summary>
    ''' Replaces every match in the active document through ReplaceInFile and reports the count. The
    ''' document's path is built from FilePath and FileName. When IsFileOpened reports that path as
    ''' open, ReplaceInFile works on the editor's buffer rather than the disk file. The counter
    ''' starts at zero because ReplaceInFile only adds to it. Any error, such as an unreadable file,
    ''' ends the handler without a message.
    ''' </summary>
    Private Sub btnReplaceAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplaceAll.Click
        Dim fiFileInfo As FileInfo
        Dim nReplaceCounter As Int32

        CheckComboStrings()

        Try
            GetFRInfo()
            fiFileInfo = New FileInfo(m_Doc.FilePath & m_Doc.FileName)
            ReplaceInFile(fiFileInfo, nReplaceCounter)
            AddResultItem(FormatMsg(GetRsc("MSG_REPLACED"), CStr(nReplaceCounter)), Nothing, , , True)
            m_ResultState = RESULT_STATES.MESSAGE
        Catch ex As Exception
            'IgnoreError
        End Try
    End Sub

    ''' <summary>
    ''' Shows the check and open commands only for file lists, and hides every item for messages and
    ''' project lists. Clear checked is enabled only when something is checked. With an empty list,
    ''' the items keep whatever visibility they had before.
    ''' </summary>
    Private Sub mnuLocal_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLocal.Popup
        Dim miItem As MenuItem

        If lvwResults.Items.Count > 0 Then
            Select Case m_ResultState
                Case RESULT_STATES.FILES, RESULT_STATES.FILES_REPLACED
                    mnuCheckAll.Visible = True
                    mnuCheckClosed.Visible = True
                    mnuCheckOpened.Visible = True
                    mnuClearChecked.Visible = True
                    mnuOpenChecked.Visible = True

                    If lvwResults.CheckedItems.Count > 0 Then
                        mnuClearChecked.Enabled = True
                    Else
                        mnuClearChecked.Enabled = False
                    End If
                Case Else
                    For Each miItem In mnuLocal.MenuItems
                        miItem.Visible = False
                    Next miItem
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks every listed file that still exists and drops items whose file is gone. It first
    ''' resets the column to the list width, then widens it to the widest remaining text. The Tag
    ''' cast expects a file list, which this menu only offers in the FILES and FILES_REPLACED
    ''' states; On Error Resume Next skips any failing step.
    ''' </summary>
    Private Sub mnuCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckAll.Click
        On Error Resume Next

        hdrDescription.Width = lvwResults.ClientRectangle.Width
        m_iLongestResultString = hdrDescription.Width
        Dim nBufferLen As Int32

        Dim fi As FileInfo
        Dim lviChild As ListViewItem

        For Each lviChild In lvwResults.Items
            fi = CType(lviChild.Tag, FileInfo)
            If System.IO.File.Exists(fi.FullName) Then
                lviChild.Checked = True
            Else
                lvwResults.Items.Remove(lviChild)
            End If
            nBufferLen = GetStringLenInPoints(lvwResults, lviChild.Text)
            If m_iLongestResultString < nBufferLen Then
                hdrDescription.Width = nBufferLen
                m_iLongestResultString = nBufferLen
            End If
        Next lviChild

    End Sub

    ''' <summary>
    ''' Checks exactly the listed files that exist and that IsFileOpened reports as open; every
    ''' other item is unchecked, so earlier checks are not kept.
    ''' </summary>
    Private Sub mnuCheckOpened_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckOpened.Click
        On Error Resume Next
        Dim lviChild As ListViewItem
        Dim sFileName As String
        Dim iDocIndex As Int32

        For Each lviChild In lvwResults.Items
            sFileName = CType(lviChild.Tag, FileInfo).FullName

            If System.IO.File.Exists(sFileName) Then
                If IsFileOpened(sFileName, iDocIndex) Then
                    lviChild.Checked = True
                    Continue For
                End If
            End If

            lviChild.Checked = False
        Next lviChild

    End Sub

    ''' <summary>
    ''' Unchecks every item and resets the column to the list width; On Error Resume Next skips any
    ''' step that fails.
    ''' </summary>
    Private Sub mnuClearChecked_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClearChecked.Click
        On Error Resume Next

        hdrDescription.Width = lvwResults.ClientRectangle.Width
        m_iLongestResultString = hdrDescription.Width
        Dim nBufferLen As Int32

        Dim lviChild As ListViewItem

        For Each lviChild In lvwResults.Items
            lviChild.Checked = False
        Next lviChild

        nBufferLen = GetStringLenInPoints(lvwResults, lviChild.Text)
        If m_iLongestResultString < nBufferLen Then
            hdrDescription.Width = nBufferLen
            m_iLongestResultString = nBufferLen
        End If

    End Sub

    ''' <summary>
    ''' Inverse of Check opened: checks the existing files that IsFileOpened reports as not open,
    ''' and unchecks the rest, including files that no longer exist.
    ''' </summary>
    Private Sub mnuCheckClosed_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCheckClosed.Click
        On Error Resume Next
        Dim lviChild As ListViewItem
        Dim sFileName As String
        Dim iDocIndex As Int32

        For Each lviChild In lvwResults.Items
            sFileName = CType(lviChild.Tag, FileInfo).FullName

            If System.IO.File.Exists(sFileName) Then
                If Not IsFileOpened(sFileName, iDocIndex) Then
                    lviChild.Checked = True
                    Continue For
                End If
            End If

            lviChild.Checked = False
        Next lviChild
    End Sub

    ''' <summary>
    ''' Opens through FileOpen every checked file that exists and is not yet open, appends the
    ''' opened marker to its text and widens the column if needed. Files already open keep their
    ''' text. With nothing checked, the handler returns at once.
    ''' </summary>
    Private Sub mnuOpenChecked_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenChecked.Click
        On Error Resume Next

        If lvwResults.CheckedItems.Count = 0 Then Exit Sub

        Dim lviBuffer As ListViewItem
        Dim fi As FileInfo
        Dim nLen As Int32
        Dim sFileName As String
        Dim iDocIndex As Int32

        For Each lviBuffer In lvwResults.CheckedItems
            fi = CType(lviBuffer.Tag, FileInfo)
            sFileName = fi.FullName
            If System.IO.File.Exists(sFileName) Then
                If Not IsFileOpened(sFileName, iDocIndex) Then
                    FileOpen(sFileName, True)
                    lviBuffer.Text = sFileName & " " & GetRsc("MSG_OPENED")
                End If
            End If
            nLen = GetStringLenInPoints(lvwResults, lviBuffer.Text)
            If m_iLongestResultString < nLen Then
                hdrDescription.Width = nLen
                m_iLongestResultString = nLen
            End If
        Next lviBuffer
    End Sub

    ''' <summary>
    ''' Because this method Shadows rather than Overrides Form.Show, a call through a Form-typed
    ''' reference runs the base method and skips this setup. On the first show under MDIFrame, the
    ''' owner is set, the captions and Find mode are restored and the form is collapsed, with layout
    ''' suspended meanwhile. A later show with the same owner only makes the form visible again,
    ''' keeping its mode and result list.
    ''' </summary>
    Public Shadows Sub Show()
        If Owner Is MDIFrame Then
            m_FormHidden = False
            MyBase.Show()
            Exit Sub
        End If

        SuspendLayout()
        Owner = MDIFrame
        SetDefaults()
        m_FormHidden = False
        MyBase.Show()
        Collapse()
        ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Same as Show, but for any owner: a different owner resets the dialog to its defaults, while
    ''' the same owner just shows it again.
    ''' </summary>
    Public Shadows Sub Show(ByVal Owner As Form)
        If Not Me.Owner Is Owner Then
            SuspendLayout()
            Me.Owner = Owner
            SetDefaults()
            m_FormHidden = False
            MyBase.Show()
            Collapse()
            ResumeLayout(True)
        Else
            m_FormHidden = False
            MyBase.Show()
        End If

    End Sub

    ''' <summary>
    ''' m_FormHidden is set before hiding, so a Deactivate raised while the window goes away does
    ''' not show it again.
    ''' </summary>
    Public Shadows Sub Hide()
        m_FormHidden = True
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Closing is cancelled and turned into Hide, so the instance, its mode and its result list
    ''' survive until the next Show.
    ''' </summary>
    Private Sub frmFindReplace_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = True
        Hide()
    End Sub

    ''' <summary>
    ''' Copies the dialog's current options into m_FRI and works out where the search starts in the
    ''' active editor. It always points m_Doc and m_RTB at the active document, which FindInFile may
    ''' change afterwards. File and CharBytes are left alone; GetCharBytes fills those.
    ''' </summary>
    Private Sub GetFRInfo()

        m_Doc = Docs(giCurDoc)
        m_RTB = m_Doc.RTB

        m_FRI.State = m_CurrentState
        m_FRI.FindWhat = cmbFind.Text
        m_FRI.ReplaceWith = cmbReplace.Text
        m_FRI.MatchCase = ckbMatchCase.Checked
        m_FRI.WholeWord = ckbWholeWord.Checked

        'Direction
        If rbDown.Checked Then
            m_FRI.Direction = DIRECTIONS.DOWN
        ElseIf rbUp.Checked Then
            m_FRI.Direction = DIRECTIONS.UP
        ElseIf rbFromStart.Checked Then
            m_FRI.Direction = DIRECTIONS.FROM_START
        End If

        'SelectionStart
        Select Case m_FRI.Direction
            Case DIRECTIONS.DOWN
                ' DOWN with a selection starts one byte past the selection start, so the match
                ' already selected is not found again. Example: with bytes 10 to 14 selected the
                ' scan starts at 11; with only a caret at 7 it starts at 7.
                If m_RTB.SelectionLength = 0 Then
                    m_FRI.StartPosition = m_RTB.SelectionStart
                Else
                    m_FRI.StartPosition = m_RTB.SelectionStart + 1
                End If
            Case DIRECTIONS.UP
                ' UP with a selection starts one byte before it. FindReverse looks for a match
                ' whose last byte lies at or before the start, so a selection at 10 to 14 gives a
                ' start of 9, and the selected match, which ends at 14, is skipped.
                If m_RTB.SelectionLength > 0 AndAlso m_RTB.SelectionStart > 0 Then
                    m_FRI.StartPosition = m_RTB.SelectionStart - 1
                Else
                    m_FRI.StartPosition = m_RTB.SelectionStart
                End If
            Case DIRECTIONS.FROM_START
                m_FRI.StartPosition = 0
        End Select
    End Sub

    ''' <summary>
    ''' Loads the bytes to search into m_FRI.CharBytes. The editor modes take the editor's own
    ''' m_CharBytes array by reference and record the document's path. The in-files modes read
    ''' m_FRI.File whole through the reader's BaseStream, so the raw bytes are kept without
    ''' decoding. A missing file leaves CharBytes Nothing, which makes FindForward return -1.
    ''' </summary>
    Private Sub GetCharBytes()
        Select Case m_FRI.State
            Case FR_STATE.FIND, FR_STATE.REPLACE
                m_FRI.File = m_Doc.FilePath & m_Doc.FileName
                m_FRI.CharBytes = m_RTB.m_CharBytes
            Case FR_STATE.FIND_IN, FR_STATE.REPLACE_IN
                If Not File.Exists(m_FRI.File) Then
                    m_FRI.CharBytes = Nothing
                Else
                    Dim sr As New StreamReader(m_FRI.File)
                    ' A zero-length file gives an empty array, and the searches then find nothing.
                    ReDim m_FRI.CharBytes(CInt(sr.BaseStream.Length - 1))
                    sr.BaseStream.Read(m_FRI.CharBytes, 0, CInt(sr.BaseStream.Length))
                    sr.Close()
                    sr = Nothing
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs one Find or Replace command. With bGetInfo the options and the buffer are read afresh,
    ''' and every caller here requests that. An empty find text only shows a message. A Find action
    ''' turns the replace modes into their find modes for this call, so Find in a replace mode just
    ''' moves to the next match.
    ''' </summary>
    Private Sub ExecuteCommand(ByVal action As FR_ACTIONS, Optional ByVal bGetInfo As Boolean = True)
        Dim Range As CHARRANGE
        Dim StringComparision As CompareMethod

        'Begin functional code
        If bGetInfo Then
            GetFRInfo()
            GetCharBytes()
        End If

        If (m_FRI.FindWhat Is Nothing) OrElse (m_FRI.FindWhat.Length = 0) Then
            AddResultItem(GetRsc("ERR_FR_NO_FINDSTRING"), Nothing, , , True)
            m_ResultState = RESULT_STATES.MESSAGE
            Exit Sub
        End If

        Select Case action
            Case FR_ACTIONS.FIND
                Select Case m_FRI.State
                    Case FR_STATE.REPLACE
                        m_FRI.State = FR_STATE.FIND
                    Case FR_STATE.REPLACE_IN
                        m_FRI.State = FR_STATE.FIND_IN
                End Select
        End Select

        Select Case m_FRI.State
            Case FR_STATE.FIND
                ' Searching the editor collapses the form. A match is shown by selecting it; a
                ' miss is shown by a two-line message that expands the form again.
                Size = m_FormSizeCollapsed
                If m_FRI.Direction = DIRECTIONS.UP Then
                    ' FindReverse returns the offset of the match's last byte, so the end is moved
                    ' one past it and the start lies one length before that. Example: a three-byte
                    ' match ending at 12 selects 10 to 13.
                    Range.cpMax = FindReverse()
                    If Range.cpMax > -1 Then
                        Range.cpMax += 1
                        Range.cpMin = Range.cpMax - (m_FRI.FindWhat.Length)
                        m_RTB.SelectRange(Range)
                    Else
                        AddResultItem(GetRsc("ERR_STRING_NOT_FOUND"), Nothing)
                        AddResultItem("[ " & m_FRI.FindWhat & " ]", Nothing, False, , True)
                        m_ResultState = RESULT_STATES.MESSAGE
                    End If
                Else
                    ' FindForward returns the first byte, so the range ends one length later.
                    ' Example: a five-letter match at 40 selects 40 to 45.
                    Range.cpMin = FindForward()
                    If Range.cpMin > -1 Then
                        Range.cpMax = Range.cpMin + (m_FRI.FindWhat.Length)
                        m_RTB.SelectRange(Range)
                    Else
                        AddResultItem(GetRsc("ERR_STRING_NOT_FOUND"), Nothing)
                        AddResultItem("[ " & m_FRI.FindWhat & " ]", Nothing, False, , True)
                        m_ResultState = RESULT_STATES.MESSAGE
                    End If
                End If
                m_RTB.Focus()
            Case FR_STATE.REPLACE
                ' Selection and find text are compared case-insensitively unless Match case is
                ' set. When the selection already equals the find text, it is replaced and the
                ' next match is selected. Otherwise the next match is found first and, if found,
                ' replaced the same way. Either way, one click replaces at most one match and
                ' leaves the following match selected.
                If m_FRI.MatchCase Then
                    StringComparision = CompareMethod.Binary
                Else
                    StringComparision = CompareMethod.Text
                End If

                If StrComp(m_RTB.SelectedText, m_FRI.FindWhat, StringComparision) = 0 Then
                    m_RTB.ReplaceSelection(m_FRI.ReplaceWith.ToCharArray, False)
                    ' Pending window messages are processed before the nested Find re-reads the
                    ' editor's buffer.
                    Application.DoEvents()
                    ExecuteCommand(FR_ACTIONS.FIND, True)
                    ' The nested Find leaves m_FRI.State at FIND, so it is set back to REPLACE for
                    ' the checks that follow.
                    m_FRI.State = FR_STATE.REPLACE
                Else
                    ExecuteCommand(FR_ACTIONS.FIND, True)
                    m_FRI.State = FR_STATE.REPLACE
                    If StrComp(m_RTB.SelectedText, m_FRI.FindWhat, StringComparision) = 0 Then
                        m_RTB.ReplaceSelection(m_FRI.ReplaceWith.ToCharArray, False)
                        Application.DoEvents()
                        ExecuteCommand(FR_ACTIONS.FIND, True)
                        m_FRI.State = FR_STATE.REPLACE
                    End If
                End If
                m_RTB.Focus()
            ' In-files Find either collects a new file list or narrows the current one.
            Case FR_STATE.FIND_IN
                FindInFiles()
            ' The Replace button in Replace in files mode rewrites the checked files of the
            ' current file list.
            Case FR_STATE.REPLACE_IN
                If action = FR_ACTIONS.FIND Then FindInFiles()
                ReplaceInFiles()
        End Select
    End Sub

    ''' <summary>
    ''' Returns the offset of the first match at or after StartPosition, or -1. It looks for the
    ''' find text's first byte with Array.IndexOf, in both letter cases unless Match case is set,
    ''' and compares a window of the text's length at that point. The For variable is set to each
    ''' candidate, so Next resumes one byte after it. Any exception, such as from a window that
    ''' would run past the buffer end in Buffer.BlockCopy, ends the search with -1.
    ''' </summary>
    Private Function FindForward() As Int32
        Dim rblmFindWhat As Int32
        Dim rblmCount As Int32
        Dim nCounter As Int32
        Dim lngBuffer As Int32
        Dim lngLast As Int32
        Dim rbLargeBuffer() As Byte
        Dim rbFindWhat() As Byte
        Dim bFirstChar As Byte
        Dim bLastChar As Byte
        Dim bFirstLower As Boolean

        Try
            'combine current command data
            rblmFindWhat = m_FRI.FindWhat.Length
            rbFindWhat = Enc.GetBytes(m_FRI.FindWhat.ToCharArray)
            ' bLastChar holds the upper-case form of the first byte and bFirstChar its lower-case
            ' form; bFirstLower is True when that first character is upper case.
            bLastChar = CByte(Asc(Char.ToUpper(Chr(rbFindWhat(0)))))
            bFirstChar = CByte(Asc(Char.ToLower(Chr(rbFindWhat(0)))))
            bFirstLower = Char.IsUpper(Chr(rbFindWhat(0)))
            ReDim rbLargeBuffer(rblmFindWhat - 1)

            If IsNothing(m_FRI.CharBytes) Then Return -1

            rblmCount = m_FRI.CharBytes.GetUpperBound(0)
            For lngBuffer = m_FRI.StartPosition To rblmCount
                lngLast = lngBuffer
                ' With Match case, the byte is searched only in the case it was typed.
                If bFirstLower Then
                    lngBuffer = Array.IndexOf(m_FRI.CharBytes, bLastChar, lngBuffer)
                Else
                    lngBuffer = Array.IndexOf(m_FRI.CharBytes, bFirstChar, lngBuffer)
                End If

                ' Without Match case, the other case is searched too and the nearer hit wins.
                ' Example: for Foo in xfoo Foo searched from 0, F is at 5 and f at 1, so 1 is
                ' tried first.
                If Not m_FRI.MatchCase Then
                    If bFirstLower Then
                        nCounter = Array.IndexOf(m_FRI.CharBytes, bFirstChar, lngLast)
                    Else
                        nCounter = Array.IndexOf(m_FRI.CharBytes, bLastChar, lngLast)
                    End If
                    If ((nCounter > -1) AndAlso (lngBuffer > -1) AndAlso (nCounter < lngBuffer)) Then
                        lngBuffer = nCounter
                    ElseIf (lngBuffer = -1) AndAlso (nCounter > -1) Then
                        lngBuffer = nCounter
                    End If
                End If

                ' No byte of either case remains, so there is no further match.
                If lngBuffer = -1 Then Return -1

                ' Three boundary cases follow. A candidate at offset 0 has no byte before it, one
                ' at the last offset has no byte after it, and any other candidate needs both
                ' neighbours checked for Whole word. The four option pairs compare differently:
                ' case-sensitive whole words as strings, case-insensitive ones with Text
                ' comparison, plain case-sensitive matches byte by byte with CompareArrays, and
                ' plain case-insensitive ones as decoded strings.
                If lngBuffer = 0 Then
                    'process as first block
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        ' A match reaching the buffer end counts as ending a word; otherwise the
                        ' next byte must be a separator.
                        If lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then Return lngBuffer
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                ElseIf lngBuffer = rblmCount Then
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer - 1)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer - 1)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then Return lngBuffer
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                Else
                    'process normal block
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        ' Whole word needs a separator before the match, and after it either the
                        ' buffer end or another separator.
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer - 1)) AndAlso (lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat))) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer - 1)) AndAlso (lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat))) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then
                            Return lngBuffer
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                End If
            Next lngBuffer
        Catch ex As Exception
            'IgnoreError
            Return -1
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Mirror of FindForward that scans toward the start. It looks for the find text's last byte at
    ''' or before StartPosition, clamped to the last offset, and returns the offset of that last
    ''' byte of the match, or -1. The compared window starts length minus one bytes earlier.
    ''' Example: with a 20-byte buffer and the caret at 20 the scan starts at 19, and a three-byte
    ''' text ending at 12 is compared against bytes 10 to 12.
    ''' </summary>
    Private Function FindReverse() As Int32
        Try
            Dim rblmFindWhat As Int32
            Dim rblmCount As Int32
            Dim nCounter As Int32
            Dim lngBuffer As Int32
            Dim lngLast As Int32
            Dim rbLargeBuffer() As Byte
            Dim rbFindWhat() As Byte
            Dim bFirstChar As Byte
            Dim bLastChar As Byte
            Dim bFirstLower As Boolean

            rblmFindWhat = m_FRI.FindWhat.Length
            rbFindWhat = Enc.GetBytes(m_FRI.FindWhat.ToCharArray)
            ' bFirstChar holds the upper-case form of the last byte and bLastChar its lower-case
            ' form; bFirstLower is True when the last character is upper case.
            bFirstChar = CByte(Asc(Char.ToUpper(Chr(rbFindWhat(rblmFindWhat - 1)))))
            bLastChar = CByte(Asc(Char.ToLower(Chr(rbFindWhat(rblmFindWhat - 1)))))
            bFirstLower = Char.IsUpper(Chr(rbFindWhat(rblmFindWhat - 1)))
            ReDim rbLargeBuffer(rblmFindWhat - 1)

            If IsNothing(m_FRI.CharBytes) Then Return -1

            rblmCount = m_FRI.CharBytes.GetUpperBound(0)
            ' Next with Step -1 resumes one byte before each candidate the loop variable is set
            ' to.
            For lngBuffer = Math.Min(m_FRI.StartPosition, rblmCount) To 0 Step -1
                lngLast = lngBuffer
                If bFirstLower Then
                    lngBuffer = Array.LastIndexOf(m_FRI.CharBytes, bFirstChar, lngBuffer)
                Else
                    lngBuffer = Array.LastIndexOf(m_FRI.CharBytes, bLastChar, lngBuffer)
                End If

                ' Without Match case, both cases are searched backward and the hit closer to the
                ' start position wins.
                If Not m_FRI.MatchCase Then
                    If bFirstLower Then
                        nCounter = Array.LastIndexOf(m_FRI.CharBytes, bLastChar, lngLast)
                    Else
                        nCounter = Array.LastIndexOf(m_FRI.CharBytes, bFirstChar, lngLast)
                    End If
                    If ((nCounter > -1) AndAlso (lngBuffer > -1) AndAlso (nCounter > lngBuffer)) Then
                        lngBuffer = nCounter
                    ElseIf (lngBuffer = -1) AndAlso (nCounter > -1) Then
                        lngBuffer = nCounter
                    End If
                End If

                If lngBuffer = -1 Then Return -1

                If lngBuffer = 0 Then
                    'process as first block
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer - rblmFindWhat + 1, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            Else
                                lngBuffer -= (rblmFindWhat + 1)
                            End If
                        Else
                            lngBuffer -= (rblmFindWhat + 1)
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If lngBuffer + rblmFindWhat > rblmCount OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer + rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            Else
                                lngBuffer -= (rblmFindWhat + 1)
                            End If
                        Else
                            lngBuffer -= (rblmFindWhat + 1)
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then Return lngBuffer
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                ElseIf lngBuffer = rblmCount Then
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer - rblmFindWhat + 1, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If lngBuffer < rblmFindWhat OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer - rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If lngBuffer < rblmFindWhat OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer - rblmFindWhat)) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then Return lngBuffer
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                Else
                    'process normal block
                    Buffer.BlockCopy(m_FRI.CharBytes, lngBuffer - rblmFindWhat + 1, rbLargeBuffer, 0, rblmFindWhat)
                    If m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        ' Whole word needs a separator right after the last byte, and a separator
                        ' before the first byte unless the match starts at offset 0.
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer + 1)) AndAlso (lngBuffer < rblmFindWhat OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer - rblmFindWhat))) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Binary) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso m_FRI.WholeWord Then
                        If IsWordSeparator(m_FRI.CharBytes(lngBuffer + 1)) AndAlso (lngBuffer < rblmFindWhat OrElse IsWordSeparator(m_FRI.CharBytes(lngBuffer - rblmFindWhat))) Then
                            If StrComp(m_FRI.FindWhat, New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                                Return lngBuffer
                            End If
                        End If
                    ElseIf m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If CompareArrays(rbFindWhat, rbLargeBuffer) Then
                            Return lngBuffer
                        End If
                    ElseIf Not m_FRI.MatchCase AndAlso Not m_FRI.WholeWord Then
                        If StrComp(New String(Enc.GetChars(rbFindWhat)), New String(Enc.GetChars(rbLargeBuffer)), CompareMethod.Text) = 0 Then
                            Return lngBuffer
                        End If
                    End If
                End If
            Next lngBuffer
        Catch ex As Exception
            'IgnoreError
            Return -1
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Runs an in-files search in one of two ways, chosen by m_ResultState. From a project list, it
    ''' takes the checked projects' folders and scans every file below them. From a file list, it
    ''' searches only the checked files again, so repeated Finds narrow the list. Matches become
    ''' checkable file items, and an empty result becomes the not-found message.
    ''' </summary>
    Private Sub FindInFiles()
        Dim diDirInfo() As System.IO.DirectoryInfo
        Dim nBufferInt As Int32
        Dim nBufferDir As DirectoryInfo
        Dim lviFiles() As ListViewItem
        Dim fiBufferFileInfo As FileInfo
        ' Thrown when a file list has nothing checked. The Catch below swallows it before the list
        ' is cleared, so the old file list and the FILES state stay.
        Dim exc As New Exception("No checked items")
        Dim sBuffer As String

        Try
            If m_ResultState <> RESULT_STATES.FILES Then
                GetDirectories(diDirInfo)
                lvwResults.Items.Clear()
                m_iLongestResultString = lvwResults.ClientRectangle.Width
                ' Lets the emptied list repaint before the scan starts.
                Application.DoEvents()
            End If

            ' When no checked project has a usable folder, the project list is shown again.
            If (m_ResultState <> RESULT_STATES.FILES) AndAlso (diDirInfo Is Nothing) Then
                GetProjects()
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            If m_ResultState = RESULT_STATES.FILES Then
                If lvwResults.CheckedItems.Count > 0 Then
                    ReDim lviFiles(lvwResults.CheckedItems.Count - 1)
                Else
                    Throw exc
                End If
                ' The checked items are copied out before the list is cleared, since clearing the
                ' items also empties CheckedItems.
                lvwResults.CheckedItems.CopyTo(lviFiles, 0)
                lvwResults.Items.Clear()
                m_iLongestResultString = lvwResults.ClientRectangle.Width
                Application.DoEvents()
                For nBufferInt = 0 To lviFiles.GetUpperBound(0)
                    fiBufferFileInfo = CType(lviFiles(nBufferInt).Tag, FileInfo)
                    ' FindInFile re-reads the options and the file, then searches it from offset
                    ' 0.
                    If FindInFile(fiBufferFileInfo) Then
                        If IsFileOpened(fiBufferFileInfo.FullName) Then
                            sBuffer = fiBufferFileInfo.FullName & " " & GetRsc("MSG_OPENED")
                        Else
                            sBuffer = fiBufferFileInfo.FullName
                        End If
                        AddResultItem(sBuffer, fiBufferFileInfo, False, True, True)
                    End If
                Next nBufferInt
            Else
                For Each nBufferDir In diDirInfo
                    CheckFilesInSubdir(nBufferDir)
                Next nBufferDir
            End If
        Catch ex As Exception
            'IgnoreError
        End Try

        ' The cursor is restored outside the Try, so an error during the scan does not leave the
        ' wait cursor behind.
        If lvwResults.Items.Count = 0 Then
            AddResultItem(GetRsc("ERR_STRING_NOT_FOUND"), Nothing)
            AddResultItem("[ " & m_FRI.FindWhat & " ]", Nothing, False, , True)
            m_ResultState = RESULT_STATES.MESSAGE
        Else
            m_ResultState = RESULT_STATES.FILES
        End If

        Me.Cursor = Cursors.Default
        lviFiles = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites the checked files of a file list. Without a file list it shows a three-line hint,
    ''' and with nothing checked it shows a single message. Each file that still exists goes through
    ''' ReplaceInFile, and files with replacements are listed again with the opened marker and their
    ''' count. ReplaceCounter counts the changed files; when none changed, only a no-replacement
    ''' message remains.
    ''' </summary>
    Private Sub ReplaceInFiles()
        Dim ReplaceCount As Int32
        Dim ReplaceCounter As Int32
        Dim lviFiles() As ListViewItem
        Dim fiBufferFileInfo As FileInfo
        Dim lviBuffer As ListViewItem
        Dim sBuffer As String
        Dim nMsgLen As Int32

        If m_ResultState <> RESULT_STATES.FILES Then
            AddResultItem(GetRsc("ERR_FR_NOFILESELECTED_1"), Nothing, , , True)
            AddResultItem(GetRsc("ERR_FR_NOFILESELECTED_2"), Nothing, False)
            AddResultItem(GetRsc("ERR_FR_NOFILESELECTED_3"), Nothing, False)
            m_ResultState = RESULT_STATES.MESSAGE
            Exit Sub
        End If

        If lvwResults.CheckedItems.Count = 0 Then
            AddResultItem(GetRsc("ERR_FR_NOFILESELECTED"), Nothing, , , True)
            m_ResultState = RESULT_STATES.MESSAGE
            Exit Sub
        End If

        ReDim lviFiles(lvwResults.CheckedItems.Count - 1)
        lvwResults.CheckedItems.CopyTo(lviFiles, 0)
        lvwResults.Items.Clear()
        hdrDescription.Width = lvwResults.ClientRectangle.Width
        m_iLongestResultString = hdrDescription.Width
        Me.Cursor = Cursors.WaitCursor

        For Each lviBuffer In lviFiles
            fiBufferFileInfo = CType(lviBuffer.Tag, FileInfo)
            If File.Exists(fiBufferFileInfo.FullName) Then
                If (ReplaceInFile(fiBufferFileInfo, ReplaceCount)) Then
                    If IsFileOpened(fiBufferFileInfo.FullName) Then
                        sBuffer = fiBufferFileInfo.FullName & " " & GetRsc("MSG_OPENED")
                    Else
                        sBuffer = fiBufferFileInfo.FullName
                    End If
                    sBuffer &= FormatMsg(GetRsc("MSG_REPLACED"), CStr(ReplaceCount))
                    AddResultItem(sBuffer, fiBufferFileInfo, False, True)
                    nMsgLen = GetStringLenInPoints(lvwResults, sBuffer)
                    If m_iLongestResultString < nMsgLen Then
                        hdrDescription.Width = nMsgLen
                        m_iLongestResultString = nMsgLen
                    End If
                    ReplaceCounter += 1
                End If
                ' ReplaceInFile adds to the counter passed to it, so the counter is zeroed before
                ' the next file.
                ReplaceCount = 0
            Else
                lvwResults.Items.Remove(lviBuffer)
            End If
        Next lviBuffer

        If ReplaceCounter > 0 Then
            m_ResultState = RESULT_STATES.FILES_REPLACED
        Else
            sBuffer = GetRsc("MSG_FR_NOREPLACE")
            AddResultItem(sBuffer, Nothing, , , True)
            nMsgLen = GetStringLenInPoints(lvwResults, sBuffer)
            If m_iLongestResultString < nMsgLen Then
                hdrDescription.Width = nMsgLen
                m_iLongestResultString = nMsgLen
            End If
            m_ResultState = RESULT_STATES.MESSAGE
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Replaces every match in one file's bytes and returns True when anything was replaced, adding
    ''' the count to ReplacedCounter, which callers pass as zero. A file open in the editor is taken
    ''' from the editor's buffer, and the result goes back to that editor without writing the disk
    ''' file. Any other file is opened for exclusive read and write and rewritten in place. The Do
    ''' loop runs twice: the first pass only counts matches to size the new buffer, and the second
    ''' copies the unchanged spans and the replacement bytes into it.
    ''' </summary>
    Private Function ReplaceInFile(ByVal f As FileInfo, ByRef ReplacedCounter As Int32) As Boolean
        Dim bFound As Boolean
        Dim bPrevFound As Boolean
        Dim bOpenedCopy As Boolean
        Dim nNewFileLen As Int32
        Dim fsBuffer As FileStream
        Dim nLastCopiedOffset As Int32
        Dim nCopyOffset As Int32
        Dim nFileOpened As Int32
        Dim sFileCharDataList() As Byte
        Dim sNewFileCharDataList() As Byte
        Dim nFileCharDataListLastUboundWithoutOrig As Int32

        ' The write-back below expects nFileOpened to be -1 for a file that is not open; in that
        ' case the stream stays open until the write-back.
        If IsFileOpened(f.FullName, nFileOpened) Then
            sFileCharDataList = Docs(nFileOpened).RTB.m_CharBytes
            nFileCharDataListLastUboundWithoutOrig = sFileCharDataList.GetUpperBound(0)
        Else
            ' FileShare.None keeps other opens of the file out between the read and the
            ' write-back.
            fsBuffer = f.Open(FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            ReDim sFileCharDataList(CInt(f.Length - 1))
            ' The upper bound comes from the bytes actually read. An empty file gives -1, so the
            ' scan does not run and False is returned.
            nFileCharDataListLastUboundWithoutOrig = (fsBuffer.Read(sFileCharDataList, 0, CInt(f.Length)) - 1)
        End If

        Dim nFindStringLen As Int32
        Dim nReplaceStringLen As Int32
        Dim sFindString() As Byte
        Dim sReplaceString() As Byte
        Dim sActualStringLower As Byte
        Dim sActualStringUpper As Byte
        Dim bIsFirstCharUpper As Boolean
        Dim nCurrentPosition As Int32
        Dim nCurrentPositionLetterCorrection As Int32
        Dim sCharString() As Char

        nFindStringLen = m_FRI.FindWhat.Length
        nReplaceStringLen = m_FRI.ReplaceWith.Length
        sFindString = Enc.GetBytes(m_FRI.FindWhat.ToCharArray)
        sReplaceString = Enc.GetBytes(m_FRI.ReplaceWith.ToCharArray)
        ' sActualStringLower holds the upper-case form of the first byte and sActualStringUpper
        ' its lower-case form; bIsFirstCharUpper selects the typed case when Match case is set.
        sActualStringLower = CByte(Asc(Char.ToUpper(Chr(sFindString(0)))))
        sActualStringUpper = CByte(Asc(Char.ToLower(Chr(sFindString(0)))))
        bIsFirstCharUpper = Char.IsUpper(Chr(sFindString(0)))
        ReDim sCharString(nFindStringLen - 1)

        Dim StringComparision As CompareMethod

        If m_FRI.MatchCase Then
            StringComparision = CompareMethod.Binary
        Else
            StringComparision = CompareMethod.Text
        End If

        Do
            ' The loop variable jumps to each candidate offset, and after a match it moves to the
            ' match's last byte, so Next resumes right after the match and matches never overlap.
            ' Example: in aaaa, the text aa matches at 0 and 2, giving two replacements.
            For nCurrentPosition = 0 To nFileCharDataListLastUboundWithoutOrig
                If m_FRI.MatchCase Then
                    If bIsFirstCharUpper Then
                        nCurrentPosition = Array.IndexOf(sFileCharDataList, sActualStringLower, nCurrentPosition)
                    Else
                        nCurrentPosition = Array.IndexOf(sFileCharDataList, sActualStringUpper, nCurrentPosition)
                    End If
                    If nCurrentPosition = -1 Then Exit For
                Else
                    ' Without Match case, both cases are searched from the same offset and the
                    ' earlier hit is used; when neither case remains, the pass ends.
                    nCurrentPositionLetterCorrection = nCurrentPosition
                    nCurrentPosition = Array.IndexOf(sFileCharDataList, sActualStringLower, nCurrentPosition)
                    nCurrentPositionLetterCorrection = Array.IndexOf(sFileCharDataList, sActualStringUpper, nCurrentPositionLetterCorrection)
                    If nCurrentPosition = -1 And nCurrentPositionLetterCorrection = -1 Then Exit For
                    If nCurrentPosition = -1 And nCurrentPositionLetterCorrection > -1 Then nCurrentPosition = nCurrentPositionLetterCorrection
                    If nCurrentPosition > -1 And nCurrentPositionLetterCorrection > -1 And nCurrentPositionLetterCorrection < nCurrentPosition Then nCurrentPosition = nCurrentPositionLetterCorrection
                End If

                If m_FRI.WholeWord Then
                    ' bPrevFound marks that the candidate starts the text or the byte before it
                    ' is a separator; it is reset after every candidate. The end of the text
                    ' separates too.
                    If (nCurrentPosition = 0) OrElse (IsWordSeparator(sFileCharDataList(nCurrentPosition - 1))) Then bPrevFound = True
                    If bPrevFound AndAlso (nCurrentPosition + nFindStringLen <= nFileCharDataListLastUboundWithoutOrig + 1) AndAlso ((nCurrentPosition + nFindStringLen > nFileCharDataListLastUboundWithoutOrig) OrElse IsWordSeparator(sFileCharDataList(nCurrentPosition + nFindStringLen))) Then
                        Enc.GetChars(sFileCharDataList, nCurrentPosition, nFindStringLen, sCharString, 0)
                        If StrComp(New String(sCharString), m_FRI.FindWhat, StringComparision) = 0 Then
                            bFound = True
                        End If
                    End If
                    bPrevFound = False
                Else
                    ' Without Whole word, a candidate that would run past the end of the buffer
                    ' ends the scan.
                    If nCurrentPosition + nFindStringLen > (nFileCharDataListLastUboundWithoutOrig + 1) Then
                        Exit For
                    Else
                        Enc.GetChars(sFileCharDataList, nCurrentPosition, nFindStringLen, sCharString, 0)
                        If StrComp(New String(sCharString), m_FRI.FindWhat, StringComparision) = 0 Then
                            bFound = True
                        End If
                    End If
                End If

                ' In the second pass, the bytes since the last match are copied, then the
                ' replacement, and the copy point moves past the match. Example: replacing cat at
                ' offset 4 with dog, from a copy point of 0, copies bytes 0 to 3, then dog, and
                ' sets the copy point to 7.
                If bFound Then
                    If bOpenedCopy Then
                        Buffer.BlockCopy(sFileCharDataList, nLastCopiedOffset, sNewFileCharDataList, nCopyOffset, nCurrentPosition - nLastCopiedOffset)
                        nCopyOffset += nCurrentPosition - nLastCopiedOffset
                        Buffer.BlockCopy(sReplaceString, 0, sNewFileCharDataList, nCopyOffset, nReplaceStringLen)
                        nCopyOffset += nReplaceStringLen
                        nLastCopiedOffset = nCurrentPosition + nFindStringLen
                    End If
                    nCurrentPosition += nFindStringLen - 1
                    ReplacedCounter += 1
                End If
                bFound = False
            Next nCurrentPosition

            ' No match in the first pass ends the loop with nothing written. After the second
            ' pass, the remaining tail is copied and the loop ends.
            If ReplacedCounter = 0 Then
                Exit Do
            ElseIf bOpenedCopy Then
                bOpenedCopy = False
                Buffer.BlockCopy(sFileCharDataList, nLastCopiedOffset, sNewFileCharDataList, nCopyOffset, nFileCharDataListLastUboundWithoutOrig - nLastCopiedOffset + 1)
                Exit Do
            Else
                ' The new buffer's upper bound is the old one shifted by the length difference
                ' once per match. Example: 100 bytes, upper bound 99, with a three-letter text
                ' replaced by a five-letter one 4 times gives 99 + 8 = 107, so 108 bytes.
                If nFindStringLen > nReplaceStringLen Then
                    nNewFileLen = nFileCharDataListLastUboundWithoutOrig - ((nFindStringLen - nReplaceStringLen) * ReplacedCounter)
                ElseIf nFindStringLen < nReplaceStringLen Then
                    nNewFileLen = nFileCharDataListLastUboundWithoutOrig + ((nReplaceStringLen - nFindStringLen) * ReplacedCounter)
                Else
                    nNewFileLen = nFileCharDataListLastUboundWithoutOrig
                End If
                ReDim sNewFileCharDataList(nNewFileLen)
                ' The counters are reset so the second pass counts again; its count is what stays
                ' in ReplacedCounter.
                nNewFileLen = 0
                ReplacedCounter = 0
                nLastCopiedOffset = 0
                bOpenedCopy = True
            End If
        Loop
        ' SetLength(0) empties the file and moves the position back to its start, so Write
        ' rewrites the whole file from offset 0 with the new bytes.
        If nFileOpened = -1 AndAlso ReplacedCounter > 0 Then
            fsBuffer.SetLength(0)
            If sNewFileCharDataList IsNot Nothing Then
                fsBuffer.Write(sNewFileCharDataList, 0, sNewFileCharDataList.GetLength(0))
            End If
        End If

        If nFileOpened > -1 Then
            If sNewFileCharDataList IsNot Nothing Then
                ' For an open document, the new bytes are decoded with Enc and passed to the
                ' editor's ReplaceSelection with True.
                Docs(nFileOpened).RTB.ReplaceSelection(Enc.GetChars(sNewFileCharDataList), True)
            End If
        Else
            fsBuffer.Close()
            fsBuffer = Nothing
            ' Refresh updates the FileInfo's cached attributes, such as Length, after the rewrite.
            f.Refresh()
        End If

        If ReplacedCounter > 0 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Tells whether one file contains the find text. It re-reads the dialog options, then searches
    ''' the file's bytes from offset 0. A file whose extension GetTypeFromExt classes as binary is
    ''' reported as no match. So is a file without an extension, because Strings.Right then gets a
    ''' negative length and the Catch returns False. After an open file is searched, m_Doc and m_RTB
    ''' stay on that document.
    ''' </summary>
    Private Function FindInFile(ByVal f As FileInfo) As Boolean
        Dim nDoc As Int32

        GetFRInfo()

        If IsFileOpened(CType(f, FileSystemInfo).FullName, nDoc) Then
            m_FRI.State = FR_STATE.FIND
            ' An open file is searched in its own editor, as ReplaceInFile replaces there.
            m_Doc = Docs(nDoc)
            m_RTB = m_Doc.RTB
        Else
            m_FRI.State = FR_STATE.FIND_IN
            m_FRI.File = CType(f, FileSystemInfo).FullName
        End If
        ' The bytes are loaded before the extension check, so a skipped file is still read. A file
        ' that cannot be read is skipped, and the search goes on with the next one.
        Try
            GetCharBytes()
        Catch ex As Exception
            Return False
        End Try
        m_FRI.StartPosition = 0

        Try
            If GetTypeFromExt(Strings.Right(f.Extension, f.Extension.Length - 1)) = DOC_TYPES.BINARY Then Return False
        Catch ex As Exception
            Return False
        End Try

        If FindForward() > -1 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Scans a folder depth first: its own files in the order GetFiles returns them, then each
    ''' subfolder recursively. Each matching file is appended as a checkable item tagged with its
    ''' FileInfo, and marked when it is open. An exception here, for example from GetFiles on an
    ''' unreadable folder, reaches the Catch in FindInFiles and ends the rest of the scan.
    ''' </summary>
    Private Sub CheckFilesInSubdir(ByVal parentDir As DirectoryInfo)
        Dim fiFile As FileInfo
        Dim sBuffer As String
        Dim diDir As DirectoryInfo

        For Each fiFile In parentDir.GetFiles
            If FindInFile(fiFile) Then
                If IsFileOpened(CType(fiFile, FileSystemInfo).FullName) Then
                    sBuffer = fiFile.FullName & " " & GetRsc("MSG_OPENED")
                Else
                    sBuffer = fiFile.FullName
                End If
                AddResultItem(sBuffer, fiFile, False, True, True)
            End If
        Next fiFile

        For Each diDir In parentDir.GetDirectories
            CheckFilesInSubdir(diDir)
        Next
    End Sub

    ''' <summary>
    ''' Treats each byte as one character. ASCII digits, letters and '_' and the ranges 80-A1 and
    ''' C0-FF count as word bytes. Everything else separates words, including space and '-'.
    ''' </summary>
    Private Function IsWordSeparator(ByVal OneByte As Byte) As Boolean
        Select Case OneByte
            Case &H30 To &H39 'numbers
                Return False
            Case &H41 To &H5A, &H5F 'letters, underscore
                Return False
            Case &H61 To &H7A 'lowercase letters
                Return False
            Case &H80 To &HA1 'international chars
                Return False
            Case &HC0 To &HFF
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Compares arr2 byte by byte over arr1's length only, so any bytes of arr2 beyond that are
    ''' ignored. When arr2 is shorter, the index error is caught and the arrays count as different.
    ''' </summary>
    Private Function CompareArrays(ByVal arr1() As Byte, ByVal arr2() As Byte) As Boolean
        Dim nBuffer As Int32

        Try
            For nBuffer = 0 To arr1.GetUpperBound(0)
                If arr1(nBuffer) <> arr2(nBuffer) Then Return False
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
