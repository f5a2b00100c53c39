' Runs a window that opens either a PBO package or a mission folder, shows its files in a
' checkable tree, and then extracts the checked files or packs the folder. SelPBO and SelDir fill
' m_PkI and the tree, and each file node's Tag holds its index in m_PkI.Files. The Action button
' dispatches on m_Action to ExtractFiles or PackDir, which hand m_PkI to an Extractor or
' Compressor and track its progress events. EnableUI toggles the buttons and the progress panel
' and also sets m_bInterruptAction, which the progress handlers pass back so a running job can
' stop. Afterwards NotifyOFPMDE sends the affected folder to an owner window one byte per message,
' and WndProc receives paths from that window the same way and opens them.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports Packager

Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        EnableUI(True)
    End Sub

    ''' <summary>
    ''' Chosen by SelPBO or SelDir. It sets the Action button's text, which buttons EnableUI
    ''' enables, what btnAction_Click runs, and which path NotifyOFPMDE sends.
    ''' </summary>
    Private Enum ACTION_TYPES As Short
        NO_ACTION = 0
        EXTRACTION = 1
        PACKAGING = 2
    End Enum

    ''' <summary>
    ''' Declared WithEvents so their ExtractionStep and CompressionStep events reach the progress
    ''' handlers below. Each is created per operation and set back to Nothing afterwards.
    ''' </summary>
    Private WithEvents m_Extractor As Extractor
    Private WithEvents m_Compressor As Compressor

    ''' <summary>
    ''' EnableUI sets this to True when the UI is idle and to False while a job runs. The Interrupt
    ''' button sets it to True, and the step handlers hand it back as the stop request.
    ''' </summary>
    Private m_bInterruptAction As Boolean
    Private m_sPBOFileFullName As String
    Private m_PkI As modGlb.PACKAGE_INFO
    Private m_sMissionDir As String
    Private m_Action As ACTION_TYPES
    Private m_bLoading As Boolean
    ''' <summary>
    ''' Receive buffer for a path sent by the owner window. WndProc sizes it on the length message,
    ''' fills it one byte per message, and decodes it on the finish message.
    ''' </summary>
    Private m_nFileOrDirFullNameBytes() As Byte

#Region " PUBLIC INTERFACE "
    ''' <summary>
    ''' Does nothing if the file is missing. m_bLoading keeps tree check events from running and
    ''' keeps every button disabled until the tree is built.
    ''' </summary>
    Friend Sub SelPBO(ByVal sPBOFullName As String)

        If Not System.IO.File.Exists(sPBOFullName) Then Exit Sub

        ResetVars()
        m_bLoading = True
        EnableUI(False)

        m_sPBOFileFullName = sPBOFullName
        m_Action = ACTION_TYPES.EXTRACTION

        Me.Cursor = Cursors.WaitCursor

        Dim Success As Boolean = GetPackageFiles()

        Me.Cursor = Cursors.Default

        btnAction.Text = "Extract checked"
        m_bLoading = False

        ' A package that cannot be read falls back to NO_ACTION, so EnableUI leaves the Action
        ' button disabled.
        If Not Success Then m_Action = ACTION_TYPES.NO_ACTION
        EnableUI(True)

    End Sub

    Friend Sub SelDir(ByVal sMissionDirFullName As String)

        Dim di As New DirectoryInfo(sMissionDirFullName)

        If Not di.Exists Then Exit Sub

        ResetVars()
        Me.Cursor = Cursors.WaitCursor
        m_bLoading = True
        EnableUI(False)
        System.Windows.Forms.Application.DoEvents()

        ' The package is named after the folder and placed inside it, e.g. "C:\M\Foo" gives
        ' "C:\M\Foo\Foo.pbo". ExtractionPath keeps the folder itself as the base for relative
        ' names.
        m_sPBOFileFullName = di.FullName & "\" & di.Name & ".pbo"
        m_PkI.PackageFullName = m_sPBOFileFullName
        m_PkI.ExtractionPath = di.FullName
        m_Action = ACTION_TYPES.PACKAGING

        tvw.BeginUpdate()
        tvw.Nodes.Clear()

        GetDirectoryContent(di, Nothing)

        ' GetDirectoryContent creates the root node when it is given Nothing, so Nodes(0) is the
        ' mission folder.
        tvw.Nodes(0).Expand()
        tvw.EndUpdate()

        Me.Cursor = Cursors.Default

        btnAction.Text = "Pack (compress checked)"
        m_bLoading = False

        EnableUI(True)

    End Sub

#End Region
   
#Region " PRIVATE INTERFACE "

    ''' <summary>
    ''' While m_bLoading is set, only the four buttons are disabled and nothing else changes. This
    ''' is why the EnableUI(True) call inside GetPackageFiles has no visible effect during a load.
    ''' Otherwise True gives the idle layout (height 270, no progress panel) and False gives the
    ''' busy layout (height 310, panel and Interrupt button shown).
    ''' </summary>
    Private Sub EnableUI(ByVal bEnable As Boolean)

        If m_bLoading Then
            btnSelDir.Enabled = False
            btnSelPBO.Enabled = False
            btnAction.Enabled = False
            btnExit.Enabled = False
            Exit Sub
        End If

        ' Set to True when idle, so a step event raised while no job is meant to run asks the job
        ' to stop. The busy state clears it so the job can proceed.
        m_bInterruptAction = bEnable
        btnInterrupt.Visible = Not bEnable

        If bEnable Then

            Select Case m_Action
                Case ACTION_TYPES.NO_ACTION
                    btnSelDir.Enabled = True
                    btnSelPBO.Enabled = True
                    btnAction.Enabled = False

                Case ACTION_TYPES.EXTRACTION, ACTION_TYPES.PACKAGING
                    btnSelDir.Enabled = True
                    btnSelPBO.Enabled = True
                    btnAction.Enabled = True

            End Select

            btnExit.Enabled = True

            pnlBottom.Visible = False
            Me.Height = 270

        Else
            btnSelDir.Enabled = False
            btnSelPBO.Enabled = False
            btnAction.Enabled = False
            btnExit.Enabled = False


            Me.Height = 310
            pnlBottom.Visible = True
        End If

    End Sub

    Private Sub ExtractFiles()

        Dim bInterrupted As Boolean
        Dim sFilesList() As String
        Dim aFilesIDs() As Integer

        ' Returns Nothing when no file node is checked. The root node has no Tag, so it never
        ' counts.
        GetFilesIDs(aFilesIDs)

        If aFilesIDs Is Nothing Then
            MsgBox("There's nothing to extract. Select one or more files which should be extracted.", MsgBoxStyle.Information)
            Exit Sub
        End If

        EnableUI(False)
        lblLastAction.Text = ""

        ' Opened on PackageFullName, which GetPackageInfo filled during SelPBO.
        m_Extractor = New Extractor(m_PkI.PackageFullName)

        m_PkI.DecodeBinaries = chkDecodeBins.Checked

        ' The step handler runs during this call and pumps messages, which lets the Interrupt
        ' button be clicked. The call returns the number of files extracted, or -1.
        Dim NumFilesExtracted As Integer = m_Extractor.ExtractFiles(m_PkI, sFilesList, bInterrupted, aFilesIDs)

        If chkLogfile.Checked Then
            Dim log As System.Text.Encoding = System.Text.Encoding.Default
            If Not sFilesList Is Nothing Then
                Dim sw As StreamWriter
                ' The log sits beside the package, e.g. "C:\M\Foo.pbo.log", and is overwritten
                ' each time.
                sw = New StreamWriter(String.Concat(m_PkI.PackageFullName, ".log"), False, log)
                Dim sFilesListOut As String = String.Join(Environment.NewLine, sFilesList)
                sw.Write(sFilesListOut)
                sw.Close()
            End If
        End If
               
        Dim nFileInfo As New System.IO.FileInfo(m_PkI.PackageFullName)

        lblLastAction.Text = "Extraction from file :" & Environment.NewLine
        lblLastAction.Text &= nFileInfo.Name & Environment.NewLine

        ' Success requires no interruption, a count other than -1, and a count equal to the number
        ' of checked IDs. For example, 5 checked and 4 extracted reports errors.
        If bInterrupted OrElse NumFilesExtracted = -1 OrElse m_PkI.Files Is Nothing OrElse (aFilesIDs Is Nothing AndAlso NumFilesExtracted <> m_PkI.Files.GetLength(0)) _
            OrElse (Not aFilesIDs Is Nothing AndAlso (NumFilesExtracted <> aFilesIDs.GetLength(0))) Then
            lblLastAction.Text &= "Some errors has been found."
            If chkLogfile.Checked Then lblLastAction.Text &= "Check the log file."
        Else
            lblLastAction.Text &= "Success"
        End If
        EnableUI(True)

        m_Extractor = Nothing
        NotifyOFPMDE()

    End Sub

    ''' <summary>
    ''' Every file in m_PkI.Files is packed. A file's check state only sets its Compressed flag,
    ''' which tvw_AfterCheck keeps current.
    ''' </summary>
    Private Sub PackDir()

        ' The Compressor gets a sorted copy, so the tree nodes' Tags still index m_PkI.Files.
        Dim oPkI As modGlb.PACKAGE_INFO = m_PkI
        oPkI.SortFiles()

        m_Compressor = New Compressor(oPkI)

        EnableUI(False)
        lblLastAction.Text = ""

        Dim nDirInfo As New DirectoryInfo(m_PkI.ExtractionPath)
        ' Cuts the trailing "\Name" to get the parent folder, e.g. "C:\M\Foo" gives "C:\M". The
        ' Compressor and the log file both use this folder.
        Dim sDir As String = nDirInfo.FullName.Substring(0, nDirInfo.FullName.LastIndexOf(String.Concat(Path.DirectorySeparatorChar, nDirInfo.Name)))

        Dim sFilesList() As String
        Dim NumFilesCompressed As Integer = m_Compressor.CompressFolder(sDir, sFilesList)

        If chkLogfile.Checked Then
            Dim log As System.Text.Encoding = System.Text.Encoding.Default
            If Not sFilesList Is Nothing Then

                Dim sw As StreamWriter
                sw = New StreamWriter(String.Concat(sDir, "\", m_PkI.Name, ".log"), False, log)

                Dim sFilesListOut As String = String.Join(Environment.NewLine, sFilesList)
                sw.Write(sFilesListOut)

                sw.Close()
            End If
        End If

        lblLastAction.Text = "Mission packaging :" & Environment.NewLine
        lblLastAction.Text &= nDirInfo.Name & Environment.NewLine

        ' Success needs at least one file, and every entry of m_PkI.Files must have been
        ' compressed or stored. With 10 files and 9 reported, it shows errors.
        If NumFilesCompressed < 1 OrElse m_PkI.Files Is Nothing OrElse NumFilesCompressed <> m_PkI.Files.GetLength(0) Then
            lblLastAction.Text &= "Some errors has been found."
            If chkLogfile.Checked Then lblLastAction.Text &= "Check the log file."
        Else
            lblLastAction.Text &= "Success"
        End If
        EnableUI(True)

        m_Compressor = Nothing
        NotifyOFPMDE()

    End Sub

    ''' <summary>
    ''' Children are set before their parent, and each change raises AfterCheck. A folder or the root
    ''' is left as it is when a node below it keeps the other state (a file answered No), so its
    ''' AfterCheck does not set that file again. Returns whether every node took the state.
    ''' </summary>
    Private Function AllNodesChecked(ByVal bCheckedState As Boolean, Optional ByVal parentNodes As TreeNodeCollection = Nothing) As Boolean

        If parentNodes Is Nothing Then
            parentNodes = tvw.Nodes
        End If

        ' Starts as True and becomes False once any node refuses the state. An empty collection
        ' returns True at once.
        AllNodesChecked = True
        If parentNodes.Count = 0 Then Exit Function

        For Each nNode As TreeNode In parentNodes
            ' The recursive call runs first, so a folder is changed only after all of its children
            ' accepted the state.
            If nNode.Nodes.Count > 0 AndAlso Not AllNodesChecked(bCheckedState, nNode.Nodes) Then
                AllNodesChecked = False
            Else
                nNode.Checked = bCheckedState
                If nNode.Checked <> bCheckedState Then AllNodesChecked = False
            End If
        Next

    End Function

    ''' <summary>
    ''' DoEvents lets the window repaint the wait cursor and the disabled buttons before a possibly
    ''' slow read of the package header.
    ''' </summary>
    Private Function GetPackageFiles() As Boolean

        System.Windows.Forms.Application.DoEvents()

        m_Extractor = New Extractor(m_sPBOFileFullName)

        Dim sFilesList() As String = Nothing
        ' Fills m_PkI, including Files and ExtractionPath. It returns False when the package
        ' cannot be listed.
        Dim bResult As Boolean = m_Extractor.GetPackageInfo(m_PkI, sFilesList)

        If bResult Then

            Dim nDirInfo As New DirectoryInfo(m_PkI.ExtractionPath)

            tvw.BeginUpdate()
            tvw.Nodes.Clear()

            ' All files hang flat under one root named after ExtractionPath's last folder.
            ' PackedFullName keeps any subfolder part in the node text.
            Dim nRootNode As TreeNode = tvw.Nodes.Add(nDirInfo.Name)
            nRootNode.Checked = True
            Dim nNode As TreeNode

            Dim nPkF As modGlb.PACKED_FILE_INFO
            Dim i As Integer
            For i = 0 To m_PkI.Files.GetUpperBound(0)
                nPkF = m_PkI.Files(i)
                nNode = nRootNode.Nodes.Add(nPkF.PackedFullName)
                ' The Tag is the index into m_PkI.Files, so turning on sorting below reorders the
                ' display without breaking the link to the file entry.
                nNode.Tag = i
                nNode.Checked = True
            Next i

            tvw.CollapseAll()
            tvw.Sorted = True
            nRootNode.Expand()

            tvw.EndUpdate()

            btnAction.Text = "Extract checked"
            EnableUI(True)
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Walks the folder depth first, adding subfolders (in brackets) before the folder's own files.
    ''' Each file grows m_PkI.Files by one entry, so the array order is the walk order.
    ''' </summary>
    Private Sub GetDirectoryContent(ByVal di As System.IO.DirectoryInfo, ByVal parentNode As TreeNode)

        System.Windows.Forms.Application.DoEvents()

        If parentNode Is Nothing Then _
            parentNode = tvw.Nodes.Add(di.Name)
        parentNode.ForeColor = Color.Indigo

        Dim bAnyDirOrFileMarkedForCompression As Boolean
        Dim bCompressFlag As Boolean
        Dim diFolder As System.IO.DirectoryInfo
        Dim fiFile As System.IO.FileInfo
        Dim nFolderNode, nFileNode As TreeNode

        For Each diFolder In di.GetDirectories
            nFolderNode = parentNode.Nodes.Add(String.Concat("[", diFolder.Name, "]"))
            GetDirectoryContent(diFolder, nFolderNode)
        Next

        For Each fiFile In di.GetFiles

            If m_PkI.Files Is Nothing Then
                ReDim m_PkI.Files(0)
            Else
                ' Grows the array by one each time, e.g. length 3 becomes indexes 0..3, and the
                ' new last slot is filled below.
                ReDim Preserve m_PkI.Files(m_PkI.Files.GetLength(0))
            End If

            nFileNode = parentNode.Nodes.Add(fiFile.Name)
            nFileNode.Tag = m_PkI.Files.GetUpperBound(0)

            ' Files already in a compressed format start unchecked, which means not compressed.
            bCompressFlag = IsSuitableForCompression(fiFile.Name)
            If Not bCompressFlag Then bAnyDirOrFileMarkedForCompression = True
            nFileNode.Checked = bCompressFlag

            ' Stored relative to the mission folder, e.g. "C:\M\Foo\sub\a.sqs" with path
            ' "C:\M\Foo" gives "sub\a.sqs", with "\" on every platform as packages hold it.
            m_PkI.Files(m_PkI.Files.GetUpperBound(0)).PackedFullName = fiFile.FullName.Replace(m_PkI.ExtractionPath & Path.DirectorySeparatorChar, String.Empty).Replace(Path.DirectorySeparatorChar, "\"c)
            m_PkI.Files(m_PkI.Files.GetUpperBound(0)).Name = fiFile.Name
            m_PkI.Files(m_PkI.Files.GetUpperBound(0)).Compressed = bCompressFlag
            m_PkI.Files(m_PkI.Files.GetUpperBound(0)).FileTimeStamp = modGlb.DateTimeToUnixTimeStamp(fiFile.LastWriteTime, True)

        Next

        ' The flag is set by a file that is not suitable, so a folder starts checked only when all
        ' of its own files start checked. Its subfolders do not affect this.
        If Not bAnyDirOrFileMarkedForCompression Then
            parentNode.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Clears the result first, so an empty tree or a tree with no checked files gives Nothing.
    ''' </summary>
    Private Sub GetFilesIDs(ByRef filesIDs() As Integer)

        filesIDs = Nothing
        If tvw.Nodes.Count = 0 Then Exit Sub

        GetCheckedFiles(filesIDs)

    End Sub

    ''' <summary>
    ''' Appends to whatever filesIDs already holds, so recursive calls share one growing array. Each
    ''' node's descendants are collected before the node itself.
    ''' </summary>
    Private Sub GetCheckedFiles(ByRef filesIDs() As Integer, Optional ByVal parentNodes As TreeNodeCollection = Nothing)

        Dim c As Integer

        If filesIDs Is Nothing Then
            c = -1
        Else
            c = filesIDs.GetUpperBound(0)
        End If

        If parentNodes Is Nothing Then
            parentNodes = tvw.Nodes
        End If

        For Each nNode As TreeNode In parentNodes
            If nNode.Nodes.Count > 0 Then _
                GetCheckedFiles(filesIDs, nNode.Nodes())
            If Not nNode.Tag Is Nothing AndAlso nNode.Checked Then
                c += 1
                ReDim Preserve filesIDs(c)
                filesIDs(c) = CInt(nNode.Tag)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Decides by extension only, compared in upper case without the dot: "intro.ogg" gives "OGG",
    ''' which returns False with a message, and a file with no extension returns True. msg is set
    ''' only when False is returned.
    ''' </summary>
    Private Function IsSuitableForCompression(ByVal fileName As String, _
    Optional ByRef msg As String = "") As Boolean

        ' A Nothing name returns the function's default value, False.
        If fileName Is Nothing Then Return IsSuitableForCompression

        Dim fi As New System.IO.FileInfo(fileName)
        Dim sFileExtension As String = fi.Extension.ToUpper.Replace(".", String.Empty)

        Select Case sFileExtension
            Case "JPG", "BMP", "GIF", "PAA", "PAC" _
                , "WAV", "MP3", "OGG" _
                , "ZIP", "RAR", "CAB", "EXE"

                msg = "This file format basically uses more efficient compression method then the OFP engine does." & Environment.NewLine
                msg &= "To pack this file with OFP compression will probably have opposite effect" & Environment.NewLine
                msg &= "that means the final compressed data will be of bigger size then the original." & Environment.NewLine & Environment.NewLine
                msg &= "Do you still want to mark this file for OFP compression ?"
                Return False

            Case "PBO"
                msg = "This is already PBO package. It would be useless to pack it again." & Environment.NewLine
                msg &= "If this package doesn't use compression unpack it and then pack it again using compression." & Environment.NewLine & Environment.NewLine
                msg &= "Do you still want to mark this file for OFP compression ?"
                Return False
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Clearing m_PkI empties Files, so GetDirectoryContent starts its array again at index 0.
    ''' </summary>
    Private Sub ResetVars()

        m_Extractor = Nothing
        m_bInterruptAction = False
        m_sPBOFileFullName = Nothing
        m_PkI = Nothing
        m_sMissionDir = Nothing
        m_Action = ACTION_TYPES.NO_ACTION

    End Sub

    ''' <summary>
    ''' Does nothing unless an owner handle was received in WndProc. If that window no longer
    ''' exists, the handle is dropped so later calls skip it.
    ''' </summary>
    Private Sub NotifyOFPMDE()

        Dim oEnc As System.Text.Encoding = System.Text.Encoding.Default

        If Not goHwndOwner.Equals(IntPtr.Zero) AndAlso WindowExistsAPI(goHwndOwner) Then

            If m_Action = ACTION_TYPES.EXTRACTION Then

                Dim nFileInfo As New System.IO.FileInfo(m_PkI.PackageFullName)
                Dim arBytes() As Byte = oEnc.GetBytes(nFileInfo.DirectoryName.ToCharArray)
                Dim i As Integer

                ' The length goes first so the receiver can size its buffer. Each byte is then
                ' sent with its index, and END closes the transfer.
                SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.BEGIN, 3, arBytes.GetLength(0))

                For i = 0 To arBytes.GetUpperBound(0)
                    SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.SEND_FILE_OR_DIR, i, arBytes(i))
                Next

                SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.END, 3, 1)

            ElseIf m_Action = ACTION_TYPES.PACKAGING Then

                Dim nDirInfo As New DirectoryInfo(m_PkI.ExtractionPath)
                ' Cuts at the folder's name but keeps the separator, e.g. "C:\M\Foo" gives
                ' "C:\M\".
                Dim sDir As String = nDirInfo.FullName.Substring(0, nDirInfo.FullName.LastIndexOf(nDirInfo.Name))
                Dim arBytes() As Byte = oEnc.GetBytes(sDir.ToCharArray)
                Dim i As Integer

                SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.BEGIN, 3, arBytes.GetLength(0))

                For i = 0 To arBytes.GetUpperBound(0)
                    SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.SEND_FILE_OR_DIR, i, arBytes(i))
                Next

                SendMessageIntercomm(goHwndOwner, OFPMDE_INTERCOMM_MSGS.END, 3, 1)
            End If

        Else
            goHwndOwner = IntPtr.Zero

        End If

    End Sub

#End Region

#Region " EVENTS "

    Private Sub btnSelPBO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelPBO.Click

        OFDlg.Title = "Select an OFP package file"
        If OFDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim fi As New System.IO.FileInfo(OFDlg.FileName)
            ' The comparison is made in upper case, so ".pbo" and ".PBO" are both accepted.
            If fi.Extension.ToUpper.CompareTo(".PBO") <> 0 Then
                MsgBox("It is not a *.PBO file. Try it again.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            SelPBO(OFDlg.FileName)
        End If

    End Sub

    Private Sub btnSelDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelDir.Click

        OFDlg.Title = "Select an OFP package file"
        FBDlg.ShowNewFolderButton = False

        If FBDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim di As New System.IO.DirectoryInfo(FBDlg.SelectedPath)
            ' Only files directly in the chosen folder count. A folder that holds only subfolders
            ' is refused.
            If di.GetFiles.GetLength(0) = 0 Then
                MsgBox("Selected folder contains no file. There's nothing to pack up.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            SelDir(di.FullName)
        End If

    End Sub

    Private Sub btnAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAction.Click

        Select Case m_Action
            Case ACTION_TYPES.EXTRACTION
                ExtractFiles()

            Case ACTION_TYPES.PACKAGING
                PackDir()

        End Select

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
        System.Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' The running job sees the flag at its next step event, which returns it through bInterrupt.
    ''' </summary>
    Private Sub btnInterrupt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInterrupt.Click

        m_bInterruptAction = True
        EnableUI(True)

    End Sub

    ''' <summary>
    ''' Keeps the root, folder and file checks consistent, and in packaging mode mirrors each file's
    ''' check into its Compressed flag. Checks set by the handler raise AfterCheck again, so the
    ''' static flag marks those nested calls and stops them from cascading or prompting again.
    ''' </summary>
    Private Sub tvw_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvw.AfterCheck

        Static m_bAfterCheck As Boolean

        If m_bLoading Then Exit Sub

        If e.Node.Parent Is Nothing Then
            'Mission folder has been (un)checked by user
            'all child nodes have to be (un)checked too
            If Not m_bAfterCheck Then
                m_bAfterCheck = True
                AllNodesChecked(e.Node.Checked, Nothing)
                m_bAfterCheck = False
            End If
        ElseIf Not m_bAfterCheck AndAlso Not e.Node.Checked Then
            'One of the child nodes has been unchecked
            'so the mission folder has to be unchecked too
            m_bAfterCheck = True
            ' The root's own AfterCheck runs with the flag set, so it does not uncheck every node.
            tvw.Nodes(0).Checked = False
            m_bAfterCheck = False
        End If

        If m_Action = ACTION_TYPES.PACKAGING Then

            ' Only folders and the root lack a Tag. A folder sets just its direct children,
            ' because their nested events run with the flag set and do not spread further.
            If e.Node.Tag Is Nothing Then
                'A directory node has been (un)checked by user
                'all child nodes have to be (un)checked too
                If Not e.Node.Parent Is Nothing AndAlso Not m_bAfterCheck Then
                    m_bAfterCheck = True
                    Dim nNode As TreeNode
                    For Each nNode In e.Node.Nodes
                        nNode.Checked = e.Node.Checked
                    Next
                    m_bAfterCheck = False
                End If

            Else

                If Not m_bAfterCheck Then

                    Dim sMessage As String
                    If e.Node.Checked AndAlso m_PkI.Files(CInt(e.Node.Tag)).Name IsNot Nothing Then

                        If Not IsSuitableForCompression(m_PkI.Files(CInt(e.Node.Tag)).Name, sMessage) Then

                            If MsgBox(sMessage, _
                             MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then

                                e.Node.Checked = False

                            End If

                        End If
                    End If

                End If

                ' Runs for nested events too, so files checked through the root or a folder still
                ' update their Compressed flag.
                m_PkI.Files(CInt(e.Node.Tag)).Compressed = e.Node.Checked
            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps the job's progress onto the bar, which needs iStepsSum within 0..iStepsCount. DoEvents
    ''' keeps the form responsive so the Interrupt button can be clicked mid job.
    ''' </summary>
    Private Sub m_Extractor_ExtractionStep1(ByVal iStepsCount As Integer, _
    ByVal iStepsSum As Integer, ByVal sStepMessage As String, ByRef bInterrupt As Boolean) _
    Handles m_Extractor.ExtractionStep
        lblProgress.Text = sStepMessage
        PB.Minimum = 0
        PB.Maximum = iStepsCount
        PB.Value = iStepsSum
        PB.Update()
        bInterrupt = m_bInterruptAction
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub m_Compressor_CompressionStep(ByVal iStepsCount As Integer, _
    ByVal iStepsSum As Integer, ByVal sStepMessage As String, ByRef bInterrupt As Boolean) _
    Handles m_Compressor.CompressionStep
        lblProgress.Text = sStepMessage
        PB.Minimum = 0
        PB.Maximum = iStepsCount
        PB.Value = iStepsSum
        PB.Update()
        System.Windows.Forms.Application.DoEvents()
        bInterrupt = m_bInterruptAction
    End Sub

    ''' <summary>
    ''' Check All and Uncheck All appear only when the tree has nodes.
    ''' </summary>
    Private Sub mnuc_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuc.Popup

        Dim bEnable As Boolean

        If tvw.Nodes.Count > 0 Then bEnable = True

        mnucCheckAll.Visible = bEnable
        mnucUncheckAll.Visible = bEnable

    End Sub

    Private Sub mnucCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnucCheckAll.Click

        AllNodesChecked(True, Nothing)

    End Sub

    Private Sub mnucUncheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnucUncheckAll.Click

        AllNodesChecked(False, Nothing)

    End Sub

    ''' <summary>
    ''' The base handler runs first. Custom messages then mirror the byte protocol of NotifyOFPMDE,
    ''' and each accepted message returns 1 as its answer.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)

        Select Case m.Msg
            Case 32767

                Select Case m.WParam.ToInt32
                    Case OFPMDE_INTERCOMM_TYPES.SEND_HANDLE
                        goHwndOwner = m.LParam
                        m.Result = New IntPtr(1)

                    Case OFPMDE_INTERCOMM_TYPES.FILE_SEND, OFPMDE_INTERCOMM_TYPES.DIR_SEND
                        Dim nLength As Integer = m.LParam.ToInt32
                        If nLength >= 0 Then
                            ' A length of 0 gives an empty array, which the finish message decodes
                            ' as an empty path that SelPBO and SelDir ignore.
                            ReDim m_nFileOrDirFullNameBytes(nLength - 1)
                            m.Result = New IntPtr(1)
                        End If

                End Select

            Case 32765
                Dim nIndex As Integer = m.WParam.ToInt32
                Dim nValue As Integer = m.LParam.ToInt32
                ' Out-of-range indexes and values outside 0..255 are left unanswered instead of
                ' being stored.
                If m_nFileOrDirFullNameBytes IsNot Nothing AndAlso nIndex >= 0 _
                    AndAlso nIndex <= m_nFileOrDirFullNameBytes.GetUpperBound(0) _
                    AndAlso nValue >= Byte.MinValue AndAlso nValue <= Byte.MaxValue Then
                    m_nFileOrDirFullNameBytes(nIndex) = CByte(nValue)
                    m.Result = New IntPtr(1)
                End If

            Case 32766

                If m_nFileOrDirFullNameBytes Is Nothing Then Exit Select

                Select Case m.WParam.ToInt32
                    Case OFPMDE_INTERCOMM_TYPES.FILE_SEND
                        ' The bytes are decoded with the same default encoding NotifyOFPMDE uses,
                        ' and the window is restored and brought to the front.
                        SelPBO(New String(System.Text.Encoding.Default.GetChars(m_nFileOrDirFullNameBytes)))
                        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
                        SetForegroundWindow(Me.Handle)
                        m.Result = New IntPtr(1)

                    Case OFPMDE_INTERCOMM_TYPES.DIR_SEND
                        SelDir(New String(System.Text.Encoding.Default.GetChars(m_nFileOrDirFullNameBytes)))
                        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
                        SetForegroundWindow(Me.Handle)
                        m.Result = New IntPtr(1)
                End Select

        End Select

    End Sub

#End Region

End Class
