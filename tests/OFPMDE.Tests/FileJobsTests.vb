Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Xunit

''' <summary>The File, Edit and View menu jobs of the main frame, on files written to a temp folder.</summary>
Public Class FileJobsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own started IDE and temp
    ''' folder, and Dispose stops the IDE again.
    ''' </summary>
    Private ReadOnly frame As Form = Ide.Start()
    Private ReadOnly dir As String = Ide.TempDir()

    Public Sub Dispose() Implements IDisposable.Dispose
        Ide.Stop()
    End Sub

    Private Function Tabs() As TabControl.TabPageCollection
        ' There is one tab page per open document, so the count of pages is how these tests count
        ' open documents.
        Return CType(Ide.M(Ide.G("TopFrame"), "ctlTab"), TabControl).TabPages
    End Function

    Private Function Script(ByVal name As String, ByVal text As String) As String
        Dim p As String = Path.Combine(dir, name)
        File.WriteAllText(p, text)
        Return p
    End Function

    <Fact>
    Public Sub NewFile_OpensAnUntitledTabWithTheTypesHeader()
        Ide.Click(frame, "mnuFileNewFileSQS")
        Assert.StartsWith("; SQS script", Ide.Doc().RTB.Text)
        ' The tab text carries a trailing space; other tests trim it before comparing.
        Assert.Equal("Untitled (*.SQS) ", Tabs()(0).Text)
        Ide.Click(frame, "mnuFileNewFileCSV")
        Assert.Equal("", Ide.Doc().RTB.Text)
        Assert.Equal(2, Tabs().Count)
        ' Without the header file a new script is opened empty.
        StartUpTests.Field("FILEINFO_FILE").SetValue(Nothing, Path.Combine(dir, "missing.xml"))
        Ide.Click(frame, "mnuFileNewFileSQS")
        Assert.Equal("", Ide.Doc().RTB.Text)
    End Sub

    <Fact>
    Public Sub OpenFile_OpensOnceAndSelectsTheOpenTab()
        Dim p As String = Script("init.sqs", "hint ""a""" & vbCrLf)
        Assert.True(Ide.Run("modFileHandler", "FileOpen", p, True))
        Ide.Click(frame, "mnuFileNewFileSQF")
        ' The answer is set up before the call that shows the message box.
        Ide.AnswerMsgBox(DialogResult.OK)
        Assert.False(Ide.Run("modFileHandler", "FileOpen", p, True))
        Assert.Equal("The file " & p & " is already open.", Ide.Said)
        Assert.Equal(2, Tabs().Count)
        ' The second open returns False but selects the tab already open, so the current document
        ' turns back into init.sqs.
        Assert.Equal("init.sqs", Ide.Doc().FileName)
        ' The file was opened with its keyword capitalized, so the text reads "Hint", not "hint".
        Assert.Equal("Hint ""a""", Ide.Doc().RTB.Text.Trim())
    End Sub

    <Fact>
    Public Sub OpenFile_RefusesAMissingFileAndAnUnsupportedType()
        Ide.AnswerMsgBox(DialogResult.OK)
        Assert.False(Ide.Run("modFileHandler", "FileOpen", Path.Combine(dir, "gone.sqs"), True))
        Assert.Equal("The file " & Path.Combine(dir, "gone.sqs") & " does not exist.", Ide.Said)
        Ide.AnswerMsgBox(DialogResult.OK)
        Assert.False(Ide.Run("modFileHandler", "FileOpen", Script("notes.xyz", "x"), True))
        Assert.Equal("Unsupported file type *.XYZ", Ide.Said)
        ' Neither refused file opens a tab.
        Assert.Equal(0, Tabs().Count)
    End Sub

    <Fact>
    Public Sub SaveAndSaveAs_WriteTheDocumentAndRenameItsTab()
        Dim p As String = Script("fn.sqf", "_x = 1;" & vbCrLf)
        Ide.Run("modFileHandler", "FileOpen", p, True)
        ' SelectedText inserts at the caret, which is at 0 after opening, so the comment line goes
        ' first; it is saved with a CRLF.
        Ide.Doc().RTB.SelectedText = "// a" & vbLf
        Ide.Click(frame, "mnuFileSave")
        Assert.StartsWith("// a" & vbCrLf & "_x = 1;", File.ReadAllText(p))
        Dim p2 As String = Path.Combine(dir, "fn2.sqf")
        ' The name typed into the dialog and its Save button pressed.
        Ide.OnModal(Sub(f)
                        ' The handler fills in the dialog's file name and presses its Save button,
                        ' just as a user would.
                        Ide.M(Ide.M(frame, "SFDlg"), "fileNameComboBox").Text = p2
                        Ide.M(Ide.M(frame, "SFDlg"), "openSaveButton").PerformClick()
                    End Sub)
        Ide.Click(frame, "mnuFileSaveAs")
        Assert.Equal(File.ReadAllText(p), File.ReadAllText(p2))
        Assert.Equal("fn2.sqf ", Tabs()(0).Text)
        ' FilePath is expected to end in a separator, because FilePath and FileName joined give
        ' the full path.
        Assert.Equal(p2, Ide.Doc().FilePath & Ide.Doc().FileName)
    End Sub

    ' Under the README's locale, where Encoding.Default is Windows-1252 as on a western Windows.
    <Fact>
    Public Sub OpenAndSave_KeepTheBytesOfLettersAbove127()
        Dim bytes() As Byte = {&H5F, &H73, &H20, &H3D, &H20, &H22, &HFC, &HDF, &HE8, &H22, &H3B, &HD, &HA}
        Dim p As String = Path.Combine(dir, "de.sqf")
        File.WriteAllBytes(p, bytes)
        Ide.Run("modFileHandler", "FileOpen", p, True)
        Ide.Doc().RTB.SelectedText = " "
        Ide.Click(frame, "mnuFileSave")
        ' The saved file must be the original bytes unchanged, with only the inserted space byte
        ' in front.
        Assert.Equal(New Byte() {&H20}.Concat(bytes), File.ReadAllBytes(p))
    End Sub

    <Fact>
    Public Sub CloseButton_AsksBeforeClosingAChangedDocument()
        Ide.Run("modFileHandler", "FileOpen", Script("a.sqs", "~1" & vbCrLf), True)
        Ide.Doc().RTB.SelectedText = "x"
        ' Cancel on the question leaves the tab open; No then closes it without saving, so the
        ' file on disk keeps its old contents.
        Ide.AnswerMsgBox(DialogResult.Cancel)
        Ide.Click(Ide.G("TopFrame"), "btnClose")
        Assert.Equal(1, Tabs().Count)
        Ide.AnswerMsgBox(DialogResult.No)
        Ide.Click(Ide.G("TopFrame"), "btnClose")
        Assert.StartsWith("The file " & Path.Combine(dir, "a.sqs") & " has been changed.", Ide.Said)
        Assert.Equal(0, Tabs().Count)
        Assert.Equal("~1" & vbCrLf, File.ReadAllText(Path.Combine(dir, "a.sqs")))
    End Sub

    <Fact>
    Public Sub CloseButton_SelectsTheTabBeforeTheClosedOne()
        For Each t As String In {"a", "b", "c", "d", "e"}
            Ide.Run("modFileHandler", "FileOpen", Script(t & ".txt", t), True)
        Next
        Dim tab As TabControl = Ide.M(Ide.G("TopFrame"), "ctlTab")
        tab.SelectedIndex = 1
        ' Closing b at index 1 leaves a, c, d and e; the tab at index 2 is then d.
        Ide.Click(Ide.G("TopFrame"), "btnClose")
        tab.SelectedIndex = 2
        Ide.Click(Ide.G("TopFrame"), "btnClose")
        Assert.Equal({"a.txt", "c.txt", "e.txt"}, Tabs().Cast(Of TabPage).Select(Function(p) p.Text.Trim()))
        ' Closing d at index 2 leaves a, c and e, and the selection moves to the tab before it,
        ' index 1, which is c.
        Assert.Equal(1, tab.SelectedIndex)
        Assert.Equal("c.txt", Ide.Doc().FileName)
    End Sub

    <Fact>
    Public Sub SaveAsCancelled_KeepsTheChangedDocumentOpenOnCloseAndOnExit()
        Ide.Click(frame, "mnuFileNewFileSQF")
        Ide.Doc().RTB.SelectedText = "x"
        ' Yes to the question, then Cancel in the Save As dialog.
        Dim yesThenCancel As Action = Sub() Ide.OnModal(Sub(f)
                                                             f.DialogResult = DialogResult.Yes
                                                             ' The second handler is registered from within the
                                                             ' first, so it answers the next modal window, the
                                                             ' Save As dialog.
                                                             Ide.OnModal(Sub(g) g.DialogResult = DialogResult.Cancel)
                                                         End Sub)
        yesThenCancel()
        Ide.Click(Ide.G("TopFrame"), "btnClose")
        Assert.Equal(1, Tabs().Count)
        Dim closing As New System.ComponentModel.CancelEventArgs
        yesThenCancel()
        Ide.M(frame, "frmMain_Closing", frame, closing)
        ' The close of the frame is cancelled, and the text still counts as changed.
        Assert.True(closing.Cancel)
        Assert.True(Ide.Doc().RTB.Modified)
    End Sub

    <Fact>
    Public Sub ExtFile_GetsItsHeaderAndKeepsItsClassesAcrossTabs()
        Ide.Click(frame, "mnuFileNewFileEXT")
        Assert.StartsWith("// Mission description", Ide.Doc().RTB.Text)
        Ide.Run("modFileHandler", "FileOpen", Script("d.ext", "class A {};" & vbCrLf), True)
        ' m_CIT is polled until it is cleared, with events pumped, so that the class tree is
        ' complete before the tab is switched.
        Do Until Ide.M(Ide.Doc(), "m_CIT") Is Nothing
            Application.DoEvents()
        Loop
        Dim classes As TreeView = Ide.M(frame, "tvwStruct"), tab As TabControl = Ide.M(Ide.G("TopFrame"), "ctlTab")
        Dim ext As Integer = tab.SelectedIndex
        ' There are only two tabs, at 0 and 1, so 1 - ext selects the other one, and the next line
        ' switches back.
        tab.SelectedIndex = 1 - ext
        tab.SelectedIndex = ext
        Assert.Equal("A", classes.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub ToolbarSaveCopyPasteAndPrint_DoNothingWithoutADocument()
        For Each b As String In {"tbBtnFileSave", "tbBtnCopy", "tbBtnPaste"}
            ' Each toolbar click goes through the toolbar's handler, just as a real click does.
            Ide.M(frame, "ToolBar1_ButtonClick", Ide.M(frame, "ToolBar1"), New ToolBarButtonClickEventArgs(Ide.M(frame, b)))
        Next
        Ide.Click(frame, "mnuFilePrint")
        Assert.Equal(0, Tabs().Count)
    End Sub

    <Fact>
    Public Sub SaveAndEditShortcuts_DoNothingAfterTheLastDocumentIsClosed()
        Ide.Run("modFileHandler", "FileOpen", Script("s.sqs", "~1" & vbCrLf), True)
        ' Code info is awaited before the close, so no collection is still running once the
        ' document is gone.
        Ide.AwaitCodeInfo(Ide.Doc())
        Ide.Click(frame, "mnuFileCloseFile")
        For Each item As String In {"mnuFileSave", "mnuEditUndo", "mnuEditRedo", "mnuEditCopy", "mnuEditCut", "mnuEditPaste", "mnuEditSelectAll"}
            Ide.Click(frame, item)
        Next
        Assert.Equal(0, Tabs().Count)
    End Sub

    <Fact>
    Public Sub RecentFilesAndProjects_AreListedOpenedAndKeptForTheNextStart()
        Dim p As String = Script("r.sqs", "~1" & vbCrLf)
        Ide.Run("modFileHandler", "FileOpen", p, True)
        Ide.AwaitCodeInfo(Ide.Doc())
        ' Closing the file is what puts it on the recent files menu, and creating the project puts
        ' the folder on the recent projects menu.
        Ide.Run("modFileHandler", "FileClose", -1, False)
        Ide.G("ProjectHandler").CreateProject(dir)
        Dim file As MenuItem = Ide.M(frame, "mnuFileRecentFiles").MenuItems(0)
        Assert.Equal(p, file.Text)
        Assert.Equal(dir, Ide.M(frame, "mnuFileRecentProjs").MenuItems(0).Text)
        file.PerformClick()
        Assert.Equal("r.sqs", Ide.Doc().FileName)
        ' Saved when the frame closes, read at the next start.
        Ide.KeepingSettings(Sub()
                                ' The settings are saved and then read into a new settings object,
                                ' which is how the next start would read them.
                                Ide.G("UI").SaveSettings()
                                Dim ui As New OFPMDE.CUIProperties
                                ui.LoadSettings()
                                Assert.Equal(p, ui.RecentFiles(0).Text)
                                Assert.Equal(dir, ui.RecentProjects(0).Text)
                            End Sub)
    End Sub

    <Fact>
    Public Sub Print_PreparesTheSelectionOfTheDocumentForThePrintDialog()
        Ide.Run("modFileHandler", "FileOpen", Script("p.sqs", "~1" & vbCrLf & "~2" & vbCrLf), True)
        Ide.Doc().RTB.Select(0, 2)
        Dim pd As Drawing.Printing.PrintDocument = Nothing
        Ide.OnModal(Sub(f)
                        ' The print document is captured while the dialog is open, and the dialog
                        ' is then cancelled.
                        pd = Ide.M(frame, "PrintDLG").Document
                        f.DialogResult = DialogResult.Cancel
                    End Sub)
        Ide.Click(frame, "mnuFilePrint")
        Assert.Equal("p.sqs", pd.DocumentName)
        ' A selection of 2 characters is made first, so the print range is Selection.
        Assert.Equal(Drawing.Printing.PrintRange.Selection, pd.PrinterSettings.PrintRange)
    End Sub

    ' Needs the README's PDF printer: cups-pdf writes the job to ~/PDF of the user's passwd entry (the tests' HOME is their registry).
    <Fact>
    Public Sub Print_WritesThePdfOfTheDocumentOnTheDefaultPrinter()
        Ide.Run("modFileHandler", "FileOpen", Script("pdf.sqs", "hint _a" & vbCrLf & "exit" & vbCrLf), True)
        ' The home folder is field 6 of the user's line in /etc/passwd, after splitting on ":".
        Dim pdfs As String = File.ReadAllLines("/etc/passwd").First(Function(l) l.StartsWith(Environment.UserName & ":")).Split(":"c)(5) & "/PDF"
        Dim since As Date = Now, bbox As String = ""
        Ide.OnModal(Sub(f) CType(f.AcceptButton, Button).PerformClick())
        Ide.Click(frame, "mnuFilePrint")
        ' The PDF folder is polled every 300 ms, for at most 30 seconds, until a PDF written after
        ' the start holds the last word.
        Do Until bbox.Contains("Exit") OrElse Now > since.AddSeconds(30)
            Threading.Thread.Sleep(300)
            For Each pdf As String In If(Directory.Exists(pdfs), Directory.GetFiles(pdfs, "*.pdf"), {})
                If File.GetLastWriteTime(pdf) >= since Then bbox = Process.Start(New ProcessStartInfo("pdftotext", "-bbox """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd()
            Next
        Loop
        ' One page with the text, the first word near the top left corner: the handler's 0.1 inch margins, not the default inch.
        Assert.Equal(1, Regex.Matches(bbox, "<page ").Count)
        Assert.Equal("Hint _a Exit", String.Join(" ", Regex.Matches(bbox, ">([^<]*)</word>").Cast(Of Match).Select(Function(w) w.Groups(1).Value)))
        Dim first As Match = Regex.Match(bbox, "<word xMin=""([\d.]+)"" yMin=""([\d.]+)""")
        ' PDF units are 1/72 inch, so a 0.1 inch margin puts the first word near 7.2 and a
        ' one-inch margin near 72; 36 lies between them.
        Assert.True(CDbl(first.Groups(1).Value) < 36 AndAlso CDbl(first.Groups(2).Value) < 36, first.Value)
    End Sub

    <Fact>
    Public Sub EditMenu_PasteUndoRedoSelectAllCopyCutAndClearTheClipboard()
        Ide.Click(frame, "mnuFileNewFileOTH")
        Dim rtb As Object = Ide.Doc().RTB
        Clipboard.SetText("abc")
        Ide.Click(frame, "mnuEditPaste")
        Assert.Equal("abc", rtb.Text)
        Ide.Click(frame, "mnuEditUndo")
        Assert.Equal("", rtb.Text)
        Ide.Click(frame, "mnuEditRedo")
        Assert.Equal("abc", rtb.Text)
        ' The clipboard is set to "z" first, so the copy that follows can only be seen if it
        ' overwrites that.
        Clipboard.SetText("z")
        Ide.Click(frame, "mnuEditSelectAll")
        Ide.Click(frame, "mnuEditCopy")
        Assert.Equal("abc", Clipboard.GetText())
        Ide.Click(frame, "mnuEditCut")
        ' After Select All, Cut empties the document and puts the text on the clipboard.
        Assert.Equal("", rtb.Text)
        Ide.Click(frame, "mnuEdiClearClpbrd")
        Assert.False(Clipboard.ContainsText())
    End Sub

    <Fact>
    Public Sub EditRedo_RedoesTypingUndoneInAScript()
        Ide.Run("modFileHandler", "FileOpen", Script("u.sqf", "_x = 1;"), True)
        Ide.Doc().RTB.SelectionStart = 7
        Ide.Type("q", "q", "q")
        Ide.Click(frame, "mnuEditUndo")
        ' Redo must bring back all three typed letters at once, after the single undo removed
        ' them.
        Ide.Click(frame, "mnuEditRedo")
        Assert.Equal("_x = 1;qqq", Ide.Doc().RTB.Text)
    End Sub

    <Fact>
    Public Sub EditPaste_WithAnEmptyClipboardDoesNothing()
        Ide.Run("modFileHandler", "FileOpen", Script("e.sqf", "_x = 1;"), True)
        Ide.Click(frame, "mnuEdiClearClpbrd")
        Ide.Click(frame, "mnuEditPaste")
        ' A paste from an empty clipboard leaves the text unchanged.
        Assert.Equal("_x = 1;", Ide.Doc().RTB.Text)
    End Sub

    <Fact>
    Public Sub ViewMenu_HidesAndShowsTheRightAndBottomPanes()
        Ide.Run("modFileHandler", "FileOpen", Script("v.sqs", "~1" & vbCrLf), True)
        Dim right As Control = Ide.M(frame, "pnlRight"), bottom As Control = Ide.M(frame, "pnlBottom")
        Assert.True(right.Visible AndAlso bottom.Visible)
        Ide.Click(frame, "mnuViewRightPane")
        Ide.Click(frame, "mnuViewBottomPane")
        Assert.False(right.Visible OrElse bottom.Visible)
        ' Hiding a pane by hand records this in the UI settings, beside toggling the panel.
        Assert.True(Ide.M(Ide.G("UI"), "RightPaneOffByUser") AndAlso Ide.M(Ide.G("UI"), "BottomPaneOffByUser"))
        Ide.Click(frame, "mnuViewRightPane")
        Assert.True(right.Visible)
    End Sub
End Class
