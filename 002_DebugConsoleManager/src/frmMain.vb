' A Windows Forms window that lets the user pick a folder, then check, install or uninstall
' through DCInstaller and list the outcome in lbState. Typing or browsing a path raises
' TextChanged, and EnableControls then stores the path in m_sMissDir with a trailing backslash. It
' enables the three action buttons only when that folder exists. Each action button builds a
' DCInstaller for m_sMissDir and shows a progress line. It then pumps messages and lists each
' per-file error and a final verdict. Every caption comes from arrays indexed by gnLang.
Option Strict On
Option Explicit On

Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' These must follow InitializeComponent, because they set properties on controls that it
        ' creates.
        LoadStrings()
        LoadToolTips()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    'Load strings to form controls
    Private Sub LoadStrings()
        ' gnLang must be a valid index into every localized string array, or construction throws.
        Me.Text = THIS_APP(gnLang)
        Me.lblChooseMiss.Text = LBL_CHOOSE_MISS(gnLang)
        Me.btnCheck.Text = BTN_CHECK(gnLang)
        Me.btnInstall.Text = BTN_INSTALL(gnLang)
        Me.btnUninstall.Text = BTN_UNINSTALL(gnLang)
        Me.btnClose.Text = BTN_CLOSE(gnLang)
        Me.lblState.Text = LBL_STATE(gnLang)
        Me.FBDlg.Description = LBL_CHOOSE_MISS(gnLang)
    End Sub

    'Tool tips
    Private m_TTT As ToolTip
    Private Sub LoadToolTips()
        m_TTT = New ToolTip
        ' The tip stays up ten seconds and appears after half a second. ReshowDelay 0 shows the
        ' next control's tip at once. ShowAlways shows tips even when the form is inactive.
        m_TTT.AutoPopDelay = 10000
        m_TTT.InitialDelay = 500
        m_TTT.ReshowDelay = 0
        m_TTT.ShowAlways = True

        m_TTT.SetToolTip(Me.btnCheck, TTT_BTN_CHECK(gnLang))
        m_TTT.SetToolTip(Me.btnInstall, TTT_BTN_INSTALL(gnLang))
        m_TTT.SetToolTip(Me.btnUninstall, TTT_BTN_UNINSTALL(gnLang))
        m_TTT.SetToolTip(Me.btnClose, TTT_BTN_CLOSE(gnLang))
        m_TTT.SetToolTip(Me.lbState, TTT_LB_STATE(gnLang))
    End Sub


    'Enable/disable according to miss_base existence
    Private m_sMissDir As String
    ''' <summary>
    ''' The implicit return value starts False and becomes True only when the directory exists. An
    ''' empty box never reaches Substring, because Exists("") is False. For example, "C:\Games\X"
    ''' becomes "C:\Games\X\", so file names can be appended directly. On an invalid path m_sMissDir
    ''' keeps its old value, but the buttons that read it are disabled.
    ''' </summary>
    Private Function EnableControls() As Boolean

        If IO.Directory.Exists(tbMissPath.Text) Then
            m_sMissDir = tbMissPath.Text
            If m_sMissDir.Substring(m_sMissDir.Length - 1).CompareTo("\") <> 0 Then
                m_sMissDir += "\"
            End If
            EnableControls = True
        End If

        Me.btnCheck.Enabled = EnableControls
        Me.btnInstall.Enabled = EnableControls
        Me.btnUninstall.Enabled = EnableControls

    End Function


#Region "Events"

    'Browse button
    Private Sub btnChooseMiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseMiss.Click
        ' Setting Text raises TextChanged, which runs EnableControls, so no direct call is needed
        ' here.
        If Me.FBDlg.ShowDialog() = DialogResult.OK Then
            tbMissPath.Text = Me.FBDlg.SelectedPath
        End If
    End Sub


    'Miss path change - Enable/disable according to miss_base existence
    Private Sub tbMissPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMissPath.TextChanged
        EnableControls()
    End Sub


    'Check button
    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click

        ' DirectoryInfo is used only for the folder's Name in messages; "C:\A\B\" gives "B".
        Dim a_DirInfo As New IO.DirectoryInfo(m_sMissDir)
        Dim a_DCInst As New DCInstaller(m_sMissDir)

        Me.lbState.BeginUpdate()

        'Advise user
        Me.lbState.Items.Clear()
        Me.lbState.Items.Add(String.Format(ST_CHECKING(gnLang), a_DirInfo.Name))
        Me.lbState.EndUpdate()
        ' EndUpdate and DoEvents let the "checking" line paint before the check blocks the UI
        ' thread.
        Application.DoEvents()

        'Check and display result
        Me.lbState.BeginUpdate()
        Dim a_DefErr As DCInstaller.FileError
        Dim a_DefsState() As DCInstaller.FileError
        ' a_DefsState goes in unset and is read only on failure. Each FileError becomes a message,
        ' with an empty third argument because a check has no result text.
        If a_DCInst.CheckDCInstalled(a_DefsState) Then
            Me.lbState.Items.Add(String.Format(ST_CHECK_OK(gnLang), a_DirInfo.Name))
            Me.lbState.Items.Add(ST_DC_INSTALLED_OK(gnLang))
        Else
            For Each a_DefErr In a_DefsState
                Me.lbState.Items.Add(a_DCInst.GetErrorMsgByResult(a_DefErr.Error, a_DefErr.FileName, ""))
            Next
            Me.lbState.Items.Add(ST_DC_INSTALLED_NOT_OK(gnLang))
        End If
        ' Selecting the last item scrolls the list so the verdict is visible.
        Me.lbState.SelectedIndex = Me.lbState.Items.Count - 1
        Me.lbState.EndUpdate()

    End Sub


    'Install button
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        'Backup files
        If IO.File.Exists(m_sMissDir + DefsFiles(0)) Then IO.File.Copy(m_sMissDir + DefsFiles(0), m_sMissDir + DefsFiles(0) + ".dc_inst.bak", True)
        ' Both files are copied before installing. Each copy overwrites any earlier .dc_inst.bak,
        ' and a missing file is skipped.
        If IO.File.Exists(m_sMissDir + DefsFiles(1)) Then IO.File.Copy(m_sMissDir + DefsFiles(1), m_sMissDir + DefsFiles(1) + ".dc_inst.bak", True)

        Dim a_DirInfo As New IO.DirectoryInfo(m_sMissDir)
        Dim a_DCInst As New DCInstaller(m_sMissDir)

        Me.lbState.BeginUpdate()

        'Advise user
        Me.lbState.Items.Clear()
        Me.lbState.Items.Add(String.Format(ST_DC_INSTALLING(gnLang), a_DirInfo.Name))
        Me.lbState.EndUpdate()
        Application.DoEvents()

        Dim a_DefErr As DCInstaller.FileError
        Dim a_DefsState() As DCInstaller.FileError

        Me.lbState.BeginUpdate()
        ' Entries are listed even on success, ahead of the OK line. Both branches accept
        ' a_DefsState being Nothing.
        If a_DCInst.InstallDC(a_DefsState) Then

            If Not a_DefsState Is Nothing Then
                For Each a_DefErr In a_DefsState
                    Me.lbState.Items.Add(a_DCInst.GetErrorMsgByResult(a_DefErr.Error, a_DefErr.FileName, a_DefErr.Result))
                Next
            End If

            Me.lbState.Items.Add(ST_DC_INSTALL_OK(gnLang))

        Else

            If Not a_DefsState Is Nothing Then
                For Each a_DefErr In a_DefsState
                    Me.lbState.Items.Add(a_DCInst.GetErrorMsgByResult(a_DefErr.Error, a_DefErr.FileName, a_DefErr.Result))
                Next
            End If

            Me.lbState.Items.Add(ST_DC_INSTALL_NOT_OK(gnLang))

        End If

        Me.lbState.SelectedIndex = Me.lbState.Items.Count - 1
        ' The readme path is relative, so it resolves against the process's current directory. The
        ' copy overwrites any readme already in the folder.
        If IO.File.Exists("Data/DebugConsole/DC_ReadMe.txt") Then
            IO.File.Copy("Data\DebugConsole\DC_ReadMe.txt", m_sMissDir + "DC_ReadMe.txt", True)
            Me.lbState.Items.Add(ST_CHECK_README(gnLang))
            Me.lbState.SelectedIndex = Me.lbState.Items.Count - 1
            Application.DoEvents()
            ' The code briefly selects the readme line and pumps messages so it is shown, then
            ' moves the selection back to the verdict line just above it.
            Me.lbState.SelectedIndex = Me.lbState.Items.Count - 2
        End If
        Me.lbState.EndUpdate()

    End Sub


    'Uninstall button
    Private Sub btnUninstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUninstall.Click
        'Backup files
        If IO.File.Exists(m_sMissDir + DefsFiles(0)) Then IO.File.Copy(m_sMissDir + DefsFiles(0), m_sMissDir + DefsFiles(0) + ".dc_uninst.bak", True)
        ' The .dc_uninst.bak suffix keeps these copies from overwriting the install backups.
        If IO.File.Exists(m_sMissDir + DefsFiles(1)) Then IO.File.Copy(m_sMissDir + DefsFiles(1), m_sMissDir + DefsFiles(1) + ".dc_uninst.bak", True)

        Dim a_DirInfo As New IO.DirectoryInfo(m_sMissDir)
        Dim a_DCInst As New DCInstaller(m_sMissDir)

        Me.lbState.BeginUpdate()

        'Advise user
        Me.lbState.Items.Clear()
        Me.lbState.Items.Add(String.Format(ST_UNINSTALLING(gnLang), a_DirInfo.Name))
        Me.lbState.EndUpdate()
        Application.DoEvents()

        Dim a_DefErr As DCInstaller.FileError
        Dim a_DefsState() As DCInstaller.FileError

        Me.lbState.BeginUpdate()
        If a_DCInst.UninstallDC(a_DefsState) Then

            Me.lbState.Items.Add(ST_DC_UNINSTALL_OK(gnLang))

        Else

            If Not a_DefsState Is Nothing Then
                For Each a_DefErr In a_DefsState
                    ' On failure, only each entry's FileName is used, formatted as a file to
                    ' remove by hand.
                    Me.lbState.Items.Add(String.Format(ST_DC_UNINSTALL_MANUALLY(gnLang), a_DefErr.FileName))
                Next
            End If

            Me.lbState.Items.Add(ST_DC_UNINSTALL_NOT_OK(gnLang))

        End If

        Me.lbState.SelectedIndex = Me.lbState.Items.Count - 1
        ' The readme is deleted whether or not uninstall succeeded.
        If IO.File.Exists(m_sMissDir + "DC_ReadMe.txt") Then IO.File.Delete(m_sMissDir + "DC_ReadMe.txt")
        Me.lbState.EndUpdate()

    End Sub

    'Close button
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lbState_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbState.MouseMove
    End Sub
#End Region

End Class
