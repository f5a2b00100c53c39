Option Explicit On 

Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Imports SHEditBox
Imports Packager

Public Class frmDoc

    'document names
    Public FilePath As String
    Public FileName As String

    'Qick Keyword Menu
    Public EnableQKM As Boolean = True

    Private m_QKMStyle As QKM_STYLES = QKM_STYLES.TWOCHARS
    Public Property QKMStyle() As QKM_STYLES
        Get
            Return m_QKMStyle
        End Get
        Set(ByVal Value As QKM_STYLES)
            m_QKMStyle = Value
        End Set
    End Property

    'used to pre-select code tab
    Public SelCodeTabID As Integer = -1

    'used to restore code info from another doc
    Private m_StoredClasses() As TreeNode
    Private m_StoredLabels() As ListViewItem
    Private m_StoredErrors() As ListViewItem
    Private m_TopClassNode As TreeNode
    Private m_iTopLabelItemID As Integer
    Private m_iTopErrorItemID As Integer

    'in oder to assess if the document was already loaded
    Public Loading As Boolean = True

    Public Deleted As Boolean

    'in order to avoid updates when the doc is loaded
    Public HasCodeInfo As Boolean

    ''' <summary>
    ''' This is set when the context menu opens and consumed and cleared by mnucCHExplain_Click.
    ''' </summary>
    Private m_sKeyWord As String

    '     ======================================================
    '                            FORM METHODS
    '     ------------------------------------------------------

    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Hide()
        Me.SuspendLayout()

        'set MDI parent
        Me.MdiParent = OFPMDE.MDIFrame
        Me.Dock = DockStyle.Fill
        Panel1.SendToBack()

        Me.ResumeLayout(True)

        LoadUISettings()

    End Sub

    '   ================================================================
    '                Document Editing Methods
    '   ----------------------------------------------------------------

    Private WithEvents m_CIT As CCodeInfoTimer

    '    --------------------- DOC TYPE -------------------

    Public Property DocType() As DOC_TYPES
        Get
            Return RTB.m_DocType
        End Get
        Set(ByVal Value As DOC_TYPES)
            ' QKMLoadKwds reads RTB.m_DocType, so each branch must set the type before loading
            ' the keywords. SQF shares the SQS dictionary, and H shares the CPP one.
            Select Case Value
                Case DOC_TYPES.SQS
                    RTB.m_DocType = DOC_TYPES.SQS
                    RTB.m_KwdDict = KwdDictSQS

                    QKMLoadKwds()

                Case DOC_TYPES.SQF
                    RTB.m_DocType = DOC_TYPES.SQF
                    RTB.m_KwdDict = KwdDictSQS

                    QKMLoadKwds()

                Case DOC_TYPES.EXT
                    RTB.m_DocType = DOC_TYPES.EXT
                    RTB.m_KwdDict = KwdDictEXT

                    QKMLoadKwds()

                Case DOC_TYPES.CPP
                    RTB.m_DocType = DOC_TYPES.CPP
                    RTB.m_KwdDict = KwdDictCPP

                    QKMLoadKwds()

                    lbQKM.Width = 105
                    lbQKM.Height = 45

                Case DOC_TYPES.H
                    RTB.m_DocType = DOC_TYPES.H
                    RTB.m_KwdDict = KwdDictCPP

                    QKMLoadKwds()
                Case Else
                    ' CSV, PKT, INI and other types only change the type. The keyword
                    ' dictionary and the menu entries keep whatever the previous type loaded.
                    RTB.m_DocType = Value
            End Select
        End Set
    End Property

    Public Sub LoadUISettings()
        ' The constructor calls this too. Without UI settings the control keeps its designer
        ' defaults.
        If UI Is Nothing Then Exit Sub

        Me.SuspendLayout()
        RTB.SuspendLayout()

        ' Assigning DocType to itself reruns the setter, which reloads the dictionary and the
        ' keyword menu for the current type.
        DocType = DocType

        RTB.ForeColor = UI.Colors.Text
        RTB.m_DocColors = UI.Colors

        RTB.Font = UI.Font
        RTB.BackColor = UI.BackColor

        RTB.m_bKwdCasing = UI.KwdCasing
        RTB.m_KwdSignfHandling = UI.KwdSignfHandling
        RTB.m_bSHCommentsOnly = UI.SHCommentsOnly

        m_QKMStyle = UI.QKMStyle

        RTB.Invalidate()

        RTB.ResumeLayout()
        Me.ResumeLayout()

    End Sub

    Public Sub ResetCodeInfo()

        'initiate a code info timer
        'to force code info refresh
        RTB_CodeChanged()

    End Sub

    Public Sub StoreInfos()

        'store class/label nodes
        Select Case RTB.m_DocType

            Case DOC_TYPES.SQS, DOC_TYPES.CSV

                'store label listview items
                If MDIFrame.lvwLabels.Items.Count > 0 Then

                    MDIFrame.lvwLabels.BeginUpdate()
                    ' TopItem is read before the items are cleared so the scroll position can
                    ' be restored later. m_iTopLabelItemID is written only here, so it keeps
                    ' the value from the last time labels were stored.
                    m_iTopLabelItemID = MDIFrame.lvwLabels.TopItem.Index
                    ReDim m_StoredLabels(MDIFrame.lvwLabels.Items.Count - 1)
                    ' The items are copied out and then cleared from the shared list. Clearing
                    ' is required because a ListViewItem can belong to only one ListView, and
                    ' RestoreInfos would fail adding items that are still owned by this list.
                    MDIFrame.lvwLabels.Items.CopyTo(m_StoredLabels, 0)
                    MDIFrame.lvwLabels.Items.Clear()
                    MDIFrame.lvwLabels.EndUpdate()

                Else
                    m_StoredLabels = Nothing
                End If

            Case DOC_TYPES.EXT, DOC_TYPES.H, DOC_TYPES.CPP, DOC_TYPES.SQM

                'store class nodes
                If MDIFrame.tvwStruct.Nodes.Count > 0 Then

                    MDIFrame.tvwStruct.BeginUpdate()
                    m_TopClassNode = MDIFrame.tvwStruct.TopNode
                    ' A stored array is left non-Nothing only when it holds at least one
                    ' element. RestoreInfos relies on this when it reads Items(Count - 1).
                    ReDim m_StoredClasses(MDIFrame.tvwStruct.Nodes.Count - 1)
                    ' As with the labels, nodes must leave this tree before they can be added
                    ' again. A TreeNode cannot sit in two trees or twice in one.
                    MDIFrame.tvwStruct.Nodes.CopyTo(m_StoredClasses, 0)
                    MDIFrame.tvwStruct.Nodes.Clear()
                    MDIFrame.tvwStruct.EndUpdate()

                Else
                    m_StoredClasses = Nothing
                End If

        End Select

        'store errors
        If MDIFrame.lvwErrors.Items.Count() > 0 Then
            m_iTopErrorItemID = MDIFrame.lvwErrors.TopItem.Index
            ReDim m_StoredErrors(MDIFrame.lvwErrors.Items.Count - 1)
            MDIFrame.lvwErrors.Items.CopyTo(m_StoredErrors, 0)
            MDIFrame.lvwErrors.Items.Clear()
        Else
            m_StoredErrors = Nothing
        End If

    End Sub

    Public Sub RestoreInfos()
        'restore class/label nodes
        Select Case RTB.m_DocType

            Case DOC_TYPES.SQS, DOC_TYPES.CSV

                'restore label listview items
                If Not m_StoredLabels Is Nothing Then

                    LockWindowUpdate(MDIFrame.lvwLabels.Handle)
                    MDIFrame.lvwLabels.Items.Clear()
                    MDIFrame.lvwLabels.Items.AddRange(m_StoredLabels)
                    ' Scrolling to the last item first and then to the saved top item makes
                    ' the list scroll back up until that item is at the top. With 100 items
                    ' and a saved top of 40, row 40 becomes the first visible row.
                    MDIFrame.lvwLabels.Items(MDIFrame.lvwLabels.Items.Count - 1).EnsureVisible()
                    MDIFrame.lvwLabels.Items(m_iTopLabelItemID).EnsureVisible()
                    LockWindowUpdate(IntPtr.Zero)

                End If

            Case DOC_TYPES.EXT, DOC_TYPES.H, DOC_TYPES.CPP, DOC_TYPES.SQM

                'restore class nodes
                If Not m_StoredClasses Is Nothing Then
                    ' m_TopClassNode was captured in the same StoreInfos branch that filled
                    ' m_StoredClasses, so it belongs to these nodes.
                    LockWindowUpdate(MDIFrame.tvwStruct.Handle)
                    MDIFrame.tvwStruct.Nodes.Clear()
                    MDIFrame.tvwStruct.Nodes.AddRange(m_StoredClasses)
                    SendMessage(MDIFrame.tvwStruct.Handle, 4363, 5, m_TopClassNode.Handle)
                    LockWindowUpdate(IntPtr.Zero)
                End If

        End Select

        'restore errors
        If Not m_StoredErrors Is Nothing Then
            LockWindowUpdate(MDIFrame.lvwErrors.Handle)
            ' The stored errors are kept for every document type, not only for those with
            ' labels or classes.
            MDIFrame.lvwErrors.Items.Clear()
            MDIFrame.lvwErrors.Items.AddRange(m_StoredErrors)
            MDIFrame.lvwErrors.Items(MDIFrame.lvwErrors.Items.Count - 1).EnsureVisible()
            If m_iTopErrorItemID < MDIFrame.lvwErrors.Items.Count Then
                MDIFrame.lvwErrors.Items(m_iTopErrorItemID).EnsureVisible()
            End If
            LockWindowUpdate(IntPtr.Zero)
        End If

    End Sub

    '   =======================================================
    '                  FOCUS METHODS
    '   -------------------------------------------------------

    Public Overloads Function Focus() As Boolean
        ' Errors from focusing are ignored. The result comes from RTB.Focus alone.
        On Error Resume Next

        Activate() ' Mono brings a focused MDI child to the front only when it is activated
        MyBase.Focus()
        Return RTB.Focus()

    End Function


    '   ====================================================================================
    '   RTB EVENTS
    '   ------------------------------------------------------------------------------------

    Public DocID As Integer

    Private Sub RTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                           Handles RTB.TextChanged

        ' While the document is loading, the status bar is not refreshed.
        If Me.Loading Then Exit Sub

        'if the label list is on focus, if forces the 
        'rtb to refresh itself, and the cursor obviously disappears 
        MDIFrame.RefreshSB(DocID, True)

    End Sub


    '    --------------------- CSV STUFF + CODE INFO TIMER -------------------

    Private Sub RTB_CodeChanged() Handles RTB.CodeChanged

        Dim arrLVI() As ListViewItem
        Dim item As ListViewItem

        Select Case DocType

            Case DOC_TYPES.CSV

                'GET CSV ROW NAMES
                arrLVI = RTB.GetCSVRowNames()

                'clear error list
                MDIFrame.lvwErrors.Items.Clear()

                If Not IsNothing(arrLVI) Then

                    Try

                        'get top row ID
                        Dim _topID As Integer

                        If MDIFrame.lvwLabels.Items.Count > 0 Then
                            _topID = MDIFrame.lvwLabels.TopItem.Index
                        End If

                        MDIFrame.lvwLabels.SuspendLayout()
                        MDIFrame.lvwLabels.BeginUpdate()

                        'update list
                        MDIFrame.lvwLabels.Items.Clear()
                        MDIFrame.lvwLabels.Items.AddRange(arrLVI)

                        'restore top item position (if possible)
                        If MDIFrame.lvwLabels.Items.Count > 0 Then

                            'make sure last label is visible
                            MDIFrame.lvwLabels.EnsureVisible(MDIFrame.lvwLabels.Items.Count - 1)

                            'position the upper label in the first position
                            'or at the best possible postion
                            If MDIFrame.lvwLabels.Items.Count >= _topID + 1 Then
                                MDIFrame.lvwLabels.EnsureVisible(_topID)
                            End If
                        End If

                        MDIFrame.lvwLabels.EndUpdate()
                        MDIFrame.lvwLabels.Refresh()
                        MDIFrame.lvwLabels.ResumeLayout(True)
                    Catch ex As Exception
                        MDIFrame.lvwLabels.EndUpdate()
                        MDIFrame.lvwLabels.Refresh()
                        MDIFrame.lvwLabels.ResumeLayout(True)
                    End Try

                Else
                    'labvell new CSV file
                    MDIFrame.lvwLabels.Items.Clear()
                End If

                'display CSV header error if any
                Select Case RTB.m_CSVHeaderError
                    Case CSV_HEADER_ERRORS.BAD_FIRST_FIELD
                        item = New ListViewItem
                        item.SubItems(0).Text = GetRsc("ERR_CSV_BAD_HEADER_FIRST_FIELD")
                        MDIFrame.lvwErrors.Items.Add(item)

                    Case CSV_HEADER_ERRORS.MISSING_HEADER
                        item = New ListViewItem
                        item.SubItems(0).Text = GetRsc("ERR_CSV_MISSING_HEADER")
                        MDIFrame.lvwErrors.Items.Add(item)

                    Case CSV_HEADER_ERRORS.UNSPECIFIED
                        item = New ListViewItem
                        item.SubItems(0).Text = GetRsc("ERR_CSV_UNSPECIFIED")
                        MDIFrame.lvwErrors.Items.Add(item)

                End Select

            Case Else
                ' A Nothing byte buffer is treated as an empty document, so all three panes
                ' are cleared instead of starting a timer.
                If RTB.m_CharBytes Is Nothing Then
                    'labvell new file
                    MDIFrame.tvwStruct.Nodes.Clear()
                    MDIFrame.lvwErrors.Items.Clear()
                    MDIFrame.lvwLabels.Items.Clear()

                Else
                    ' Each code change replaces m_CIT. Reassigning a WithEvents field unhooks
                    ' the old timer's events, so only the latest timer's TimerDisposed is
                    ' handled.
                    m_CIT = New CCodeInfoTimer(RTB)

                End If
        End Select

    End Sub

    '    --------------------- MISC EVENTS -------------------


    '     ------------------------------------------------------------------------
    '                             WORD_ENCOUNTERED
    '     ------------------------------------------------------------------------

    Private Sub RTB_WordEncountered(ByVal Word As String, _
                                     ByVal ChRg As SHEditBox.CHARRANGE) _
                 Handles RTB.WordEncountered

        Dim iInsPt As Integer = RTB.SelectionStart

        ' do not process the word if its definition point comes after the
        ' current insertion point, as this may be a word that is only being
        ' partially typed
        If ChRg.cpMin >= iInsPt Then Exit Sub

        'if type cleared,
        Select Case DocType()

            Case DOC_TYPES.SQF, DOC_TYPES.EXT, DOC_TYPES.H, DOC_TYPES.CPP

                If RTB.IsPosInComment(iInsPt, Nothing) Then Exit Sub
                If RTB.IsPosInCSLComment(iInsPt, Nothing) Then Exit Sub

                ' only include keywords in certain cases
                If UI.QKMShowInQuotes = False AndAlso _
                   RTB.IsPosInQuotes(iInsPt, Nothing) Then Exit Sub

            Case DOC_TYPES.SQS

                If RTB.IsPosInComment(iInsPt, Nothing) _
                OrElse RTB.IsPosInLabel(iInsPt, Nothing) Then Exit Sub

                ' only include keywords in certain cases
                If UI.QKMShowInQuotes = False AndAlso _
                    RTB.IsPosInQuotes(iInsPt, Nothing) Then Exit Sub

            ' These document types never show the keyword menu.
            Case DOC_TYPES.CSV, DOC_TYPES.PKT, DOC_TYPES.INI

                Exit Sub

        End Select

        'IF THERE ARE QKM SUGGESTIONS THAT MATCH
        If QKMKeywordFragmentExists(Word) Then

            If Not lbQKM.Visible Then
                QKMSetPos(ChRg.cpMin)
                QKMShow()
            End If

        Else
            ' if necessary, hide the keyword menu
            If lbQKM.Visible Then QKMHide()
        End If

    End Sub

    '   ------------------------------- KEYDOWN HANDLER ----------------------------------
    Private Sub RTB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                Handles RTB.KeyDown

        If Not lbQKM.Visible Then Exit Sub

        Select Case e.KeyData
            Case Keys.Insert
                QKMInsertKeyword()
                e.Handled = True

            Case Keys.Enter
                ' The RTB drops this Enter's character while the menu is in view.
                QKMInsertKeyword()

            Case Keys.Escape
                QKMHide()
                e.Handled = True

            Case Keys.Down, Keys.Up, Keys.PageDown, Keys.PageUp
                ' The arrow and page keys are forwarded to the menu, so its selection moves
                ' while focus and the caret stay in the RTB.
                SendMessage(lbQKM.Handle, 256, CType(e.KeyData, Integer), 0) ' pass the keys to the listview
                e.Handled = True
        End Select

    End Sub

    '    --------------------- EDIT FILE (doc) EVENTS -------------------
    Private Sub RTB_ModifiedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                             Handles RTB.ModifiedChanged

        ' The tab title is not marked as modified during loading. The " * " suffix marks
        ' unsaved changes.
        If Me.Loading Then Exit Sub


        On Error Resume Next

        Dim tab As TabPage = TopFrame.GetTab(DocID)
        If RTB.Modified Then
            tab.Text = FileName & " * "
        Else
            tab.Text = FileName & " "
        End If

        tab = Nothing

    End Sub


#Region " Keyword Menu code "

    '    ===============================================================
    '             QUICK KEYWORD METHODS
    '    ==============================================================


    '    ------------------ LOAD KEYWORDS ----------------------

    Private Sub QKMLoadKwds()

        lbQKM.BeginUpdate()
        lbQKM.Items.Clear()

        Dim strKeyword As String

        Select Case RTB.m_DocType

            Case DOC_TYPES.SQS, DOC_TYPES.SQF
                For Each strKeyword In KwdDictSQS.Items()
                    lbQKM.Items.Add(strKeyword)
                Next

            Case DOC_TYPES.EXT
                For Each strKeyword In KwdDictEXT.Items()
                    lbQKM.Items.Add(strKeyword)
                Next

            Case DOC_TYPES.CPP, DOC_TYPES.H
                For Each strKeyword In KwdDictCPP.Items()
                    lbQKM.Items.Add(strKeyword)
                Next

        End Select

        lbQKM.EndUpdate()

    End Sub

    '    ----------------- SET POS IN PARENT --------------------

    Private Sub QKMSetPos(ByVal iStartPos As Integer)

        Dim pt As Point
        Dim rctRTB As Rectangle = RTB.ClientRectangle

        Dim iYOffset As Short = 3
        Dim iXOffset As Short = 4

        ' The placement below compares pt with RTB.ClientRectangle, so pt is used as a
        ' position inside the RTB.
        SendMessage(RTB.Handle, 1062, pt, iStartPos)

        ' The menu flips to the left of pt when it would cross the right edge. With a client
        ' area 400 wide, a menu 150 wide and pt.X = 300, 396 < 450, so X becomes 300 - 150 + 4
        ' = 154.
        If rctRTB.Right - iXOffset < pt.X + lbQKM.Width Then
            pt.X = pt.X - lbQKM.Width + iXOffset
        Else
            pt.X = pt.X + iXOffset
        End If

        If rctRTB.Bottom < pt.Y + lbQKM.Height Then
            pt.Y = pt.Y - lbQKM.Height + iYOffset
        Else
            ' When there is room below, the menu is placed under the current line, one font
            ' height plus 3 pixels lower.
            pt.Y = pt.Y + (RTB.Font.Height + iYOffset)
        End If

        lbQKM.Location = pt

    End Sub

    '    ----------------- SHOW --------------------

    Private Sub QKMShow()

        lbQKM.SuspendLayout()
        ' The anchor is set only while the menu is shown and reset to None in QKMHide.
        lbQKM.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        lbQKM.BringToFront()
        lbQKM.Visible = True
        ' This flag lets the RTB know the menu is open. QKMHide clears it again.
        RTB.m_QKMInView = True
        lbQKM.ResumeLayout()

    End Sub

    '    ----------------- HIDE --------------------

    Private Sub QKMHide()

        lbQKM.Anchor = System.Windows.Forms.AnchorStyles.None
        lbQKM.Visible = False
        RTB.m_QKMInView = False

    End Sub

    '    ----------------- SELECT KEYWORD --------------------

    Private Sub QKMInsertKeyword()

        Dim rg As SHEditBox.CHARRANGE
        Dim hwndRTB As IntPtr = RTB.Handle

        RTB.GetWordFromPos(rg, -1)
        rg.cpMax = rg.cpMax + 1

        ' hide the selection and take the focus away from the richedit
        ' control while the partial word is being replaced
        SendMessage(hwndRTB, 1087, 1, 0)
        SendMessage(hwndRTB, 8, 0, 0)
        ' select the partial word in the richedit control so that it
        ' will be replaced by the ListBox selection text
        SendMessage(hwndRTB, 1079, 0, rg)

        ' replace the selection with the ListBox selected value
        SendMessage(hwndRTB, 194, 1, CStr(lbQKM.SelectedItem))

        ' show the selection again and give the focus back
        SendMessage(hwndRTB, 1087, 0, 0)
        SendMessage(hwndRTB, 7, 0, 0)

        ' hide the ListBox
        QKMHide()
        RTB.Focus()

    End Sub

    '    ------------------------- KWD ENCOUNTERED --------------------------

    Private Function QKMKeywordFragmentExists(ByVal sFragment As String) As Boolean

        If sFragment Is Nothing Then Return False

        Dim result As Boolean

        ' look for the word that the user typed
        ' (case-insensitive comparison when doing comparison)
        Dim iResult As Integer = lbQKM.FindString(sFragment)

        'if not item found, exit
        If iResult < 0 Then Return False

        'if the fragment length is valide

        Select Case m_QKMStyle

            'If QKMStyle = 1 then fragment must be at least 1 char in length
            Case QKM_STYLES.ONECHAR
                If sFragment.Length >= 1 Then result = True

                'If QKMStyle = 2 then fragment must be at least 2 chars in length
            Case QKM_STYLES.TWOCHARS
                If sFragment.Length >= 2 Then result = True

                'If QKMStyle = 3 then fragment must be at least 3 chars in length
            Case QKM_STYLES.THREECHARS
                If sFragment.Length >= 3 Then result = True

        End Select


        'if the typed word is shorter than the list one
        If result And sFragment.Length < lbQKM.Items(iResult).Length Then

            lbQKM.SelectedIndex = iResult
            lbQKM.TopIndex = iResult
            Return True

        End If

        Return False

    End Function

    '   ---------------------- DOUBLECLICK HANDLER -----------------------------
    Private Sub lbQKM_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbQKM.DoubleClick

        QKMInsertKeyword()

    End Sub

    '   ---------------------- ENTER KEY IN LBQKM-----------------------------
    Private Sub lbQKM_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles lbQKM.KeyDown

        If e.KeyCode = Keys.Enter Then

            ' RTB_KeyDown only acts while the menu is visible, so Enter in the list box
            ' inserts the keyword only in that state.
            RTB_KeyDown(sender, e)

        End If

    End Sub


#End Region

    '     ======================================================
    '                       CODE INFO TIMER EVENT
    '     ------------------------------------------------------

    Private Sub m_CIT_TimerDisposed() Handles m_CIT.TimerDisposed

        Select Case RTB.m_DocType

            Case DOC_TYPES.SQS

                MDIFrame.lvwLabels.BeginUpdate()
                MDIFrame.lvwLabels.Items.Clear()
                ' The timer may produce no labels. In that case the list is simply left empty.
                If Not m_CIT.m_arrNewListItems Is Nothing Then
                    MDIFrame.lvwLabels.Items.AddRange(m_CIT.m_arrNewListItems)
                End If
                MDIFrame.lvwLabels.EndUpdate()

            Case DOC_TYPES.EXT, DOC_TYPES.CPP, DOC_TYPES.H, DOC_TYPES.SQM

                Dim TVM As New CTreeNodesManager()
                TVM.ReplaceNodes(MDIFrame.tvwStruct, m_CIT.m_arrNewTreeNodes)

        End Select

        ' After its results are applied, the timer is disposed and released, so m_CIT is
        ' Nothing until the next code change.
        m_CIT.Dispose()
        m_CIT = Nothing

        ' The collectors mark the errors; they are drawn only with "underline incorrect code" on.
        If Not UI.UnderlineIncorrectCode Then RTB.ClearErrorRanges()
        RTB.Invalidate()

    End Sub


    Private Sub mnucCHExplain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucCHExplain.Click

        Application.DoEvents()

        Dim objChm As CHtmlHelp

        'execute the appopriate help system
        If UI.HelpSystem = CUIProperties.HELP_SYSTEM.RUPRT Then

            objChm = New CHtmlHelp
            If m_sKeyWord Is Nothing Then
                objChm.ShowHelp(1001)
            Else
                objChm.ShowHelp(m_sKeyWord)
            End If
            objChm = Nothing

        ElseIf UI.HelpSystem = CUIProperties.HELP_SYSTEM.BIS Then

            If Not m_sKeyWord Is Nothing Then

                ' The BIS viewer is created once on first use and reused afterwards.
                If BISHelp Is Nothing Then
                    BISHelp = New CFormViewer()
                End If
                BISHelp.ShowCommandTopic(BisCmds(m_sKeyWord))

            Else

                Try
                    ' Without a keyword, the command reference page in the startup folder's
                    ' Help folder is opened. If that fails, the user sees the error text.
                    OpenDocument(Application.StartupPath + "\Help\ComRef\comref.html")
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "OFPMDE")
                End Try

            End If

        End If

        'reinit sKeyword for the MsgBox
        m_sKeyWord = Nothing

    End Sub


    Private Sub mnucCH_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnucCH.Popup
        Dim iSelStart As Integer
        Dim strCH As String
        iSelStart = RTB.SelectionStart

        strCH = RTB.GetCommandHelp(iSelStart, m_sKeyWord)

        ' The Explain Command item is enabled only when a keyword was found at the caret by
        ' the call above.
        mnucCHExplain.Enabled = Not IsNothing(m_sKeyWord)

    End Sub

End Class
