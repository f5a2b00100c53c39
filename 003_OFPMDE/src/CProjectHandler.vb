' Mirrors one or more project directories on disk as top-level nodes of a TreeView and carries out
' file and folder operations from that tree. Each project is a PROJECT_NODE_INFO stored in m_Projs
' under a generated key, and every loaded node keeps its full disk path in Tag. Whether a node is
' a file or a folder is decided by checking that path on disk at the time of the call. Subfolders
' are loaded lazily: a placeholder child gives them an expand button, and BeforeExpand rebuilds
' the children from disk through ReloadNode. Rename, delete, duplicate, paste and drag-and-drop
' change the disk first and then reload the affected parent node, updating open editor documents
' where paths change.
Imports System.Drawing.Printing
Imports System.IO
Imports Scripting
Imports SHEditBox

Public Class CProjectHandler
    ''' <summary>
    ''' One entry of m_Projs, boxed into the Collection as a copy; only the node reference inside it
    ''' is shared with the tree.
    ''' </summary>
    Friend Structure PROJECT_NODE_INFO
        ''' <summary>
        ''' Top-level node of the project; IsProjNode and GetProjID find a project by comparing this
        ''' reference, not the text.
        ''' </summary>
        Dim PojectNode As TreeNode
        Dim Text, Key As String
    End Structure

    'Treeview handler
    Private WithEvents m_TVW As TreeView

    'DirInfo object
    Private m_DI As DirectoryInfo
    'Projects collection
    Public m_Projs As New Collection

    ''' <summary>
    ''' CProjectHandler - constructor.
    ''' </summary>
    ''' <param name="TVW"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef TVW As TreeView)
        ' The field is declared WithEvents, so storing the tree here attaches all the Handles
        ' m_TVW handlers below to this TreeView's events.
        m_TVW = TVW
    End Sub

    ''' <summary>
    ''' Number of open projects, or 0 if the collection has not been created.
    ''' </summary>
    Public ReadOnly Property ProjectsCount() As Integer
        Get
            If m_Projs Is Nothing Then
                Return 0
            Else
                Return m_Projs.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creates an OFP project.
    ''' </summary>
    ''' <param name="sProjectPath">Project path; if Nothing or not existing, asks for a path.</param>
    ''' <remarks></remarks>
    Public Sub CreateProject(Optional ByVal sProjectPath As String = Nothing)
        ' A supplied path is used only if it exists on disk; otherwise the user picks a folder in
        ' the dialog.
        If sProjectPath IsNot Nothing AndAlso Directory.Exists(sProjectPath) Then
            'this is the preffered one
            UI.LastProjPath = sProjectPath
        Else
            ' Any dialog result other than Ok, or a selected folder that does not exist, leaves
            ' the tree and UI.LastProjPath unchanged.
            Select Case ShowFBDlg()
                Case MsgBoxResult.Ok
                    If Not Directory.Exists(MDIFrame.FBDlg.SelectedPath) Then Exit Sub
                    UI.LastProjPath = MDIFrame.FBDlg.SelectedPath
                Case Else
                    Exit Sub
            End Select
        End If

        ' FillProject reads m_DI, so it must point at the chosen directory before FillProject
        ' runs.
        m_DI = Nothing
        m_DI = New DirectoryInfo(UI.LastProjPath)
        FillProject()
        MDIFrame.ShowLeftPane = True
    End Sub

    ''' <summary>
    ''' Closes a project. Modified files of the project are closed first.
    ''' </summary>
    ''' <param name="ProjNode">Project top node.</param>
    ''' <returns>MsgBoxResult.Ok if the project has been closed completely</returns>
    ''' <remarks></remarks>
    Public Function CloseProject(ByVal ProjNode As TreeNode) As MsgBoxResult
        ' A missing node counts as not closed, so callers such as CloseProjects stop as they would
        ' on a user cancel.
        If ProjNode Is Nothing Then Return MsgBoxResult.Cancel
        ' Only modified documents whose full path matches the Tag of a node loaded under this
        ' project are offered for closing; a Cancel from any of them aborts before the tree is
        ' touched. Files inside folders that were never expanded have no loaded node and so are
        ' not matched.
        If Docs IsNot Nothing Then
            For Each d As frmDoc In Docs
                If d IsNot Nothing AndAlso d.RTB.Modified _
                        AndAlso IsFileInProject(d.FilePath + d.FileName, ProjNode) Then
                    If FileClose(d.DocID, True) = MsgBoxResult.Cancel Then _
                        Return MsgBoxResult.Cancel
                End If
            Next
        End If
        ' Only the tree is changed here; the m_Projs entry is removed by the caller once this
        ' returns Ok.
        ProjNode.Nodes.Clear()
        m_TVW.Nodes.Remove(ProjNode)
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' Closes opened projects.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseProjects()
        ' Any runtime error in this method resumes at the next statement instead of leaving the
        ' method.
        On Error Resume Next
        If m_Projs.Count = 0 Then Exit Sub

        ' The dialog gets the projects collection; the Tag of each checked list item holds a
        ' PROJECT_NODE_INFO (unboxed below).
        Dim frm As New frmProjs(m_Projs)
        Dim li As ListViewItem
        Dim ProjNodeInf As PROJECT_NODE_INFO

        If frm.ShowDialog(MDIFrame) = Windows.Forms.DialogResult.OK Then
            For Each li In frm.lvwProjs.CheckedItems
                ProjNodeInf = li.Tag
                ' The first cancelled close stops the loop; projects closed before it stay closed
                ' and removed from m_Projs.
                If CloseProject(ProjNodeInf.PojectNode) = MsgBoxResult.Cancel Then Exit For
                ' Removal uses the key that FillProject generated, so it matches even when keys
                ' have gaps.
                m_Projs.Remove(ProjNodeInf.Key)
            Next
        End If
        frm.Dispose()
        frm = Nothing

        ' With no projects left the left pane is hidden; otherwise its caption is refreshed with
        ' the new count.
        If m_Projs.Count = 0 Then
            MDIFrame.ShowLeftPane = False
        Else
            MDIFrame.btnLeftCaption.Text = _
            FormatMsg(GetRsc("FRM_L_TITLE_PROJ"), m_Projs.Count) + " "
        End If
    End Sub

    ''' <summary>
    ''' Walks up the parents until it reaches a registered project node or a root. Example: a file
    ''' node under Proj\sub returns the Proj node; for a root that is not a project, that root
    ''' itself is returned.
    ''' </summary>
    Public Function GetProjNodeOfNode(ByVal node As TreeNode) As TreeNode
        If node Is Nothing Then Return Nothing
        Dim tn As TreeNode
        tn = node
        While Not Me.IsProjNode(tn) AndAlso tn.Parent IsNot Nothing
            tn = tn.Parent
        End While
        Return tn
    End Function

    ''' <summary>
    ''' Gets project identifieer. If the project has not been located, returns -1.
    ''' </summary>
    ''' <param name="projNode">TreeView project node.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetProjID(ByRef projNode As TreeNode) As Integer
        ' The Collection is 1-based, but the result is 0-based: the second project gives 1. -1
        ' means the node is not a registered project node.
        If m_Projs Is Nothing Then Return -1
        For i As Integer = 1 To m_Projs.Count
            Dim ProjNI As PROJECT_NODE_INFO = m_Projs(i)
            If ProjNI.PojectNode Is projNode Then Return i - 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Shows a FileBrowserDialog.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ShowFBDlg() As MsgBoxResult
        ' Configures the shared folder dialog: no new-folder button, starting at the last project
        ' path if it still exists, otherwise at UI.OFPDir.
        MDIFrame.FBDlg.ShowNewFolderButton = False

        MDIFrame.FBDlg.RootFolder = Environment.SpecialFolder.MyComputer

        If Directory.Exists(UI.LastProjPath) Then _
        MDIFrame.FBDlg.SelectedPath = UI.LastProjPath _
        Else MDIFrame.FBDlg.SelectedPath = UI.OFPDir

        MDIFrame.FBDlg.Description = GetRsc("FBDLG_TITLE")

        ' The DialogResult is returned as a MsgBoxResult; CreateProject only checks for Ok.
        Return MDIFrame.FBDlg.ShowDialog
    End Function

    ''' <summary>
    ''' Fills project to TreeView, aka build a project structure.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillProject()
        Dim ProjNodeInf As PROJECT_NODE_INFO
        Dim DirList() As DirectoryInfo
        ' sProjSuff is appended to the display text of the project node; the stored Text field
        ' does not include it.
        Dim sKeyName As String, sProjSuff As String = " (Project)     ", iProjNum As Integer
        DirList = m_DI.GetDirectories()

        sKeyName = "Key"

        'Key generator - tries to get a free key.
        iProjNum = m_Projs.Count + 1

        m_TVW.BeginUpdate()

        ' DirectoryInfo.Name for a drive root includes the backslash (for example "C:\"), so it is
        ' stripped from the display name.
        ProjNodeInf.Text = m_DI.Name.Replace("\", "")
        ProjNodeInf.PojectNode = m_TVW.Nodes.Add(ProjNodeInf.Text + sProjSuff)
        ' Collection.Add throws when the key is already in use, so the number is increased until a
        ' free key is found. Example: after closing Key2 of three projects, Count is 2, so Key3 is
        ' tried first, throws, and Key4 is used.
        While True
            Try
                ProjNodeInf.Key = sKeyName & iProjNum
                m_Projs.Add(ProjNodeInf, ProjNodeInf.Key)
            Catch excp As Exception
                iProjNum += 1
                Continue While
            End Try
            Exit While
        End While

        ' These settings change the shared node object, so they also appear through the copy
        ' already added to m_Projs; changes to the structure's own fields after Add would not.
        ProjNodeInf.PojectNode.NodeFont = New System.Drawing.Font(m_TVW.Font, FontStyle.Bold)
        ProjNodeInf.PojectNode.ImageIndex = 0
        ProjNodeInf.PojectNode.SelectedImageIndex = 0
        ' The full path in Tag is what every other method uses to find the directory on disk.
        ProjNodeInf.PojectNode.Tag = m_DI.FullName

        'Add projects to file history
        UI.AddRecentProject(m_DI.FullName)
        ' Expand raises BeforeExpand, whose handler reloads this node again through ReloadNode.
        GetSubdirs(ProjNodeInf.PojectNode, m_DI)
        ProjNodeInf.PojectNode.Expand()
        m_TVW.EndUpdate()
    End Sub

    ''' <summary>
    ''' Gets project subdirectories and add them to the parent node.
    ''' Also adds files.
    ''' </summary>
    ''' <param name="NodeParent">Parent node.</param>
    ''' <param name="DirInfoParent">DirectoryInfo of the parent node.</param> 
    ''' <remarks></remarks>
    Private Sub GetSubdirs(ByRef NodeParent As TreeNode, ByRef DirInfoParent As DirectoryInfo)
        ' Errors from listing an inaccessible folder do not stop the loop; Err.Number is checked
        ' below.
        On Error Resume Next
        Dim actDir As DirectoryInfo
        Dim ActNode As TreeNode

        ' Each subfolder gets the closed-folder icon 2 and its full path in Tag; its own children
        ' are not loaded yet.
        For Each actDir In DirInfoParent.GetDirectories()
            ActNode = NodeParent.Nodes.Add(actDir.Name.Replace("\", ""))
            'Icon index
            ActNode.ImageIndex = 2
            ActNode.SelectedImageIndex = 2

            'Full name to tag
            ActNode.Tag = actDir.FullName

            ' When the listing in this condition raises an error, Resume Next continues into the
            ' block below. Error number 5 gives icon 4 and clears the error; otherwise a
            ' placeholder child "Empty" is added so the node shows an expand button and
            ' BeforeExpand can load the real children later.
            If actDir.GetDirectories.GetLength(0) > 0 Or _
            actDir.GetFiles.GetLength(0) > 0 Then
                If Err.Number = 5 Then
                    'Dir access denied...
                    ActNode.ImageIndex = 4
                    ActNode.SelectedImageIndex = 4
                    Err.Clear()
                Else
                    ActNode.Nodes.Add("Empty")
                End If
            End If
        Next

        ' Files are added after all folders, so folders come first under the parent.
        GetDirFiles(NodeParent, DirInfoParent)
    End Sub

    ''' <summary>
    ''' Adds one node per file of the folder, with an icon chosen by extension and the full file
    ''' path in Tag.
    ''' </summary>
    Private Sub GetDirFiles(ByRef NodeParent As TreeNode, _
                            ByRef DirInfoParent As DirectoryInfo)
        Dim aFI As FileInfo
        Dim aFIList() As FileInfo = DirInfoParent.GetFiles()
        Dim nIcon As Short, ActNode As TreeNode

        For Each aFI In aFIList
            ActNode = NodeParent.Nodes.Add(aFI.Name)
            'Icon index
            nIcon = GetFileAssocIcon(aFI.Extension.Replace(".", ""))

            ActNode.ImageIndex = nIcon
            ActNode.SelectedImageIndex = nIcon

            'Full name to tag
            ActNode.Tag = aFI.FullName
        Next
    End Sub

    ''' <summary>
    ''' Checks if a given node is a project node.
    ''' </summary>
    ''' <param name="Node">Node to be checked.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsProjNode(ByRef Node As TreeNode) As Boolean
        ' Linear search by reference through all projects; a node with the same text but a
        ' different object is not a project node.
        If m_Projs Is Nothing Then Return False
        Dim pni As PROJECT_NODE_INFO
        For Each pni In m_Projs
            If pni.PojectNode Is Node Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks if a given node is a file node.
    ''' </summary>
    ''' <param name="Node">Node to be checked.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsFileNode(ByRef Node As TreeNode) As Boolean
        ' The answer comes from the disk at call time: a node whose Tag is empty or names a
        ' missing or moved file is not a file node.
        If Node Is Nothing Then Return False
        Return File.Exists(Node.Tag)
    End Function

    ''' <summary>
    ''' Checks if a given node is a directory node.
    ''' </summary>
    ''' <param name="Node">Node to be checked.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsDirectoryNode(ByRef Node As TreeNode) As Boolean
        ' Same as IsFileNode but for directories; project nodes also pass, since their Tag is an
        ' existing folder.
        If Node Is Nothing Then Return False
        Return Directory.Exists(Node.Tag)
    End Function

    ''' <summary>
    ''' Reloads/updates a node's content.
    ''' </summary>
    ''' <param name="Node">Node to be reloaded.</param>
    ''' <remarks></remarks>
    Friend Sub ReloadNode(ByVal Node As TreeNode)
        ' Node.Tag must hold a directory path; the node's children, including any "Empty"
        ' placeholder, are dropped and rebuilt from disk.
        m_TVW.BeginUpdate()
        Dim di As New DirectoryInfo(Node.Tag)

        Node.Nodes.Clear()

        ' An empty directory gets no children and its closed icon back (0 for a project, 2 for a
        ' folder); otherwise GetSubdirs adds folders and then files. "And" evaluates both
        ' listings.
        If di.GetFiles.GetLength(0) = 0 And di.GetDirectories.GetLength(0) = 0 Then
            If IsProjNode(Node) Then
                Node.ImageIndex = 0
                Node.SelectedImageIndex = 0
            ElseIf IsDirectoryNode(Node) Then
                Node.ImageIndex = 2
                Node.SelectedImageIndex = 2
            End If
        Else
            GetSubdirs(Node, di)
        End If
        m_TVW.EndUpdate()
        di = Nothing
    End Sub

    ''' <summary>
    ''' Checks if the given path is a registered project directory.
    ''' </summary>
    ''' <param name="sProjPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetProjNodeFromPath(ByVal sProjPath As String) As TreeNode
        Dim inode As Short
        If m_Projs IsNot Nothing Then
            For inode = 1 To m_Projs.Count
                If StrComp(m_Projs.Item(inode).ProjNode.Tag, sProjPath) = 0 _
                Then Return m_Projs.Item(inode)
            Next
        End If
    End Function

    ''' <summary>
    ''' Gets a node given it's path, determined by node Tag.
    ''' </summary>
    ''' <param name="sDirPath"></param>
    ''' <param name="nodes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetDirNodeFromPath(ByVal sDirPath As String, _
            Optional ByVal nodes As TreeNodeCollection = Nothing) As TreeNode
        ' An empty or missing path finds nothing; without a collection the search starts at the
        ' tree's top-level nodes.
        If sDirPath Is Nothing OrElse sDirPath.Length = 0 Then Return Nothing
        If nodes Is Nothing Then nodes = Me.m_TVW.Nodes
        ' A trailing backslash is dropped so that "C:\p\sub\" matches a node whose Tag is
        ' "C:\p\sub".
        If sDirPath.Substring(sDirPath.Length - 1, 1).CompareTo("\") = 0 Then _
        sDirPath = sDirPath.Substring(0, sDirPath.Length - 1)

        ' Depth-first search of the loaded nodes with an exact, case-sensitive comparison; a match
        ' must also be an existing directory, so a file node with the same Tag is passed over.
        For Each node As TreeNode In nodes
            If node.Tag IsNot Nothing AndAlso CStr(node.Tag).CompareTo(sDirPath) = 0 _
            AndAlso Directory.Exists(node.Tag) Then Return node

            If node.Nodes.Count > 0 Then
                Dim rn As TreeNode = GetDirNodeFromPath(sDirPath, node.Nodes)
                If rn IsNot Nothing Then Return rn
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Checks if a given file (by path) exists in a given project.
    ''' </summary>
    ''' <param name="sFilePath">File's path.</param>
    ''' <param name="ProjNode">Project top node.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsFileInProject(ByVal sFilePath As String, _
            ByRef ProjNode As TreeNode) As Boolean
        ' Recursive depth-first search of all loaded descendants, comparing each Tag with the
        ' given path.
        Dim i As Integer
        For i = 0 To ProjNode.Nodes.Count - 1
            If StrComp(ProjNode.Nodes(i).Tag, sFilePath) = 0 Then Return True
            If IsFileInProject(sFilePath, ProjNode.Nodes(i)) Then Return True
        Next
    End Function

    Private Sub m_TVW_AfterExpand(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles m_TVW.AfterExpand
        ' Open icons are 1 for a project and 3 for a folder; AfterCollapse below puts back 0 and
        ' 2.
        If IsProjNode(e.Node) Then
            e.Node.ImageIndex = 1
            e.Node.SelectedImageIndex = 1
        Else
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub

    Private Sub m_TVW_AfterCollapse(ByVal sender As Object, _
             ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles m_TVW.AfterCollapse
        If IsProjNode(e.Node) Then
            e.Node.ImageIndex = 0
            e.Node.SelectedImageIndex = 0
        Else
            e.Node.ImageIndex = 2
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    Private Sub m_TVW_BeforeExpand(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles m_TVW.BeforeExpand
        ' Every expand reloads from disk, so the children reflect the current folder contents and
        ' the "Empty" placeholder is replaced.
        ReloadNode(e.Node)
    End Sub

    Private Sub m_TVW_DoubleClick(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles m_TVW.DoubleClick
        Dim NodeObj As TreeNode

        NodeObj = m_TVW.SelectedNode

        ' Only a node whose Tag is an existing file reacts; the extension without its dot picks
        ' the document type.
        If IsFileNode(NodeObj) Then
            Dim fi As FileInfo = getFIFromString(NodeObj.Tag)
            Select Case GetTypeFromExt(fi.Extension.Replace(".", ""))
                Case Is <> DOC_TYPES.UNKNOWN
                    ' Known types open in the editor and the current document gets focus; a
                    ' failure while focusing is ignored.
                    FileOpen(fi.FullName, True)
                    Try
                        Docs(giCurDoc).Focus()
                        Docs(giCurDoc).RTB.Focus()
                    Catch excp As Exception

                    End Try
                Case DOC_TYPES.UNKNOWN
                    ' Unknown types go to an external handler if one exists for the extension,
                    ' otherwise a warning with the extension such as "*.TXT" is shown.
                    If IsExternalyHandledFile(fi.Extension) Then
                        OpenExternalyHandledFile(fi)
                    Else
                        MsgBox(FormatMsg(GetRsc("ERR_FILE_UNSUPPORTED"), _
                               "*" & fi.Extension.ToUpper), 48, GetRsc("APP_TITLE_SHORT"))
                    End If
            End Select
            fi = Nothing
        End If

        NodeObj = Nothing

    End Sub

    Private Sub m_TVW_MouseDown(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_TVW.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left OrElse _
        e.Button = Windows.Forms.MouseButtons.Right Then
            ' Left and right clicks both select the node under the cursor, so later commands act
            ' on it; clicking empty space selects Nothing.
            m_TVW.SelectedNode = m_TVW.GetNodeAt(e.X, e.Y)
        End If
    End Sub

    Private Sub m_TVW_AfterLabelEdit(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles m_TVW.AfterLabelEdit
        ' SPNodeText is the path used at the end to find and reselect the edited node after its
        ' parent is reloaded.
        Dim SPNodeText As String
        'sonoLoop = node was expanded, sEP = parent node
        Dim sonoLoop As Boolean, sEP As TreeNode
        Dim fiOld As FileInfo
        Dim fiNew As FileInfo

        '==================
        sEP = e.Node.Parent
        ' During AfterLabelEdit, e.Node.Text still holds the old name and e.Label the typed one,
        ' so this is the path under the old name.
        SPNodeText = sEP.Tag & "\" & e.Node.Text
        '==================

        sonoLoop = e.Node.IsExpanded

        'NOT A PROJECT, IS A FOLDER
        If e.Node.Tag Is Nothing Then
            'Tag = FOLDERS/FILES PATH
            If e.Label IsNot Nothing AndAlso e.Label.Length > 0 _
            AndAlso e.Label.IndexOfAny(New Char() {"@"c, "*"c, "/"c, "\"c, ","c, "!"c, "?"c}) = -1 Then
                'PERMITTED CHARACTERS
                If Directory.Exists(sEP.Tag & "\" & e.Label) Then
                    ' A node with no Tag comes from CreateNewFolderNode, whose folder already
                    ' exists under the generated name. If the typed name is taken, the Tag is
                    ' restored to the generated folder's path, the folder is recreated if missing,
                    ' and the edit is cancelled.
                    e.Node.Tag = e.Node.Parent.Tag & "\" & e.Node.Text
                    If Not Directory.Exists(e.Node.Tag) Then _
                    Directory.CreateDirectory(e.Node.Tag)
                    e.CancelEdit = True
                    MsgBox(GetRsc("ERR_DIR_ALREADY_EXISTS"), 48, _
                           GetRsc("APP_TITLE_SHORT"))
                    e.Node.EndEdit(True)
                Else
                    ' Free name: the generated folder is moved to the typed name, e.g. from C:\p\
                    ' plus the generated name to C:\p\Data.
                    e.Node.Tag = sEP.Tag & "\" & e.Label
                    Directory.Move(sEP.Tag & "\" & e.Node.Text, e.Node.Tag)
                    e.Node.EndEdit(False)
                End If
            ElseIf e.Label IsNot Nothing AndAlso e.Label.Length <= 0 Then
                ' A blank label keeps the generated folder under its generated name and cancels
                ' the edit; the branch below does the same for forbidden characters.
                e.Node.Tag = e.Node.Parent.Tag & "\" & e.Node.Text
                If Not Directory.Exists(e.Node.Tag) Then _
                Directory.CreateDirectory(e.Node.Tag)
                e.CancelEdit = True
                MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_BLANK"), 48, _
                       GetRsc("APP_TITLE_SHORT"))
                e.Node.EndEdit(True)
            ElseIf e.Label IsNot Nothing Then
                'WRONG INPUT TEXT (ERROR)
                e.Node.Tag = e.Node.Parent.Tag & "\" & e.Node.Text
                If Not Directory.Exists(e.Node.Tag) Then _
                Directory.CreateDirectory(e.Node.Tag)
                e.CancelEdit = True
                MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_CHAR"), 48, _
                       GetRsc("APP_TITLE_SHORT"))
                e.Node.EndEdit(True)
            End If
        ElseIf IsFileNode(e.Node) Then
            If e.Label IsNot Nothing AndAlso e.Label.Length > 0 Then
                If e.Label.IndexOfAny(New Char() {"@"c, "*"c, "/"c, "\"c, ","c, "!"c, "?"c}) = -1 Then
                    'GUARDIA 1: se esiste gia' un file con quel nome esci...
                    If File.Exists(e.Node.Parent.Tag & "\" & e.Label) Then
                        ' Target file already exists: a message says whether it is open in the
                        ' editor, the edit is cancelled and the method returns here, skipping the
                        ' LabelEdit reset and the reload at the end.
                        Dim sFPath As String
                        Dim afd As Integer = -1

                        sFPath = e.Node.Parent.Tag & "\" & e.Label

                        If IsFileOpened(sFPath, afd) Then
                            MsgBox(FormatMsg(GetRsc("ERR_FILE_ALREADY_EXISTS_AND_OPENED_I"), _
                                        e.Node.Parent.Tag & "\" & e.Label), 64, _
                                        GetRsc("APP_TITLE_SHORT"))
                        Else
                            MsgBox(FormatMsg(GetRsc("ERR_FILE_ALREADY_EXISTS_I"), _
                                        e.Node.Parent.Tag & "\" & e.Label), 64, _
                                        GetRsc("APP_TITLE_SHORT"))
                        End If

                        e.CancelEdit = True
                        e.Node.EndEdit(True)

                        Exit Sub
                    End If


                    ' Extensions are compared case-insensitively: "a.txt" to "b.TXT" is allowed,
                    ' "a.txt" to "a.log" is refused.
                    fiOld = New FileInfo(e.Node.Tag)
                    fiNew = New FileInfo(sEP.Tag & "\" & e.Label)

                    'GUARDIA 2: se tento di cambiare estensione al file blocca...
                    If fiOld.Extension.ToUpper.CompareTo(fiNew.Extension.ToUpper) <> 0 Then
                        MsgBox(GetRsc("ERR_FILE_CHANGE_EXTENSION_NOT_ALLOWED"), 48, GetRsc("APP_TITLE_SHORT"))
                        e.CancelEdit = True
                    ElseIf RenameFile(e.Node.Tag, e.Node.Parent.Tag & "\" & e.Label) Then
                        e.Node.Tag = e.Node.Parent.Tag & Path.DirectorySeparatorChar & e.Label
                        SPNodeText = e.Node.Tag
                    Else
                        MsgBox(GetRsc("ERR_TVW_PROJ_CANT_RENAME_FILE"), 48, "OFPMDE")
                    End If

                    e.Node.EndEdit(False)
                Else
                    ' Forbidden characters in a name are @ * / \ , ! ?
                    e.CancelEdit = True
                    MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_CHAR"), 48, GetRsc("APP_TITLE_SHORT"))
                    e.Node.EndEdit(True)
                End If
            ElseIf e.Label IsNot Nothing Then
                ' A blank label on a file node is refused; a Nothing label (edit left unchanged)
                ' falls through to the reload.
                e.CancelEdit = True
                MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_BLANK"), 48, GetRsc("APP_TITLE_SHORT"))
                e.Node.EndEdit(True)
            End If
        ElseIf IsDirectoryNode(e.Node) AndAlso Not e.Label Is Nothing Then
            If e.Label.Length > 0 Then
                If e.Label.IndexOfAny(New Char() {"@"c, "*"c, "/"c, "\"c, ","c, "!"c, "?"c}) = -1 Then
                    ' A folder with the typed name already exists in the parent, so the rename is
                    ' refused.
                    If Directory.Exists(e.Node.Parent.Tag & "\" & _
                    e.Label) Then
                        'Muove la directory in se stessa...
                        e.CancelEdit = True
                        MsgBox(GetRsc("ERR_DIR_ALREADY_EXISTS"), 48, GetRsc("APP_TITLE_SHORT"))
                        e.Node.EndEdit(True)
                    Else
                        ' RenameDirectory moves the folder and rewrites paths of open documents
                        ' inside it; on failure the Tag and SPNodeText keep the old path.
                        If RenameDirectory(e.Node.Tag, e.Node.Parent.Tag & Path.DirectorySeparatorChar & _
                        e.Label) Then
                            e.Node.Tag = e.Node.Parent.Tag & Path.DirectorySeparatorChar & e.Label
                            SPNodeText = e.Node.Tag
                        End If


                        e.Node.EndEdit(False)
                    End If
                Else
                    e.CancelEdit = True
                    MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_CHAR"), 48, GetRsc("APP_TITLE_SHORT"))
                    e.Node.EndEdit(True)
                End If
            Else
                e.CancelEdit = True
                MsgBox(GetRsc("ERR_TVW_PROJ_INVALID_LABEL_BLANK"), 48, GetRsc("APP_TITLE_SHORT"))
                e.Node.EndEdit(True)
            End If
        End If

        ' Editing is switched off again; CreateNewFolderNode switches it on before BeginEdit.
        m_TVW.LabelEdit = False
        ' The parent's children are rebuilt from disk, so the edited node object is replaced; a
        ' new folder whose edit produced no label still appears under its generated name.
        ReloadNode(e.Node.Parent)

        ' Finds the rebuilt node by its path, selects it and expands it again if it was expanded
        ' before editing.
        For Each nodo As TreeNode In sEP.Nodes
            If CStr(nodo.Tag).CompareTo(SPNodeText) = 0 Then
                m_TVW.SelectedNode = nodo
                If sonoLoop Then m_TVW.SelectedNode.Expand()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes a file or a folder depending on the node type.
    ''' </summary>
    ''' <param name="Node">Node to be deleted.</param>
    ''' <remarks></remarks>
    Public Sub DeleteNode(ByVal Node As TreeNode)
        ' DeleteFile fills iDId with the document id when the file is open; a value above -1 makes
        ' the code close that document after the delete.
        Dim dirInfo As DirectoryInfo, iDId As Integer = -1
        'FILE
        If IsFileNode(Node) Then
            If DeleteFile(Node.Tag, iDId) AndAlso iDId > -1 Then
                FileClose(iDId, False)
            End If
            ReloadNode(Node.Parent)
            'DIRECTORY
        ElseIf IsDirectoryNode(Node) Then
            ' Folders are removed recursively by DeleteFolder; in both cases the parent is
            ' reloaded from disk, whatever the outcome.
            dirInfo = New DirectoryInfo(Node.Tag)
            DeleteFolder(dirInfo)
            ReloadNode(Node.Parent)
        End If
    End Sub

    ''' <summary>
    ''' Duplicates a file or a folder depending on the node type.
    ''' </summary>
    ''' <param name="Node">Node to be duplicated.</param>
    ''' <remarks></remarks>
    Public Sub DuplicateNode(ByVal Node As TreeNode)
        'NODO PADRE
        Dim SPNodeText As String = Node.Parent.Tag & "\"
        'TESTO NODO PER CUI INIZIA IL RINOMINA
        Dim SNodeText As String
        'ISFILE = TRUE SE IL NODO È UN FILE
        Dim IsFile As Boolean
        ''DIR NODE
        Dim di As DirectoryInfo
        'FILE NODE
        Dim fi As FileInfo
        Dim i As Integer
        '=========================================================

        'FILE NODE
        If IsFileNode(Node) Then
            fi = New FileInfo(Node.Tag)
            ' For a file the base name keeps its folder but drops the extension: "C:\p\a.txt"
            ' gives "C:\p\a", and the loop tries "C:\p\a1.txt", "C:\p\a2.txt" and so on until one
            ' is free.
            SNodeText = Left(fi.FullName, fi.FullName.Length - fi.Extension.Length)
            IsFile = True

            'DIR NODE
        ElseIf IsDirectoryNode(Node) Then
            ' For a folder the numbered copy sits next to it: "C:\p\data" is copied to the first
            ' free one of "C:\p\data1", "C:\p\data2" and so on.
            SNodeText = Node.Tag
            di = New DirectoryInfo(Node.Tag)
            IsFile = False
        Else
            Exit Sub
        End If

        ' i starts at 0, so the first candidate suffix is 1.
        While True
            i = i + 1
            If IsFile Then
                If File.Exists(SNodeText & i & fi.Extension) Then Continue While
                File.Copy(fi.FullName, SNodeText & i & fi.Extension)
                Exit While
            End If
            If Not Directory.Exists(SNodeText & i) Then
                Dim expr As New FileSystemObjectClass
                ' The copy uses the Scripting FileSystemObject with overwrite set to True.
                expr.CopyFolder(SNodeText, SPNodeText & di.Name & i, True)
                expr = Nothing
                Exit While
            End If
        End While

        ReloadNode(Node.Parent)
    End Sub

    ''' <summary>
    ''' Adds a new folder node with a generated name under the given parent node.
    ''' </summary>
    ''' <param name="parentNode">Parent node for the new folder.</param>
    ''' <param name="sPath">Disk path.</param>
    ''' <remarks></remarks>
    Public Sub CreateNewFolderNode(ByVal parentNode As TreeNode, _
            Optional ByVal sPath As String = "")
        Dim i As Integer
        While True
            Dim sNodeName As String
            i = i + 1
            ' The name is a resource string plus the first counter value whose folder does not yet
            ' exist in the parent.
            sNodeName = GetRsc("STR_NEW_NODE") & i

            If Directory.Exists(parentNode.Tag & "\" & sNodeName) Then Continue While
            Dim nNewNode As New TreeNode(sNodeName)

            nNewNode.ImageIndex = 2
            nNewNode.SelectedImageIndex = 2
            nNewNode.Tag = parentNode.Tag & "\" & nNewNode.Text

            ' The folder is created on disk first; if it cannot be found afterwards no node is
            ' added.
            If Not Directory.CreateDirectory(nNewNode.Tag).Exists Then _
            Exit While

            m_TVW.BeginUpdate()
            ' Clearing Tag marks the node as new, which sends AfterLabelEdit into its new-folder
            ' branch that renames the generated folder.
            nNewNode.Tag = Nothing
            ' Inserted at index 0 so that parentNode.Nodes(0) below refers to the first child.
            parentNode.Nodes.Insert(0, nNewNode)
            m_TVW.EndUpdate()
            m_TVW.Refresh()
            'easy way to let events handled (antifreeze)
            Application.DoEvents()
            If Not parentNode.IsExpanded Then _
            parentNode.Expand()
            m_TVW.LabelEdit = True
            ' BeginEdit requires LabelEdit to be True, so it is set just before.
            parentNode.Nodes(0).BeginEdit()
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Pastes a node from clipboard in the selected directory node.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Paste()
        ' Pastes into the selected node, which must be an existing directory; anything else is
        ' ignored.
        Dim NodeObj As TreeNode, sSelDir As String, oObj As IDataObject, DataObj As Object
        Dim bIsFile As Boolean
        NodeObj = m_TVW.SelectedNode

        If Not Directory.Exists(NodeObj.Tag) Then Exit Sub

        sSelDir = NodeObj.Tag
        oObj = Clipboard.GetDataObject

        'Only directories or files can be pasted...
        oObj.GetDataPresent(DataFormats.FileDrop)
        ' Formats are tried in order: a FileInfo or DirectoryInfo object (as DragDrop puts on the
        ' clipboard), then a file list copied from the shell.
        If oObj.GetDataPresent("System.IO.FileInfo", True) Then
            DataObj = CType(oObj.GetData("System.IO.FileInfo", True), FileInfo)
            bIsFile = True
        ElseIf oObj.GetDataPresent("System.IO.DirectoryInfo", True) Then
            DataObj = CType(oObj.GetData("System.IO.DirectoryInfo", True), DirectoryInfo)
        ElseIf oObj.GetDataPresent(DataFormats.FileDrop, True) Then
            Try
                Dim FNList As Array
                ' Only the first name of the "FileName" list is used, so a multi-item shell copy
                ' pastes one item; any error while reading it ends the paste.
                FNList = oObj.GetData("FileName", True)
                If FNList Is Nothing Then Exit Sub
                If Directory.Exists(FNList(0)) Then
                    DataObj = New DirectoryInfo(FNList(0))
                ElseIf File.Exists(FNList(0)) Then
                    DataObj = New FileInfo(FNList(0))
                    bIsFile = True
                Else
                    Exit Sub
                End If
            Catch excp As Exception
                Exit Sub
            End Try
        Else
            Exit Sub
        End If

        ' The item is copied into the selected folder and that node is reloaded so the copy
        ' appears.
        If bIsFile Then
            CopyFile(CType(DataObj, FileInfo), NodeObj.Tag)
        Else
            CopyFolder(CType(DataObj, DirectoryInfo), NodeObj.Tag)
        End If
        ReloadNode(NodeObj)
    End Sub

    ''' <summary>
    ''' Copy a file in a destination. NOTE: Past fails if the source equals the destination.
    ''' </summary>
    ''' <param name="fi"></param>
    ''' <param name="sDestination"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CopyFile(ByVal fi As FileInfo, ByVal sDestination As String) As Boolean
        ' A trailing backslash is added so the file name can be appended directly.
        If StrComp(Right(sDestination, 1), "\") <> 0 Then sDestination += "\"
        ' Text comparison after GetFullPath, so "C:\P\a.txt" and "c:\p\a.txt" count as the same
        ' file and copying a file onto itself is refused.
        If StrComp(fi.FullName, Path.GetFullPath(sDestination + fi.Name), vbTextCompare) = 0 Then
            MsgBox(GetRsc("ERR_FILE_COPY_IDENTICAL_TARGET"), _
                      MsgBoxStyle.Exclamation, GetRsc("APP_TITLE_SHORT"))
            Return False
        End If

        Dim idocId As Integer
        ' If the target is open in the editor, overwriting needs a Yes; otherwise a Yes is needed
        ' only when the target exists.
        If IsFileOpened(sDestination & fi.Name, idocId) Then
            If MsgBox(FormatMsg(GetRsc("ERR_FILE_ALREADY_EXISTS_AND_OPENED"), sDestination & fi.Name), _
                    MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                    GetRsc("APP_TITLE_SHORT")) <> MsgBoxResult.Yes Then _
            Return False
        Else
            If File.Exists(sDestination & fi.Name) AndAlso MsgBox(FormatMsg(GetRsc("ERR_FILE_ALREADY_EXISTS"), sDestination & fi.Name), _
                        MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GetRsc("APP_TITLE_SHORT")) <> MsgBoxResult.Yes Then _
            Return False
        End If

        Try
            ' The target is deleted first because File.Copy without overwrite fails on an existing
            ' file; File.Delete does nothing when the file is missing.
            File.Delete(sDestination & fi.Name)
            File.Copy(fi.FullName, sDestination & fi.Name)
            ' An open document for the target is marked modified after its file was replaced on
            ' disk.
            If idocId > -1 Then Docs(idocId).RTB.Modified = True
            Return True
        Catch excp As Exception
            ' Any failure of the delete or copy is reported with the read-only message.
            MsgBox(FormatMsg(GetRsc("ERR_FILE_READONLY"), sDestination & fi.Name), _
                          MsgBoxStyle.Exclamation, GetRsc("APP_TITLE_SHORT"))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copy a directory in a destination.
    ''' </summary>
    ''' <param name="dir">Source.</param>
    ''' <param name="Destination">Destination.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CopyFolder(ByVal dir As DirectoryInfo, ByVal Destination As String) As Boolean
        Dim dirname, sSourcePath As String
        dirname = dir.Name
        sSourcePath = Left(dir.FullName, dir.FullName.Length - dirname.Length)
        If StrComp(Right(Destination, 1), "\") <> 0 Then Destination += "\"

        ' If a folder of the same name exists in the target, the contents are merged: each file
        ' through CopyFile with its prompts, each subfolder recursively.
        If Directory.Exists(Destination & dirname) Then
            Dim f As FileInfo
            Dim fd As DirectoryInfo
            For Each f In dir.GetFiles()
                CopyFile(f, Destination & dirname)
            Next f
            For Each fd In dir.GetDirectories()
                CopyFolder(fd, Destination & dirname)
            Next fd
        Else
            Try

                Dim expr As New FileSystemObjectClass
                ' Otherwise the FileSystemObject copies the whole folder; since Destination ends
                ' with a separator it is copied into it, e.g. C:\a\src to C:\b\ gives C:\b\src. -1
                ' is True for overwrite.
                expr.CopyFolder(dir.FullName, Destination, -1)
                expr = Nothing
                Return True
            Catch excp As Exception
                ' Any error of the FileSystemObject copy is shown with the identical-target
                ' message.
                MsgBox(GetRsc("ERR_DIR_COPY_IDENTICAL_TARGET"), _
                            MsgBoxStyle.Critical, GetRsc("APP_TITLE_SHORT"))
                Return False
            End Try
        End If

        Return Nothing
    End Function

    Private Overloads Function DeleteFile(ByVal sPath As String, _
            Optional ByRef iDocID As Integer = -1) As Boolean
        ' iDocID is filled through IsFileOpened; for an open file the user must confirm, and a No
        ' returns False without deleting.
        If IsFileOpened(sPath, iDocID) AndAlso _
        MsgBox(FormatMsg(GetRsc("ERR_FILE_DELETE_OPENED"), sPath), _
                MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
                GetRsc("APP_TITLE_SHORT")) <> MsgBoxResult.Yes Then Return False

        Try
            File.Delete(sPath)
            Return True
        Catch excp As Exception
            MsgBox(FormatMsg(GetRsc("ERR_FILE_READONLY"), sPath), _
                    MsgBoxStyle.Exclamation, GetRsc("APP_TITLE_SHORT"))
            Return False
        End Try
    End Function

    Private Function DeleteFolder(ByVal dir As DirectoryInfo) As Boolean
        'Ricorsionem '=======================
        Try

            ' DeleteFolder and DeleteSubfolders call each other down the tree. "And" runs both
            ' steps even if the first fails; the folder itself is removed only when all subfolders
            ' and files were deleted, so a declined open file keeps its folder.
            If DeleteSubfolders(dir) And DeleteFilesInFolder(dir) Then
                dir.Delete(True)

                Return True
            Else
                Return False
            End If

        Catch excp As Exception
            Return False
        End Try
    End Function

    Private Overloads Function DeleteSubfolders(ByVal parentDir As DirectoryInfo) As Boolean
        ' A folder with no files and no subfolders has nothing to delete.
        If parentDir.GetDirectories.GetLength(0) = 0 And parentDir.GetFiles.GetLength(0) = 0 Then ' sottocartelle
            Return True
        End If

        Dim bRetVal, bThisRet As Boolean
        bRetVal = True
        Dim dir As DirectoryInfo
        ' Every subfolder is tried even after a failure; the result is False if any of them
        ' failed.
        For Each dir In parentDir.GetDirectories
            bThisRet = DeleteFolder(dir)
            If Not bThisRet Then
                bRetVal = False
            End If
        Next

        Return bRetVal
    End Function

    ''' <summary>
    ''' Deletes each file through DeleteFile, closing its document when it was open.
    ''' </summary>
    Private Overloads Function DeleteFilesInFolder(ByVal di As DirectoryInfo) As Boolean
        If di.GetFiles.GetLength(0) = 0 Then Return True
        Dim bRetVal As Boolean
        bRetVal = True
        Dim fil As FileInfo, iDoc As Integer
        For Each fil In di.GetFiles
            If DeleteFile(fil.FullName, iDoc) Then
                If iDoc > -1 Then FileClose(iDoc, False)
            Else
                bRetVal = False
            End If
            ' Reset so the id from one file is not reused for the next.
            iDoc = -1
        Next

        Return bRetVal
    End Function

    Private Function RenameDirectory(ByVal sourceDir As String, _
            ByVal destDir As String) As Boolean
        ' A missing source returns Nothing, which as a Boolean is False; an existing target is
        ' also refused.
        If Not Directory.Exists(sourceDir) Then Return Nothing
        If Directory.Exists(destDir) Then Return False
        Try
            Directory.Move(sourceDir, destDir)
        Catch excp As Exception
            Return False
        End Try

        ' Open documents under the moved folder (its path plus a separator) get the new prefix.
        ' Example: FilePath "C:\p\old\sub\" with sourceDir "C:\p\old" and destDir "C:\p\new"
        ' becomes "C:\p\new\sub\"; "C:\p\old2\" stays. This runs only after the move succeeded.
        For Each d As frmDoc In Docs
            If Not d Is Nothing AndAlso d.FilePath.StartsWith(sourceDir & Path.DirectorySeparatorChar) Then
                d.FilePath = d.FilePath.Remove(0, sourceDir.Length)
                d.FilePath = d.FilePath.Insert(0, destDir)
            End If
        Next

        Return True
    End Function

    Public Function RenameFile(ByVal sourceFile As String, _
            ByVal destFile As String) As Boolean
        Dim lid As Integer
        ' A missing source returns Nothing, which as a Boolean is False; an existing target is
        ' also refused.
        If Not File.Exists(sourceFile) Then Return Nothing
        If File.Exists(destFile) Then Return False
        Try
            File.Move(sourceFile, destFile)
        Catch excp As Exception
            Return False
        End Try

        ' The open document is updated only after the move succeeded. FilePath keeps a trailing
        ' separator because callers join FilePath + FileName. The tab keeps its " * " marker while
        ' the document is modified.
        If IsFileOpened(sourceFile, lid) Then
            Dim fi As New FileInfo(destFile)
            Docs(lid).FilePath = fi.DirectoryName & Path.DirectorySeparatorChar
            Docs(lid).FileName = fi.Name
            If Docs(lid).RTB.Modified Then
                TopFrame.GetTab(lid).Text = fi.Name & " * "
            Else
                TopFrame.GetTab(lid).Text = fi.Name
            End If
        End If

        Return True
    End Function

#Region "DRAG AND DROP"

    Private Sub m_TVW_MouseMove(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_TVW.MouseMove
        ' Moving with the left button down over a selected node starts a drag carrying the
        ' TreeNode object; DoDragDrop does not return until the drop ends.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso Not m_TVW.SelectedNode Is Nothing Then
            m_TVW.AllowDrop = True
            m_TVW.DoDragDrop(m_TVW.SelectedNode, DragDropEffects.Copy)
        End If
    End Sub

    ' No AutoExpand...
    Private Sub m_TVW_DragOver(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) Handles m_TVW.DragOver
        ' oNode is created only to get the TreeNode type name used as the drag data format.
        Dim nTarget As TreeNode, oNode As New TreeNode
        nTarget = m_TVW.GetNodeAt(m_TVW.PointToClient(New Point(e.X, e.Y)))

        'if source and destination are the same, say there's no effect
        If Array.IndexOf(e.Data.GetFormats, oNode.GetType.FullName) > -1 Then
            oNode = CType(e.Data.GetData(oNode.GetType.FullName), TreeNode)
            If oNode Is nTarget Then
                e.Effect = DragDropEffects.None
                Exit Sub
            End If
        End If

        'no node under the cursor
        If nTarget Is Nothing Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        'GUARDIA: da non abilitare se non e' un directory
        'selezione del nodo..
        m_TVW.SelectedNode = nTarget
        ' Only directory nodes, including project nodes, accept a drop.
        If IsDirectoryNode(nTarget) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub m_TVW_DragDrop(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) Handles m_TVW.DragDrop
        ' Only drops that DragOver marked as Copy are handled.
        If e.Effect <> DragDropEffects.Copy Then Exit Sub

        Dim oNode As New TreeNode, sDestination As String
        Dim OpenFolder As Boolean
        Dim IsFolder As DataObject, oT As DataObject
        ' OpenFolder stays True while no usable source path has been found; each check below sets
        ' the path into oNode.Tag and clears it.
        OpenFolder = True
        'TREE TO TREE NODE DRAG AND DROP
        If Array.IndexOf(e.Data.GetFormats, oNode.GetType.FullName) > -1 Then

            ' A node from this tree is used if its Tag is an existing file or folder.
            oNode = CType(e.Data.GetData(oNode.GetType.FullName), TreeNode)

            'GUARDIA: Se si tenta di spostare una directory in un file o peggio in una cart.nella q cart..
            If File.Exists(oNode.Tag) OrElse Directory.Exists(oNode.Tag) Then
                OpenFolder = False
            End If
        End If

        'GUARDIA =======================
        If OpenFolder AndAlso Array.IndexOf(e.Data.GetFormats, "FileDrop") > -1 Then
            ' For shell drops the first entry of FileDrop, then FileNameW, then FileName is used;
            ' further dropped items are ignored.
            If File.Exists(CType(e.Data.GetData("FileDrop"), Array)(0)) OrElse _
            Directory.Exists(CType(e.Data.GetData("FileDrop"), Array)(0)) _
            Then OpenFolder = False : oNode.Tag = CStr(CType(e.Data.GetData("FileDrop"), Array)(0))
        End If

        'GUARDIA 2 ==========================
        If OpenFolder AndAlso Array.IndexOf(e.Data.GetFormats, "FileNameW") > -1 Then
            If File.Exists(CType(e.Data.GetData("FileNameW"), Array)(0)) OrElse _
            Directory.Exists(CType(e.Data.GetData("FileNameW"), Array)(0)) _
            Then OpenFolder = False : oNode.Tag = CStr(CType(e.Data.GetData("FileNameW"), Array)(0))
        End If

        If OpenFolder AndAlso Array.IndexOf(e.Data.GetFormats, "FileName") > -1 Then
            If File.Exists(CType(e.Data.GetData("FileName"), Array)(0)) OrElse _
            Directory.Exists(CType(e.Data.GetData("FileName"), Array)(0)) _
            Then OpenFolder = False : oNode.Tag = CStr(CType(e.Data.GetData("FileName"), Array)(0))
        End If
        'GUARDIA 3=========================
        If OpenFolder Then oNode = Nothing : Exit Sub

        ' sDestination receives the path of the dragged item, not of the target.
        sDestination = oNode.Tag
        IsFolder = New DataObject

        ' The item is wrapped under the same format names that Paste checks first.
        If IsFileNode(oNode) Then
            IsFolder.SetData("System.IO.FileInfo", True, New FileInfo(sDestination))
        ElseIf IsDirectoryNode(oNode) Then
            IsFolder.SetData("System.IO.DirectoryInfo", True, New DirectoryInfo(sDestination))
        Else
            oNode = Nothing : Exit Sub
        End If

        ' Drag and drop reuses Paste through the clipboard. The user's clipboard content is saved
        ' first and put back after Paste, so a drop leaves the clipboard as it was. Mono gives Nothing
        ' for an empty clipboard.
        oT = If(Clipboard.GetDataObject, New DataObject)
        Clipboard.SetDataObject(IsFolder)
        Paste()
        Clipboard.SetDataObject(oT)
        IsFolder = Nothing
        oT = Nothing
        oNode = Nothing
    End Sub
#End Region
End Class
