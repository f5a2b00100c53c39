' Lets the user create a new file inside one of the open projects: pick a project, a directory
' from that project's folder, a file type and a name. On load, the project combo is filled first,
' then the type list, then the directory tree for the startup project. Every change to project,
' directory, type or name runs RefreshStatusBar. That method rebuilds the target path with
' VerifyFileName, shows it in the status bar and enables Create only when the path is valid.
' CreateFile writes the file, then reloads the matching directory node in the main project tree.
Option Strict On
Imports SHEditBox
Imports System.IO

Public Class frmNewProjFile

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Owner = MDIFrame
        ' Captions are set here, before the Load event runs.
        Me.LoadStrings()
    End Sub

#Region " Member declarations "

    ''' <summary>
    ''' Set by the caller before the form is shown; this is the zero-based position in the project
    ''' combo to select at startup. LoadProjects resets any out-of-range value to 0.
    ''' </summary>
    Friend m_StartupProject As Integer

    ''' <summary>
    ''' Directory node the new file goes into; VerifyFileName reads its Tag as the folder path. It
    ''' is kept in step with the tree's selection by AfterSelect and FillTVW.
    ''' </summary>
    Private m_LastDirNode As TreeNode

#End Region

#Region " Form Load "

    Private Sub frmNewProjFile_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs) Handles MyBase.Load

        ' The order matters: LoadProjects can set the project selection, and FillTVW needs the
        ' type list to exist before it refreshes the status bar.
        Me.LoadProjects()
        Me.LoadFileTypes()
        Me.FillTVW(Me.m_StartupProject)
    End Sub

#End Region

#Region " TVW event procedures "

    Private Sub TVW_AfterSelect(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                                Handles TVW.AfterSelect
        Me.m_LastDirNode = DirectCast(sender, TreeView).SelectedNode
        Me.RefreshStatusBar()
    End Sub

    Private Sub TVW_AfterExpand(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                                Handles TVW.AfterExpand
        Dim tvwTmpNode As TreeNode = e.Node
        ' Nodes at index 0 swap between images 0 (closed) and 1 (open); all other nodes swap
        ' between 2 and 3. These pairs match the images FillTVW and GetDirectoryContent assign.
        If tvwTmpNode.Index = 0 Then
            tvwTmpNode.ImageIndex = 1
            tvwTmpNode.SelectedImageIndex = 1
        Else
            tvwTmpNode.ImageIndex = 3
            tvwTmpNode.SelectedImageIndex = 3
        End If
    End Sub

    Private Sub TVW_AfterCollapse(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.TreeViewEventArgs) _
                                  Handles TVW.AfterCollapse
        Dim tvwTmpNode As TreeNode = e.Node
        If tvwTmpNode.Index = 0 Then
            tvwTmpNode.ImageIndex = 0
            tvwTmpNode.SelectedImageIndex = 0
        Else
            tvwTmpNode.ImageIndex = 2
            tvwTmpNode.SelectedImageIndex = 2
        End If
    End Sub

#End Region

#Region " ComboBox event procedures "

    Private Sub cbProjs_SelectedIndexChanged(ByVal sender As Object, _
                                     ByVal e As System.EventArgs) _
                                     Handles cbProjs.SelectedIndexChanged
        Me.FillTVW(DirectCast(sender, ComboBox).SelectedIndex)
        Me.RefreshStatusBar()
    End Sub

    Private Sub cbFiles_SelectedIndexChanged(ByVal sender As Object, _
                             ByVal e As System.EventArgs) _
                             Handles cbFiles.SelectedIndexChanged
        Me.RefreshStatusBar()
    End Sub

#End Region

#Region " TextBox event procedures "

    Private Sub tbFileName_TextChanged(ByVal sender As Object, _
                           ByVal e As System.EventArgs) _
                           Handles tbFileName.TextChanged
        Me.RefreshStatusBar()
    End Sub

#End Region

#Region " Button event procedures "

    Private Sub btnCreateFile_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) _
                                    Handles btnCreateFile.Click

        Me.CreateFile()
        Me.RefreshStatusBar()

    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, _
                              ByVal e As System.EventArgs) _
                              Handles btnExit.Click
        Me.Close()
    End Sub

#End Region

#Region " Public/internal procedures "

    Friend Sub LoadStrings()
        '-- Load form captions and labels using string resources

        'Form caption
        Me.Text = GetRsc("FRM_NEWPROJFILE")

        'Labels
        Me.lblProjs.Text = GetRsc("FRM_NEWPROJFILE_LBL_PROJS")
        Me.lblFiles.Text = GetRsc("FRM_NEWPROJFILE_LBL_FILES")
        Me.lblFileName.Text = GetRsc("FRM_NEWPROJFILE_LBL_FILENAME")

        'Buttons
        Me.btnCreateFile.Text = GetRsc("FRM_NEWPROJFILE_BTN_CREATE")
        Me.btnExit.Text = GetRsc("FRM_UI_BTN_EXIT")

    End Sub

#End Region

#Region " Private procedures "

    Private Sub LoadProjects()

        ' An index below 0, or at or beyond the project count, falls back to the first project.
        If Me.m_StartupProject < 0 OrElse _
            Me.m_StartupProject > ProjectHandler.ProjectsCount - 1 Then
            Me.m_StartupProject = 0
        End If

        If ProjectHandler.ProjectsCount = 0 Then
            Exit Sub
        End If

        Dim pniTmp As CProjectHandler.PROJECT_NODE_INFO

        For Each pniTmp In ProjectHandler.m_Projs
            Me.cbProjs.Items.Add(pniTmp.Text)
        Next

        ' Setting SelectedIndex raises cbProjs_SelectedIndexChanged, which fills the tree once;
        ' Load then fills it again.
        Me.cbProjs.SelectedIndex = Me.m_StartupProject

    End Sub

    Private Sub LoadFileTypes()
        ' The order of these entries must match the Case numbers in GetFileExtension, because the
        ' extension is chosen by index.
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_SQS"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_SQF"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_EXT"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_CSV"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_CPP"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_HTM"))
        Me.cbFiles.Items.Add(GetRsc("MNU_FILE_NEW_FILE_OTH"))
        Me.cbFiles.SelectedItem = 0
        Me.cbFiles.SelectedIndex = 0
    End Sub

    Private Sub FillTVW(ByVal iProjID As Integer)

        Me.TVW.BeginUpdate()

        Me.TVW.Nodes.Clear()
        Dim tnTmp As TreeNode
        ' The collection entry read here is the combo index plus one.
        Dim pniTmp As CProjectHandler.PROJECT_NODE_INFO = _
                  DirectCast(ProjectHandler.m_Projs.Item( _
                    iProjID + 1), CProjectHandler.PROJECT_NODE_INFO)

        tnTmp = Me.TVW.Nodes.Add(pniTmp.Text)
        ' The Tag holds the directory path; GetDirectoryContent and VerifyFileName read it back as
        ' a string.
        tnTmp.Tag = pniTmp.PojectNode.Tag
        tnTmp.SelectedImageIndex = 0
        tnTmp.ImageIndex = 0
        ' Only one level of subfolders is added, because GetDirectoryContent does not recurse.
        Me.GetDirectoryContent(tnTmp)
        Me.TVW.SelectedNode = Me.TVW.Nodes(0)
        Me.m_LastDirNode = Me.TVW.SelectedNode
        Me.TVW.ExpandAll()
        Me.TVW.EndUpdate()
        Me.RefreshStatusBar()

    End Sub

    Private Sub GetDirectoryContent(ByVal parentNode As TreeNode)
        Dim di As DirectoryInfo
        Dim diSubs() As DirectoryInfo = Nothing
        Try
            di = New DirectoryInfo(CType(parentNode.Tag, String))
            ' If the path is missing or cannot be read, the node is left without children and no
            ' error is shown.
            diSubs = di.GetDirectories
        Catch ex As Exception
            Exit Sub
        End Try

        Dim tnTmp As TreeNode
        Dim fiTmp As DirectoryInfo

        For Each fiTmp In diSubs
            tnTmp = parentNode.Nodes.Add(fiTmp.Name)
            tnTmp.Tag = fiTmp.FullName
            tnTmp.SelectedImageIndex = 2
            tnTmp.ImageIndex = 2
        Next

    End Sub

    ''' <summary>
    ''' Returns the full path for the new file, or Nothing when the name is empty, contains a
    ''' character Windows forbids, names an existing file, or building the path throws. For example,
    ''' folder "C:\Proj\scripts", name "init" and type SQF give "C:\Proj\scripts\init.sqf". When the
    ''' file already exists, execution runs past the If and the function ends with its default
    ''' result, Nothing.
    ''' </summary>
    Private Function VerifyFileName() As String

        Dim sTmp As String = Me.tbFileName.Text

        If sTmp Is Nothing OrElse sTmp.Length = 0 Then
            Return Nothing
        End If

        Dim ac() As Char = New Char() {"*"c, "?"c, "/"c, "\"c, ":"c, "|"c, """"c, "<"c, ">"c}
        If sTmp.IndexOfAny(ac) > -1 Then
            Return Nothing
        End If

        Dim sExt As String = CStr(Me.GetFileExtension)
        Try
            Dim sFilePath As String = _
                     CStr(Me.m_LastDirNode.Tag) & "\"

            Dim sTmpFilePath As String = sFilePath & sTmp & sExt
            If File.Exists(sTmpFilePath) = False Then
                Return sTmpFilePath
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps the type combo index to an extension. Indexes 0 to 6 are covered; any other index
    ''' returns Nothing.
    ''' </summary>
    Private Function GetFileExtension() As Object
        Select Case Me.cbFiles.SelectedIndex
            Case 0 'SQS
                Return ".sqs"
            Case 1 'SQF
                Return ".sqf"
            Case 2 'EXT
                Return ".ext"
            Case 3 'CSV
                Return ".csv"
            Case 4 'CPP
                Return ".cpp"
            Case 5 'HTML
                Return ".htm"
            Case 6 ' other 
                Return ".txt"
        End Select
    End Function

    Private Function CreateFile() As Boolean

        ' An invalid or existing name gives Nothing, so no file is created.
        Dim sFN As String = Me.VerifyFileName
        If Not sFN Is Nothing AndAlso sFN.Length > 0 Then
            Dim fiTmp As FileInfo = New FileInfo(sFN)
            Dim dtFT As DOC_TYPES = GetTypeFromExt(fiTmp.Extension)
            Dim sHeader As String = GetFileInformationHeader(dtFT)
            Dim fsTmp As FileStream
            Try
                ' Create makes a new file, or truncates one at that path, and returns it open for
                ' writing.
                fsTmp = fiTmp.Create
                If UI.InsertInfoHeaders.Enabled Then
                    Dim ecTMP As System.Text.Encoding = _
                                 System.Text.Encoding.Default
                    ' The header is written with the system's default ANSI code page, not UTF-8.
                    Dim by() As Byte = ecTMP.GetBytes(sHeader.ToCharArray)
                    fsTmp.Write(by, 0, by.GetLength(0))
                End If
            Finally
                ' If Create throws, fsTmp is still Nothing, so Close is skipped and the exception
                ' continues after the Refresh.
                If Not fsTmp Is Nothing Then
                    fsTmp.Close()
                End If
                fiTmp.Refresh()
            End Try

            ' The main project tree shows the new file only if the containing directory node is
            ' found and is expanded; a collapsed node is left as it is.
            Dim tnTmp As TreeNode = ProjectHandler.GetDirNodeFromPath( _
                                         fiTmp.DirectoryName, Nothing)
            If Not tnTmp Is Nothing Then
                If tnTmp.IsExpanded = True Then
                    ProjectHandler.ReloadNode(tnTmp)
                End If
            End If
            Return False
        End If

    End Function

    Private Sub RefreshStatusBar()
        Dim sFN As String = Me.VerifyFileName
        If sFN Is Nothing OrElse sFN.Length = 0 Then
            Me.StatBar.Panels(0).Text = String.Empty
        ElseIf sFN.Length > 70 Then
            Dim diTmp As DirectoryInfo = New DirectoryInfo( _
                              CType(Me.TVW.SelectedNode.Tag, String))
            Dim sTmp As String = diTmp.Root.FullName
            Dim sLeft As String = diTmp.FullName.Substring( _
                                          sTmp.Length, _
                                          diTmp.FullName.Length - sTmp.Length)
            Dim iSep As Integer = sLeft.IndexOf("\"c)
            If iSep > -1 Then
                sTmp &= sLeft.Substring(0, iSep)
            Else
                sTmp &= sLeft
            End If
            sTmp &= "\...\"

            Dim fiTmp As FileInfo = New FileInfo(sFN)
            ' FullPath is built from the node texts, starting with the project name on the root
            ' node, not from the folder path on disk.
            sTmp &= Me.TVW.SelectedNode.FullPath & "\" & fiTmp.Name
            ' If the result is still too long, the leading root and folder are dropped as well.
            If sTmp.Length > 70 Then
                sTmp = "...\" & Me.TVW.SelectedNode.FullPath & "\" & fiTmp.Name
            End If
            Me.StatBar.Panels(0).Text = sTmp
        Else
            Me.StatBar.Panels(0).Text = sFN
        End If

        ' Create is enabled only when VerifyFileName produced a usable path.
        If Not sFN Is Nothing Then
            Me.btnCreateFile.Enabled = True
        Else
            Me.btnCreateFile.Enabled = False
        End If
    End Sub
#End Region

End Class
