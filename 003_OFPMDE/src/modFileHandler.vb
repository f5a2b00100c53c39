' Manages the editor's open documents, which live in the shared Docs array, from creating blank or
' file-backed documents to saving, closing and querying them. GetNewDoc fills the first empty slot
' that FindFreeIndex finds, or grows the array, and stamps each document's DocID with its slot
' index, so tab calls and every iDocId parameter refer to array positions. A document keeps its
' folder (FilePath, ending in a separator) and its name (FileName) apart, and save, close and
' duplicate checks join them into a full path. Passing -1 to the save and close routines targets
' the current document, giCurDoc. GetFileInformationHeader reads a header template from the
' FILEINFO_FILE XML for new blank documents.
Option Strict On
Option Explicit On
Imports System.XML

Module modFileHandler
    ''' <summary>
    ''' Builds an untitled document of the given type whose title is the untitled resource string
    ''' followed by "(*.ext)". Loading stays True until the form is shown, its tab is added and its
    ''' editor is focused.
    ''' </summary>
    Public Sub FileOpenEmpty(Optional ByVal enmDocType As SHEditBox.DOC_TYPES = SHEditBox.DOC_TYPES.SQF)

        Dim iNewDocID As Integer
        Dim sData As String

        iNewDocID = GetNewDoc()
        ' Paired with the ResumeLayout at the end, so layout runs once after setup.
        Docs(iNewDocID).SuspendLayout()

        With Docs(iNewDocID)
            .Loading = True
            .FileName = GetRsc("STR_FILE_UNTITLED") & " (*." & GetExtFromType(enmDocType) & ")"
            .FilePath = ""
            .DocType = enmDocType

            Select Case enmDocType
                Case SHEditBox.DOC_TYPES.SQF, SHEditBox.DOC_TYPES.SQS, _
                     SHEditBox.DOC_TYPES.FSM, SHEditBox.DOC_TYPES.HPP, _
                     SHEditBox.DOC_TYPES.INI, SHEditBox.DOC_TYPES.HTM, _
                     SHEditBox.DOC_TYPES.CPP, SHEditBox.DOC_TYPES.EXT

                    ' HPP qualifies for a header but, unlike the other listed types, gets no code
                    ' info.
                    If Not enmDocType = SHEditBox.DOC_TYPES.HPP Then
                        .HasCodeInfo = True
                    End If

                    'Are we supposed to insert the file header? 
                    If Not gbCloseFileOnStartup AndAlso UI.InsertInfoHeaders.Enabled Then

                        'Is there a file header for that file type?
                        sData = GetFileInformationHeader(enmDocType)
                        ' An empty result means no header entry matched this type and language, or
                        ' the config could not be read, so nothing is inserted.
                        If (sData.Length > 0) Then
                            sData &= Environment.NewLine

                            .RTB.AppendText(sData)
                            ' The inserted header is not counted as an edit, so closing an
                            ' untouched new document does not ask to save.
                            .RTB.Modified = False
                            Application.DoEvents()
                            .RTB.SelectionStart = 0
                            Application.DoEvents()
                        End If
                    End If
            End Select

            ' Called for every type, including those outside the case list above.
            Call MDIFrame.SetupCodeTabs(enmDocType)

        End With

        With Docs(iNewDocID)
            .Show()
            .RTB.Show()
            TopFrame.Show()
            Call TopFrame.AddTab(iNewDocID)
            .RTB.Focus()
            .Loading = False
        End With

        Call MDIFrame.RefreshSB(-1, False)
        Docs(iNewDocID).ResumeLayout()

    End Sub

    ''' <summary>
    ''' Returns True only when a new document was loaded. With no path it shows the open dialog,
    ''' starting at the last open folder. It returns False on cancel, on a missing file, on an
    ''' unsupported extension and on an already open file, whose tab is selected instead.
    ''' bShowWarningMsg only suppresses the message boxes.
    ''' </summary>
    Public Function FileOpen(Optional ByVal sFile As String = "", Optional ByVal bShowWarningMsg As Boolean = True) As Boolean
        Dim enmDocType As SHEditBox.DOC_TYPES
        Dim iNewDocID As Integer
        Dim fInfo As System.IO.FileInfo
        Dim Docx As frmDoc
        Dim sr As System.Text.Encoding

        If sFile.Length = 0 Then
            MDIFrame.OFDlg.InitialDirectory = UI.LastOpenFilePath
            If MDIFrame.OFDlg.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Return False
            Else
                sFile = MDIFrame.OFDlg.FileName
            End If
        End If

        System.Windows.Forms.Application.DoEvents()

        If Not IO.File.Exists(sFile) Then
            If bShowWarningMsg Then
                MsgBox(FormatMsg(GetRsc("ERR_FILE_NOT_EXISTS"), sFile), MsgBoxStyle.Exclamation, GetRsc("APP_TITLE_SHORT"))
            End If
            Return False
        End If

        ' IsFileOpened writes the existing document's ID into iNewDocID through its ByRef
        ' parameter.
        If IsFileOpened(sFile, iNewDocID) Then
            If bShowWarningMsg Then
                MsgBox(FormatMsg(GetRsc("ERR_FILE_ALREADY_OPENED"), sFile), MsgBoxStyle.Information, GetRsc("APP_TITLE_SHORT"))
            End If
            TopFrame.SelectTab(iNewDocID)
            Return False
        End If

        'Start fast file open
        fInfo = New IO.FileInfo(sFile)
        ' The last open folder is updated before the type check, so even a rejected file changes
        ' where the next dialog starts.
        UI.LastOpenFilePath = CStr(fInfo.DirectoryName)

        If fInfo.Extension.Length = 0 Then
            enmDocType = SHEditBox.DOC_TYPES.UNKNOWN
        Else
            ' Right strips the leading dot: for ".sqf", length 4, Right(".sqf", 3) gives "sqf".
            enmDocType = GetTypeFromExt(Right(fInfo.Extension, fInfo.Extension.Length - 1))
        End If

        If enmDocType = SHEditBox.DOC_TYPES.UNKNOWN Then
            If bShowWarningMsg Then
                MsgBox(FormatMsg(GetRsc("ERR_FILE_UNSUPPORTED"), "*" & fInfo.Extension.ToUpper()), MsgBoxStyle.Exclamation, GetRsc("APP_TITLE_SHORT"))
            End If
            fInfo = Nothing
            Return False
        End If

        ' Paired with ResumeLayout(True) after loading.
        MDIFrame.SuspendLayout()

        iNewDocID = GetNewDoc()
        Docx = Docs(iNewDocID)

        With Docx
            .Loading = True
            .FileName = fInfo.Name
            ' Stored in the same folder-plus-separator form that FileSaveAs writes, so FilePath &
            ' FileName matches the full path compared by IsFileOpened.
            .FilePath = CStr(fInfo.DirectoryName) & IO.Path.DirectorySeparatorChar
            .DocType = enmDocType

            Select Case enmDocType
                ' HPP is missing from this list, so opened header files get no code info, as with
                ' new ones.
                Case SHEditBox.DOC_TYPES.SQF, SHEditBox.DOC_TYPES.SQS, _
                     SHEditBox.DOC_TYPES.FSM, SHEditBox.DOC_TYPES.INI, _
                     SHEditBox.DOC_TYPES.CPP, SHEditBox.DOC_TYPES.HTM, SHEditBox.DOC_TYPES.EXT
                    .HasCodeInfo = True

            End Select

            'Clear undo stack, so we can't undo file insertion
            .RTB.ClearUndo()

            ' The form and its tab appear before the content is read; Loading is cleared only
            ' after LoadFile returns.
            .Show()
            .RTB.Show()
            .Refresh()
            TopFrame.Show()
            Call TopFrame.AddTab(iNewDocID)

            Call MDIFrame.SetupCodeTabs(enmDocType)
            System.Windows.Forms.Application.DoEvents()

            'To execute the LoadFile(ByVal sPath As String) as quick as possible 
            '(on i386 and windows NT platforms) the sPath argument must be have 
            'the full path without a . as the first character and the connection 
            'of the characters \ and . 
            .RTB.LoadFile(fInfo.FullName)

            .Loading = False
            .Focus()
        End With

        Call MDIFrame.RefreshSB(-1, False)

        MDIFrame.ResumeLayout(True)
        ' Recent files are recorded only when the open succeeds.
        UI.AddRecentFile(fInfo.FullName)
        fInfo = Nothing
        sr = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Untitled documents (empty FilePath) and documents whose folder no longer exists go through
    ''' the Save As dialog. All others are written to FilePath &amp; FileName.
    ''' </summary>
    Public Sub FileSave(Optional ByVal iDocId As Integer = -1)
        'Do we have to save the currently opened file?
        If iDocId = -1 Then
            iDocId = giCurDoc
        End If

        If Docs(iDocId).FilePath.Length = 0 Then
            Call FileSaveAs(iDocId)
        Else
            'Does our parent dir still exists?
            If IO.Directory.Exists(Docs(iDocId).FilePath) Then
                Docs(iDocId).RTB.SaveFile(Docs(iDocId).FilePath & Docs(iDocId).FileName)
            Else
                'do we have to create the dir?
                Call FileSaveAs(iDocId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves the document's path, name and tab untouched. After a save it
    ''' updates them, refreshes the status bar and reloads the project tree node for the target
    ''' folder.
    ''' </summary>
    Public Sub FileSaveAs(Optional ByVal iDocId As Integer = -1)
        Dim fInfo As System.IO.FileInfo
        Dim tNode As TreeNode
        Dim Docx As frmDoc

        'Do we have to save the currently opened file?
        If iDocId = -1 Then
            iDocId = giCurDoc
        End If

        Docx = Docs(iDocId)

        MDIFrame.SFDlg.InitialDirectory = UI.LastSaveFilePath
        ' The default extension is the lower-cased type extension with a dot, for example ".sqf".
        MDIFrame.SFDlg.DefaultExt = "." & GetExtFromType(Docx.DocType).ToLower
        If Docx.FilePath.Length = 0 Then
            MDIFrame.SFDlg.FileName = GetRsc("STR_FILE_UNTITLED")
        Else
            MDIFrame.SFDlg.FileName = Docx.FileName
        End If

        If MDIFrame.SFDlg.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        fInfo = New IO.FileInfo(MDIFrame.SFDlg.FileName)
        UI.LastSaveFilePath = fInfo.DirectoryName

        'Save the file to location
        Docx.RTB.SaveFile(fInfo.FullName)
        ' The trailing separator is kept so that FilePath & FileName gives the full path, as
        ' FileSave and IsFileOpened expect.
        Docx.FilePath = fInfo.DirectoryName & IO.Path.DirectorySeparatorChar
        Docx.FileName = fInfo.Name
        ' The tab shows the new name followed by a trailing space.
        TopFrame.GetTab(iDocId).Text = Docx.FileName & " "
        Call MDIFrame.RefreshSB(-1, False)

        'Reload?
        tNode = ProjectHandler.GetDirNodeFromPath(fInfo.DirectoryName, Nothing)
        If Not tNode Is Nothing Then
            ProjectHandler.ReloadNode(tNode)
        End If

        fInfo = Nothing
        Docx = Nothing
    End Sub

    ''' <summary>
    ''' Returns Ok when the document was closed and Cancel when the user cancelled, either at the
    ''' prompt or during saving. If reading the document's state throws, the function exits before
    ''' any close step, so the document stays open.
    ''' </summary>
    Public Function FileClose(Optional ByVal iDocId As Integer = -1, Optional ByVal bShowMsg As Boolean = True) As MsgBoxResult

        'Do we have to close the currently opened file?
        If iDocId = -1 Then
            iDocId = giCurDoc
        End If

        If bShowMsg Then
            Dim mr As MsgBoxResult
            Try
                With Docs(iDocId)
                    If .RTB.Modified Then
                        mr = MsgBox(FormatMsg(GetRsc("MSG_Q_CHANGES_NOT_SAVED"), .FilePath & .FileName), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, GetRsc("APP_TITLE_SHORT"))
                        ' Yes saves and then closes. No closes without saving. Cancel, here or in
                        ' the Save As dialog, keeps the document open.
                        If mr = MsgBoxResult.Yes Then
                            FileSave(iDocId)
                            If .RTB.Modified Then Return MsgBoxResult.Cancel
                        ElseIf mr = MsgBoxResult.Cancel Then
                            Return mr
                        End If
                    End If
                End With
            Catch ex As Exception
                Exit Function
            End Try
        End If

        ' Teardown order is tab, form close, dispose, then clearing the slot to Nothing, which
        ' lets FindFreeIndex reuse that index.
        TopFrame.RemoveTab(iDocId)
        Docs(iDocId).Close()
        Docs(iDocId).Dispose()
        Docs(iDocId) = Nothing

        'Do we need to disable some UI sections
        If Not IsAnyDocOpen() Then
            If Not IsNothing(FindReplaceDlg) Then
                FindReplaceDlg.Hide()
            End If

            MDIFrame.ShowBottomPane = False
            MDIFrame.ShowRightPane = False
            MDIFrame.RefreshSB(-1, False)
        End If

        FileClose = MsgBoxResult.Ok
    End Function

    Public Function CloseAllDocs(Optional ByVal bPrompt As Boolean = True) As Integer

        If Not IsNothing(Docs) Then
            Dim iStart As Integer
            Dim iEnd As Integer
            Dim i As Integer

            iStart = 0
            ' Slots are walked by index up to the current upper bound, and empty slots are
            ' skipped.
            iEnd = Docs.GetUpperBound(0)

            ' Every modified document is saved without a prompt. Untitled ones go through Save As,
            ' whose Cancel stops here. No document is closed here.
            For i = iStart To iEnd
                If Not IsNothing(Docs(i)) Then
                    If Docs(i).RTB.Modified Then
                        Call FileSave(i)
                        If Docs(i).RTB.Modified Then Exit Function
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Stops at the first modified document. With no array or no modified document it falls
    ''' through, and a Boolean function's default is False.
    ''' </summary>
    Public Function IsAnyDocChanged() As Boolean
        Dim i As Integer

        If Not IsNothing(Docs) Then
            For i = 0 To Docs.GetUpperBound(0)
                If Not IsNothing(Docs(i)) Then
                    If Docs(i).RTB.Modified Then
                        Return True
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Closing a document clears its slot but never shrinks the array, so every slot must be
    ''' checked.
    ''' </summary>
    Public Function IsAnyDocOpen() As Boolean

        If IsNothing(Docs) Then Return False

        For i As Integer = 0 To Docs.GetUpperBound(0)
            If Not IsNothing(Docs(i)) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Sets DocID to the matching document's ID, or to -1 when nothing matches.
    ''' </summary>
    Public Function IsFileOpened(ByVal sFilePath As String, Optional ByRef DocID As Integer = -1) As Boolean
        Dim frm As frmDoc

        If Not IsNothing(Docs) Then

            For Each frm In Docs
                If Not frm Is Nothing Then
                    ' FilePath always ends with a separator, so the concatenation is the full
                    ' path. The comparison ignores case. Untitled documents have an empty FilePath
                    ' and do not match a real path.
                    If String.Compare(frm.FilePath & frm.FileName, sFilePath, True) = 0 Then
                        DocID = frm.DocID
                        Return True
                    End If
                End If
            Next
        End If

        DocID = -1
        Return False
    End Function

    ''' <summary>
    ''' Returns the first empty slot, or one past the end when all are taken. With slots 0 to 2
    ''' filled it returns 3; after slot 1 is closed it returns 1.
    ''' </summary>
    Private Function FindFreeIndex() As Integer
        If IsNothing(Docs) Then
            Return 0
        End If

        Dim i As Integer
        For i = 0 To Docs.GetUpperBound(0)
            If IsNothing(Docs(i)) Then
                Return i
            End If
        Next i

        Return Docs.GetLength(0)
    End Function

    ''' <summary>
    ''' The array grows by ReDim Preserve only when the free index lies past the upper bound, and a
    ''' first call with no array creates slot 0.
    ''' </summary>
    Private Function GetNewDoc() As Integer
        Dim iCurNum As Integer
        Dim Doc As frmDoc

        iCurNum = FindFreeIndex()
        Doc = New frmDoc

        If IsNothing(Docs) Then
            ReDim Docs(0)
        ElseIf iCurNum > Docs.GetUpperBound(0) Then
            ReDim Preserve Docs(iCurNum)
        End If

        Docs(iCurNum) = Doc
        Docs(iCurNum).Deleted = False
        ' DocID always equals the slot index, which the tab and close routines rely on.
        Docs(iCurNum).DocID = iCurNum
        Doc = Nothing

        Return iCurNum
    End Function

    ''' <summary>
    ''' Looks for a "file" element with exactly two attributes, "type" first and "language" second.
    ''' It then takes the trimmed text of the next "information" element. It returns an empty string
    ''' when nothing matches or an error occurs.
    ''' </summary>
    Public Function GetFileInformationHeader(ByVal FileType As SHEditBox.DOC_TYPES) As String

        Dim XmlReader As XmlTextReader
        Dim bDoesHeaderExist As Boolean
        Dim bEndOfFile As Boolean
        Dim sCfgLanguage As String
        Dim sType As String
        Dim sFileInfoHeader As String = String.Empty

        sCfgLanguage = UI.InsertInfoHeaders.Language

        Try
            ' If the reader cannot be created, the empty header is returned right away.
            XmlReader = New XmlTextReader(FILEINFO_FILE)
            sType = GetExtFromType(FileType).ToUpper
        Catch ex As Exception
            Return sFileInfoHeader
        End Try

        ' The file is opened at the first Read; a missing or malformed file gives no header.
        Try
            Do While Not bEndOfFile AndAlso XmlReader.Read
                If XmlReader.NodeType = XmlNodeType.Element Then
                    Select Case XmlReader.Name
                        Case "file"
                            'Does the current cfg file match our language or the current file type?
                            If XmlReader.HasAttributes Then
                                ' Attribute order matters: a matching pair written as language
                                ' then type is ignored.
                                If XmlReader.AttributeCount = 2 Then
                                    'Move to the 1st attribute
                                    XmlReader.MoveToFirstAttribute()

                                    'Is the type attribute matching our file type?
                                    If XmlReader.Name.CompareTo("type") = 0 Then
                                        ' A case-sensitive match against the upper-cased
                                        ' extension, so the attribute value must be upper case.
                                        If XmlReader.Value = sType Then

                                            XmlReader.MoveToNextAttribute()

                                            'Is the language attribute matching our cfg file?
                                            If XmlReader.Name.CompareTo("language") = 0 Then
                                                If XmlReader.Value = sCfgLanguage Then
                                                    bDoesHeaderExist = True
                                                End If
                                            End If

                                        End If
                                    End If

                                End If
                            End If

                        Case "information"
                            ' An "information" element is used only after a matching "file"
                            ' element, so information elements for other types are skipped.
                            If bDoesHeaderExist Then
                                Try
                                    'Get the text of this element
                                    sFileInfoHeader = XmlReader.ReadElementString.Trim()
                                Catch ex As Exception
                                End Try

                                ' The scan ends at the first used "information" element, even when
                                ' reading its text failed and the header stays empty.
                                Exit Do
                            End If
                    End Select
                End If
            Loop
        Catch ex As Exception
        Finally
            ' Runs on every path once the reader exists, including errors while reading.
            XmlReader.Close()
        End Try

        Return sFileInfoHeader

    End Function

End Module
