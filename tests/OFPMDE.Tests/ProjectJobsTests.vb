Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

''' <summary>The project jobs: the wizards and dialogs the File menu opens and the project tree's commands.</summary>
Public Class ProjectJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run for each test, because xUnit builds a new instance per test, so every
    ''' test starts from Ide.Start's globals, dictionaries and shown frame.
    ''' </summary>
    Private ReadOnly frame As Form = Ide.Start()
    ''' <summary>
    ''' A new empty folder per test, used as the mission folder.
    ''' </summary>
    Private ReadOnly dir As String = Ide.TempDir()
    ''' <summary>
    ''' The frame's project tree; its first root node is the open project.
    ''' </summary>
    Private ReadOnly tvw As TreeView = Ide.M(frame, "tvwProj")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ide.Stop lets each document's code info finish before the globals are torn down.
        Ide.Stop()
    End Sub

    ' A mission folder opened as a project: a script, a folder with a script, a binarized config.
    Private Function OpenMission() As TreeNode
        ' Four entries: a script, a folder holding a script, a binary config and a file of a type
        ' the tree refuses to open.
        File.WriteAllText(Path.Combine(dir, "a.sqs"), "~1" & vbCrLf)
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        File.WriteAllText(Path.Combine(dir, "sub", "b.sqf"), "_b = 1;")
        ' rapified root class holding one integer, delay = 5
        File.WriteAllBytes(Path.Combine(dir, "config.bin"), New Byte() {0, &H72, &H61, &H50, 4, 0, 0, 0, 1, 0, 0, 1, 1, 2, 2, &H64, &H65, &H6C, &H61, &H79, 0, 5, 0, 0, 0})
        File.WriteAllText(Path.Combine(dir, "notes.xyz"), "x")
        ' CreateProject on the folder fills the tree, with the project as its first root node.
        Ide.G("ProjectHandler").CreateProject(dir)
        Return tvw.Nodes(0)
    End Function

    ' Selects a node of the project root by its text, as a click on it does.
    Private Function Pick(ByVal node As String) As TreeNode
        ' Only the root's direct children are searched; First throws when no text matches.
        tvw.SelectedNode = tvw.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = node)
        Return tvw.SelectedNode
    End Function

    ' Runs a context menu command on a node.
    Private Sub Command(ByVal node As String, ByVal item As String)
        Pick(node)
        Ide.Click(frame, item)
    End Sub

    ' Renames a node the way the user does: Rename, a new label typed, the edit ended.
    Private Sub Rename(ByVal node As String, ByVal label As String)
        Command(node, "mnucProjsRename")
        ' The tree's edit box is private and is reached by name; Ide.M walks up the base types to
        ' find that field.
        Ide.M(tvw, "edit_text_box").Text = label
        ' False commits the typed label rather than cancelling it.
        tvw.SelectedNode.EndEdit(False)
    End Sub

    <Fact>
    Public Sub NewProjectWizard_CreatesTheMissionFolderAndShowsItsTree()
        ' The answer is queued before the click, because the click blocks in the wizard's modal
        ' loop and the timer ticks inside it.
        Ide.OnModal(Sub(f)
                        Ide.M(f, "tbDestination").Text = dir
                        ' The second island in the list is picked.
                        Ide.M(f, "lvwIslands").Items(1).Selected = True
                        Ide.M(f, "tbMissionName").Text = "Test"
                        Ide.Click(f, "btnContinue")
                        Ide.Click(f, "btnCreate")
                    End Sub)
        Ide.Click(frame, "mnuFileNewProj")
        ' The folder expected is the mission name Test with the .Eden suffix.
        Dim mission As String = Path.Combine(dir, "Test.Eden")
        Assert.StartsWith("; SQS script", File.ReadAllText(Path.Combine(mission, "init.sqs")))
        Assert.True(Directory.Exists(Path.Combine(mission, "music")))
        Assert.Equal(mission, tvw.Nodes(0).Tag)
        ' Seven entries are expected under the new project root.
        Assert.Equal(7, tvw.Nodes(0).Nodes.Count)
        Assert.True(Ide.M(frame, "pnlLeft").Visible)
    End Sub

    <Fact>
    Public Sub OpenProjectAndCloseItThroughTheChecklist()
        Directory.CreateDirectory(Path.Combine(dir, "m.Abel"))
        Ide.OnModal(Sub(f)
                        ' The modal window here is the folder browser; its choice is set on the
                        ' frame's FBDlg before OK.
                        Ide.M(frame, "FBDlg").SelectedPath = Path.Combine(dir, "m.Abel")
                        f.DialogResult = DialogResult.OK
                    End Sub)
        Ide.Click(frame, "mnuFileOpenProj")
        ' The root label ends in five spaces after (Project).
        Assert.Equal("m.Abel (Project)     ", tvw.Nodes(0).Text)
        Ide.OnModal(Sub(f)
                        ' The checklist's first project is ticked and then closed.
                        Ide.M(f, "lvwProjs").Items(0).Checked = True
                        Ide.Click(f, "btnClose")
                    End Sub)
        Ide.Click(frame, "mnuFileCloseProj")
        Assert.Equal(0, tvw.Nodes.Count)
        Assert.False(Ide.M(frame, "pnlLeft").Visible)
    End Sub

    <Fact>
    Public Sub NewFileInProject_IsCreatedWithItsHeaderUnlessTheNameIsTaken()
        OpenMission()
        Ide.OnModal(Sub(f)
                        ' The name a is taken by a.sqs, so with the first file type the Create
                        ' button stays disabled.
                        Ide.M(f, "tbFileName").Text = "a"
                        Assert.False(Ide.M(f, "btnCreateFile").Enabled)
                        ' File type 1 gives a.sqf, which is free.
                        Ide.M(f, "cbFiles").SelectedIndex = 1
                        Ide.Click(f, "btnCreateFile")
                        Ide.Click(f, "btnExit")
                    End Sub)
        Ide.Click(frame, "mnuFileNewFileInProj")
        Assert.StartsWith("// SQF function", File.ReadAllText(Path.Combine(dir, "a.sqf")))
    End Sub

    <Fact>
    Public Sub ProjectTree_OpensDuplicatesMakesFoldersDecodesAndDeletes()
        OpenMission()
        Command("a.sqs", "mnucProjsOpen")
        Assert.Equal("a.sqs", Ide.Doc().FileName)
        Ide.AnswerMsgBox(DialogResult.OK)
        Pick("notes.xyz")
        ' The double-click handler is called directly; the MsgBox, answered from the timer, leaves
        ' its text in Said.
        Ide.M(Ide.G("ProjectHandler"), "m_TVW_DoubleClick", tvw, EventArgs.Empty)
        Assert.Equal("Unsupported file type *.XYZ", Ide.Said)
        Command("a.sqs", "mnucProjsDuplicate")
        ' A duplicate takes the name with 1 appended, so a.sqs gives a1.sqs.
        Assert.Equal("~1" & vbCrLf, File.ReadAllText(Path.Combine(dir, "a1.sqs")))
        Command("sub", "mnucProjsDuplicate")
        ' Duplicating a folder copies its content too.
        Assert.True(File.Exists(Path.Combine(dir, "sub1", "b.sqf")))
        Command("sub", "mnucProjsNewFolder")
        Assert.True(Directory.Exists(Path.Combine(dir, "sub", "New Folder1")))
        ' Cancelling the label edit keeps the default name.
        tvw.SelectedNode.EndEdit(True)
        Command("config.bin", "mnucProjsDecode")
        Assert.Equal("delay=5;", File.ReadAllText(Path.Combine(dir, "config.cpp")).Trim())
        ' Yes confirms the deletion prompt.
        Ide.AnswerMsgBox(DialogResult.Yes)
        Command("a1.sqs", "mnucProjsDelete")
        Assert.False(File.Exists(Path.Combine(dir, "a1.sqs")))
        Assert.Null(tvw.Nodes(0).Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = "a1.sqs"))
    End Sub

    <Fact>
    Public Sub ProjectTree_RenamesCopiesPastesAndDropsButKeepsTakenNames()
        OpenMission()
        Rename("a.sqs", "c.sqs")
        Assert.True(File.Exists(Path.Combine(dir, "c.sqs")))
        Assert.Equal("c.sqs", tvw.SelectedNode.Text)
        ' OK dismisses the error shown for the taken name.
        Ide.AnswerMsgBox(DialogResult.OK)
        Rename("notes.xyz", "c.sqs")
        ' The message joins the folder and the name with a backslash.
        Assert.Equal("The file " & dir & "\c.sqs already exists.", Ide.Said)
        ' The refused rename leaves the file where it was.
        Assert.True(File.Exists(Path.Combine(dir, "notes.xyz")))
        Command("c.sqs", "mnucProjsCopy")
        Command("sub", "mnucProjsPaste")
        Assert.True(File.Exists(Path.Combine(dir, "sub", "c.sqs")))
        ' A tree node dropped on a folder, over which DragOver has selected it.
        Dim dragged As TreeNode = Pick("notes.xyz")
        ' The target folder is selected last, just before the drop.
        Pick("sub")
        ' The drop carries the dragged node in a DataObject, with copy as both the allowed and the
        ' chosen effect.
        Ide.M(Ide.G("ProjectHandler"), "m_TVW_DragDrop", tvw, New DragEventArgs(New DataObject(dragged), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.True(File.Exists(Path.Combine(dir, "sub", "notes.xyz")))
    End Sub

    <Fact>
    Public Sub ProjectTree_PasteAsksWithTheWholePath_AndRefusesAFilesOwnFolder()
        OpenMission()
        Command("notes.xyz", "mnucProjsCopy")
        ' The first paste copies freely; the second finds that copy and asks.
        Command("sub", "mnucProjsPaste")
        Ide.AnswerMsgBox(DialogResult.No)
        Command("sub", "mnucProjsPaste")
        ' The question gives the full path, then a newline and the replace prompt; No keeps the
        ' existing file.
        Assert.Equal("The file " & Path.Combine(dir, "sub") & "\notes.xyz already exists." & Environment.NewLine & "Do you want to replace it?", Ide.Said)
        ' The root is the copied file's own folder, so this paste is refused.
        tvw.SelectedNode = tvw.Nodes(0)
        Ide.AnswerMsgBox(DialogResult.No)
        Ide.Click(frame, "mnucProjsPaste")
        Assert.Equal("A file cannot be copied onto itself.", Ide.Said)
    End Sub

    <Fact>
    Public Sub ProjectTree_NewFolderTakesTheTypedName()
        ' With the root selected, the new folder goes directly under it.
        tvw.SelectedNode = OpenMission()
        Ide.Click(frame, "mnucProjsNewFolder")
        Ide.M(tvw, "edit_text_box").Text = "maps"
        ' The new folder's node is the root's first child; ending its edit commits the label maps.
        tvw.Nodes(0).Nodes(0).EndEdit(False)
        Assert.Equal({"maps", "sub"}, Directory.GetDirectories(dir).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d))
    End Sub

    <Fact>
    Public Sub ProjectTree_RenamingAFolderMovesOnlyTheOpenDocumentsUnderIt()
        ' sub2 begins with the letters of sub, yet its document must stay where it is when sub is
        ' renamed.
        Directory.CreateDirectory(Path.Combine(dir, "sub2"))
        File.WriteAllText(Path.Combine(dir, "sub2", "c.sqs"), "~1" & vbCrLf)
        OpenMission()
        Ide.Run("modFileHandler", "FileOpen", Path.Combine(dir, "sub2", "c.sqs"), True)
        Ide.Run("modFileHandler", "FileOpen", Path.Combine(dir, "sub", "b.sqf"), True)
        Rename("sub", "t")
        ' The first opened document keeps its sub2 path; the second follows the rename to t, and
        ' FilePath ends with the separator.
        Assert.Equal(Path.Combine(dir, "sub2") & Path.DirectorySeparatorChar, Ide.G("Docs")(0).FilePath)
        Assert.Equal(Path.Combine(dir, "t") & Path.DirectorySeparatorChar, Ide.G("Docs")(1).FilePath)
    End Sub
End Class
