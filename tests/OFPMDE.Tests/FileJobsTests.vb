Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>The File, Edit and View menu jobs of the main frame, on files written to a temp folder.</summary>
Public Class FileJobsTests
    Implements IDisposable

    Private ReadOnly frame As Form = Ide.Start()
    Private ReadOnly dir As String = Ide.TempDir()

    Public Sub Dispose() Implements IDisposable.Dispose
        Ide.Stop()
    End Sub

    Private Function Tabs() As TabControl.TabPageCollection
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
        Assert.Equal("Untitled (*.SQS) ", Tabs()(0).Text)
        Ide.Click(frame, "mnuFileNewFileCSV")
        Assert.Equal("", Ide.Doc().RTB.Text)
        Assert.Equal(2, Tabs().Count)
    End Sub

    <Fact>
    Public Sub OpenFile_OpensOnceAndSelectsTheOpenTab()
        Dim p As String = Script("init.sqs", "hint ""a""" & vbCrLf)
        Assert.True(Ide.Run("modFileHandler", "FileOpen", p, True))
        Ide.Click(frame, "mnuFileNewFileSQF")
        Ide.AnswerMsgBox(DialogResult.OK)
        Assert.False(Ide.Run("modFileHandler", "FileOpen", p, True))
        Assert.Equal("The file " & p & " is already open.", Ide.Said)
        Assert.Equal(2, Tabs().Count)
        Assert.Equal("init.sqs", Ide.Doc().FileName)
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
        Assert.Equal(0, Tabs().Count)
    End Sub

    <Fact>
    Public Sub SaveAndSaveAs_WriteTheDocumentAndRenameItsTab()
        Dim p As String = Script("fn.sqf", "_x = 1;" & vbCrLf)
        Ide.Run("modFileHandler", "FileOpen", p, True)
        Ide.Doc().RTB.SelectedText = "// a" & vbLf
        Ide.Click(frame, "mnuFileSave")
        Assert.StartsWith("// a" & vbCrLf & "_x = 1;", File.ReadAllText(p))
        Dim p2 As String = Path.Combine(dir, "fn2.sqf")
        ' The name typed into the dialog and its Save button pressed.
        Ide.OnModal(Sub(f)
                        Ide.M(Ide.M(frame, "SFDlg"), "fileNameComboBox").Text = p2
                        Ide.M(Ide.M(frame, "SFDlg"), "openSaveButton").PerformClick()
                    End Sub)
        Ide.Click(frame, "mnuFileSaveAs")
        Assert.Equal(File.ReadAllText(p), File.ReadAllText(p2))
        Assert.Equal("fn2.sqf ", Tabs()(0).Text)
        Assert.Equal(p2, Ide.Doc().FilePath & Ide.Doc().FileName)
    End Sub

    <Fact>
    Public Sub CloseButton_AsksBeforeClosingAChangedDocument()
        Ide.Run("modFileHandler", "FileOpen", Script("a.sqs", "~1" & vbCrLf), True)
        Ide.Doc().RTB.SelectedText = "x"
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
    Public Sub RecentFilesAndProjects_AreListedOpenedAndKeptForTheNextStart()
        Dim p As String = Script("r.sqs", "~1" & vbCrLf)
        Ide.Run("modFileHandler", "FileOpen", p, True)
        Ide.Run("modFileHandler", "FileClose", -1, False)
        Ide.G("ProjectHandler").CreateProject(dir)
        Dim file As MenuItem = Ide.M(frame, "mnuFileRecentFiles").MenuItems(0)
        Assert.Equal(p, file.Text)
        Assert.Equal(dir, Ide.M(frame, "mnuFileRecentProjs").MenuItems(0).Text)
        file.PerformClick()
        Assert.Equal("r.sqs", Ide.Doc().FileName)
        ' Saved when the frame closes, read at the next start.
        Ide.KeepingSettings(Sub()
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
                        pd = Ide.M(frame, "PrintDLG").Document
                        f.DialogResult = DialogResult.Cancel
                    End Sub)
        Ide.Click(frame, "mnuFilePrint")
        Assert.Equal("p.sqs", pd.DocumentName)
        Assert.Equal(Drawing.Printing.PrintRange.Selection, pd.PrinterSettings.PrintRange)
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
        Clipboard.SetText("z")
        Ide.Click(frame, "mnuEditSelectAll")
        Ide.Click(frame, "mnuEditCopy")
        Assert.Equal("abc", Clipboard.GetText())
        Ide.Click(frame, "mnuEditCut")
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
        Ide.Click(frame, "mnuEditRedo")
        Assert.Equal("_x = 1;qqq", Ide.Doc().RTB.Text)
    End Sub

    <Fact>
    Public Sub EditPaste_WithAnEmptyClipboardDoesNothing()
        Ide.Run("modFileHandler", "FileOpen", Script("e.sqf", "_x = 1;"), True)
        Ide.Click(frame, "mnuEdiClearClpbrd")
        Ide.Click(frame, "mnuEditPaste")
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
        Assert.True(Ide.M(Ide.G("UI"), "RightPaneOffByUser") AndAlso Ide.M(Ide.G("UI"), "BottomPaneOffByUser"))
        Ide.Click(frame, "mnuViewRightPane")
        Assert.True(right.Visible)
    End Sub
End Class
