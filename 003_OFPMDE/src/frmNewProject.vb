' A two-page dialog that collects a destination folder, an island extension and a mission name,
' then creates a project folder holding the checked items. Panel1 holds the inputs. Every input
' change runs EnableContinue, which validates the inputs, rebuilds NewProjectPath and fills the
' confirmation labels on Panel2. Continue shows Panel2 only if validation still passes. Create
' calls CreateProjectDirectory and, on success, closes with DialogResult.OK so the caller can read
' NewProjectPath. The folder picker calls shell32 directly through P/Invoke.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class frmNewProject

#Region " API Declarations "

    ''' <summary>
    ''' Returns a PIDL that the caller must free with Marshal.FreeCoTaskMem, or IntPtr.Zero when the
    ''' user cancels.
    ''' </summary>
    Private Declare Function SHBrowseForFolder _
    Lib "shell32.dll" (ByRef lpbi As BROWSEINFO) As IntPtr
    ''' <summary>
    ''' Writes the path into the string passed in, so the caller must preallocate that string with
    ''' enough characters first.
    ''' </summary>
    Private Declare Function SHGetPathFromIDList _
    Lib "shell32.dll" (ByVal pidl As IntPtr, _
    ByVal pszPath As String) As Boolean

#End Region

#Region " API Structure "

''' <summary>
''' The field order and sizes are passed straight to the shell, so reordering them corrupts the
''' call.
''' </summary>
Private Structure BROWSEINFO
    Public hwndOwner As IntPtr
    Public pidlRoot As Integer
    Public pszDisplayName As String
    Public lpszTitle As String
    Public ulFlags As Integer
    Public lpfn As IntPtr
    Public lParam As IntPtr
    Public iImage As Integer
End Structure

#End Region

#Region " API Constants "

    Private Const BIF_NEWDIALOGSTYLE As Integer = &H40
    Private Const BIF_NONEWFOLDERBUTTON As Integer = &H200

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' LoadStrings must run before the dialog is shown, because it creates the tooltip that
        ' EnableContinue uses. Bringing Panel1 forward opens the dialog on the input page.
        Owner = MDIFrame
        LoadStrings()
        Panel1.BringToFront()
    End Sub

#End Region

#Region " Variables "
    ''' <summary>
    ''' Set by EnableContinue whenever the inputs validate. It is read by CreateProjectDirectory and
    ''' by the caller after an OK result.
    ''' </summary>
    Public NewProjectPath As String
#End Region

#Region " Private Variables "

    ' Tool tip
    Dim m_TTT As ToolTip

#End Region

#Region " Private Methods "

    Private Sub LoadStrings()
        m_TTT = New ToolTip
        m_TTT.AutoPopDelay = 10000
        m_TTT.InitialDelay = 500
        m_TTT.ReshowDelay = 0
        m_TTT.ShowAlways = True
        Text = GetRsc("FRM_NEWPROJ")

        lblDestination.Text = GetRsc("FRM_NEWPROJ_LBL_DESTINATION")
        lblIsland.Text = GetRsc("FRM_NEWPROJ_LBL_ISLAND")
        chName.Text = GetRsc("FRM_NEWPROJ_COLUMNHEADER_ISLAND_NAME")
        chIslandExt.Text = GetRsc("FRM_NEWPROJ_COLUMNHEADER_ISLAND_EXT")
        ' Formatting with an empty argument fills the message placeholder with nothing until real
        ' values are known.
        lblIslandNote.Text = FormatMsg(GetRsc("FRM_NEWPROJ_LBL_ISLAND_NOTE"), "")
        lblMissionName.Text = GetRsc("FRM_NEWPROJ_LBL_MISSION_NAME")
        btnContinue.Text = GetRsc("FRM_NEWPROJ_BTN_CONTINUE")
        btnClose.Text = GetRsc("FRM_NEWPROJ_BTN_CLOSE")
        ' These confirmation labels start with unformatted text; EnableContinue replaces it with
        ' the entered values.
        lblMissionName1.Text = GetRsc("FRM_NEWPROJ_LBL_CONFIRM_MISSION_NAME")
        lblIsland1.Text = GetRsc("FRM_NEWPROJ_LBL_CONFIRM_ISLAND")
        lblDestination1.Text = GetRsc("FRM_NEWPROJ_LBL_CONFIRM_DESTINATION")
        lblProjItems.Text = GetRsc("FRM_NEWPROJ_LBL_PROJECT_ITEMS")
        lblConfirmNote.Text = FormatMsg(GetRsc("FRM_NEWPROJ_LBL_CONFIRM_NOTE"), "")
        btnCreate.Text = GetRsc("FRM_NEWPROJ_BTN_CREATE")
        btnBack.Text = GetRsc("FRM_NEWPROJ_BTN_BACK")
        btnClose1.Text = GetRsc("FRM_NEWPROJ_BTN_CLOSE")
    End Sub

    ''' <summary>
    ''' Continue is enabled only when the folder exists and both text boxes are non-empty. Only then
    ''' are NewProjectPath and the confirmation labels refreshed.
    ''' </summary>
    Private Function EnableContinue()
        Dim EnableIt As Boolean

        EnableIt = True
        If Not Directory.Exists(tbDestination.Text) Then EnableIt = False
        If tbIslanExt.TextLength = 0 Then EnableIt = False
        If tbMissionName.TextLength = 0 Then EnableIt = False

        btnContinue.Enabled = EnableIt

        If EnableIt Then
            lblMissionName1.Text = FormatMsg(GetRsc("FRM_NEWPROJ_LBL_CONFIRM_MISSION_NAME"), tbMissionName.Text)
            lblIsland1.Text = FormatMsg(GetRsc("FRM_NEWPROJ_LBL_CONFIRM_ISLAND"), tbIslanExt.Text)

            Dim Destination As String

            Destination = tbDestination.Text
            ' The string cannot be empty here, because an empty path fails Directory.Exists. For
            ' example, "C:\Missions", "Test" and "Intro" give "C:\Missions\Test.Intro".
            If Destination.Substring(Destination.Length - 1).CompareTo("\") <> 0 Then Destination &= "\"
            Destination &= CleanString(tbMissionName.Text)
            Destination &= "."
            Destination &= CleanString(tbIslanExt.Text)
            NewProjectPath = Destination
            ' A 40-character path is shown as "..." plus its last 30 characters, 33 characters in
            ' all. The tooltip keeps the full path.
            If Destination.Length > 30 Then
                Destination = "..." & Destination.Substring(Destination.Length - 30, 30)
            End If
            lblDestination1.Text = FormatMsg(GetRsc("FRM_NEWPROJ_LBL_CONFIRM_DESTINATION"), Destination)
            m_TTT.SetToolTip(lblDestination1, NewProjectPath)
        End If

        Return EnableIt
    End Function

    ''' <summary>
    ''' Strips exactly these seven characters and keeps every other character. Removing dots leaves
    ''' the separator added in EnableContinue as the only dot. For example, "Op. Alpha!" becomes "Op
    ''' Alpha".
    ''' </summary>
    Public Function CleanString(ByVal s As String) As String
        s = s.Replace(".", String.Empty)
        s = s.Replace(",", String.Empty)
        s = s.Replace(";", String.Empty)
        s = s.Replace("#", String.Empty)
        s = s.Replace("?", String.Empty)
        s = s.Replace("!", String.Empty)
        s = s.Replace("""", String.Empty)
        Return s
    End Function

    Private Function CreateProjectDirectory() As Boolean
        ' Does the directory already exists
        If Directory.Exists(NewProjectPath) Then
            ' An existing folder is refused, so nothing in it is overwritten.
            MsgBox(FormatMsg(GetRsc("ERR_DIR_ALREADY_EXISTS"), NewProjectPath), MsgBoxStyle.OKOnly Or MsgBoxStyle.Exclamation, "OFPMDE")
            Return False
        End If

        Dim oDirInfo As DirectoryInfo
        Dim ActItem As ListViewItem
        Dim oFileInfo As FileInfo
        Dim oFileStream As FileStream
        Try
            oDirInfo = Directory.CreateDirectory(NewProjectPath)
            If Not oDirInfo.Exists Then Return False

            For Each ActItem In lvwMissItems.CheckedItems
                ' ImageIndex 0 marks a folder item. Any other index is created as a file directly
                ' in the project folder.
                If ActItem.ImageIndex = 0 Then
                    oDirInfo.CreateSubdirectory(ActItem.Text)
                Else
                    oFileInfo = New FileInfo(oDirInfo.FullName & "\" & ActItem.Text)
                    oFileStream = oFileInfo.Create()
                    ' The header type is chosen from the file extension. The text is written in
                    ' the system default encoding, followed by a newline.
                    If UI.InsertInfoHeaders.Enabled Then
                        Dim DOC_TYPE As SHEditBox.DOC_TYPES
                        Dim InfoHeader As String

                        DOC_TYPE = GetTypeFromExt(oFileInfo.Extension)
                        InfoHeader = GetFileInformationHeader(DOC_TYPE) & Environment.NewLine
                        Dim HeaderBytes As Byte() = System.Text.Encoding.Default.GetBytes(InfoHeader.ToCharArray)
                        oFileStream.Write(HeaderBytes, 0, HeaderBytes.Length)
                    End If
                    oFileStream.Close()
                    oFileInfo.Refresh()
                    oFileStream = Nothing
                    oFileInfo = Nothing
                End If
            Next
        Catch ex As Exception
            ' Any exception shows its message and returns False. Folders and files created before
            ' the failure are left in place.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OKOnly, "OFPMDE")
            Return False
        End Try

        Return True
    End Function

#End Region

#Region " Events Handlers "

    ''' <summary>
    ''' Each of the three inputs triggers the same validation.
    ''' </summary>
    Private Sub tbDestination_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDestination.TextChanged
        EnableContinue()
    End Sub

    Private Sub tbIslanExt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbIslanExt.TextChanged
        EnableContinue()
    End Sub

    Private Sub tbMissionName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMissionName.TextChanged
        EnableContinue()
    End Sub

    Private Sub btnSelDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelDir.Click
        Dim BI As BROWSEINFO

        ' Initialize the structure
        BI.hwndOwner = Me.Handle
        BI.lpszTitle = GetRsc("FRM_NEWPROJ_FBDLG_DESCRIPTION")
        ' Preallocated to 255 null characters so the shell can write the display name into it.
        BI.pszDisplayName = New String(ControlChars.NullChar, 255)
        BI.pidlRoot = 17
        ' Zero requests no optional dialog flags.
        BI.ulFlags = 0

        Dim pidl As IntPtr
        Dim strHoldString As String

        Try
            pidl = SHBrowseForFolder(BI)

            'No folder selected
            If pidl.Equals(System.IntPtr.Zero) Then Return

            ' The shell fills this buffer, and the path is cut at its first null character.
            strHoldString = New String(ControlChars.NullChar, 255)
            ' Get the path from the ID list
            If SHGetPathFromIDList(pidl, strHoldString) Then
                ' Cut at the NULL string terminator
                strHoldString = strHoldString.Substring(0, strHoldString.IndexOf(ControlChars.NullChar))
            Else
                ' An empty string fails the Directory.Exists check below, so the destination text
                ' box stays unchanged.
                strHoldString = String.Empty
            End If
            ' Zeroing the PIDL after freeing it keeps the Catch block from freeing it a second
            ' time.
            Marshal.FreeCoTaskMem(pidl)
            pidl = IntPtr.Zero

            If Not Directory.Exists(strHoldString) Then Return

        Catch ex As Exception
            ' Frees the PIDL only if an exception happened before the normal free.
            If Not pidl.Equals(System.IntPtr.Zero) Then
                Marshal.FreeCoTaskMem(pidl)
                pidl = IntPtr.Zero
            End If
            Return
        End Try

        tbDestination.Text = strHoldString
    End Sub

    Private Sub lvwIslands_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwIslands.SelectedIndexChanged
        ' Clearing the selection leaves the extension text box unchanged.
        If CType(sender, ListView).SelectedItems.Count = 0 Then Return
        Dim li As ListViewItem
        li = CType(sender, ListView).SelectedItems(0)
        ' The second column holds the extension. Setting the text box raises its TextChanged
        ' event, which revalidates.
        tbIslanExt.Text = li.SubItems(1).Text
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        ' Validates again at click time, since the folder may have disappeared after the last text
        ' change.
        If EnableContinue() Then
            Panel1.SendToBack()
            Panel2.BringToFront()
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        ' On failure the dialog stays open so the user can go back and change the inputs.
        If CreateProjectDirectory() Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Returns to the inputs with their values kept.
        Panel2.SendToBack()
        Panel1.BringToFront()
    End Sub

    Private Sub btnClose1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose1.Click
        ' Closes without setting DialogResult.OK, so the caller sees no new project.
        Close()
    End Sub

#End Region

End Class
