Imports System.Collections
Imports System.Configuration.Install
Imports Microsoft.Win32
Imports Xunit

' Drives RegistryCleaner the way installutil does, on the keys that OFPMDE's options
' (CUIProperties.CreateProgIDRegKey and AssociateFileType) write. Every key made here is removed again.
Public Class InstallerTests
    Implements IDisposable

    Private Const FlagKey As String = "SOFTWARE\OFPMDE_Install"
    Private Const FileExts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\"
    ''' <summary>
    ''' Each test gets a fresh instance of this class, so the cleaner and the saved-state table
    ''' below start empty for every test.
    ''' </summary>
    Private ReadOnly cleaner As New RegistryCleaner()
    ''' <summary>
    ''' The one saved-state dictionary passed to every Install, Commit, Rollback and Uninstall call,
    ''' as installutil passes a single dictionary through the phases.
    ''' </summary>
    Private ReadOnly state As New Hashtable()

    Public Sub New()
        ' The cleaner is given an empty InstallContext, as installutil would supply one, before
        ' any phase method runs.
        cleaner.Context = New InstallContext()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every ClassesRoot key any test may create is deleted whole; the False argument lets a
        ' key that is already gone, or was removed by the cleaner, pass without an exception.
        For Each k As String In New String() {"OfpMde.3.File", "PboMng.File", "RcTest.File", "Applications\OFPMDE.exe", _
                                              "Applications\PBOManager.exe", "Applications\RcTestEditor.exe", ".sqs", ".sqf", ".cpp", ".pbo"}
            Registry.ClassesRoot.DeleteSubKeyTree(k, False)
        Next
        For Each ext As String In New String() {".sqs", ".sqf", ".cpp", ".pbo"}
            Registry.CurrentUser.DeleteSubKeyTree(FileExts & ext, False)
        Next
        Registry.CurrentUser.DeleteSubKeyTree("Software\OFPMDE", False)
        ' The flag key is left behind by the test that runs Install and then Uninstall without
        ' Commit, so it is removed here.
        Registry.LocalMachine.DeleteSubKey(FlagKey, False)
        ' The parent keys are checked only after their children are deleted above, since before
        ' that they are never empty.
        DropEmpty(Registry.ClassesRoot, "Applications")
        DropEmpty(Registry.CurrentUser, FileExts.TrimEnd("\"c))
        DropEmpty(Registry.LocalMachine, "SOFTWARE")
    End Sub

    ' Removes the parent keys the tests made, from the deepest up, while they hold nothing.
    Private Shared Sub DropEmpty(ByVal root As RegistryKey, ByVal path As String)
        ' The loop walks up one level at a time and stops at the first key that is missing or
        ' still holds subkeys or values, so keys other programs use are kept.
        Do While path.Length > 0
            Dim key As RegistryKey = root.OpenSubKey(path)
            If key Is Nothing Then Exit Do
            Dim empty As Boolean = key.SubKeyCount = 0 AndAlso key.ValueCount = 0
            key.Close()
            If Not empty Then Exit Do
            root.DeleteSubKey(path)
            ' The last path segment is cut off:
            ' "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts" becomes
            ' "...\Explorer"; for "Applications" LastIndexOf gives -1, Math.Max makes it 0, the
            ' path becomes "" and the loop ends.
            path = path.Substring(0, Math.Max(path.LastIndexOf("\"c), 0))
        Loop
    End Sub

    Private Shared Function Exists(ByVal root As RegistryKey, ByVal name As String) As Boolean
        Dim key As RegistryKey = root.OpenSubKey(name)
        If key Is Nothing Then Return False
        key.Close()
        Return True
    End Function

    Private Shared Sub SetDefault(ByVal name As String, ByVal value As String)
        ' CreateSubKey makes each missing key along the path, so a single call builds the whole
        ' Shell\Open\Command chain before its default value is set.
        Dim key As RegistryKey = Registry.ClassesRoot.CreateSubKey(name)
        key.SetValue("", value)
        key.Close()
    End Sub

    ' The settings and registrations OFPMDE's options write.
    Private Shared Sub WriteSettingsAndProgIDs()
        ' A value is written so that the per-user settings key is not empty; the uninstall test
        ' expects the whole key removed anyway.
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\OFPMDE\Colors")
        key.SetValue("Text", 0)
        key.Close()
        SetDefault("OfpMde.3.File\Shell\Open\Command", """/opt/OFPMDE.exe"" ""%1""")
        SetDefault("Applications\OFPMDE.exe\Shell\Open\Command", """/opt/OFPMDE.exe"" ""%1""")
        SetDefault("PboMng.File\Shell\Open\Command", """/opt/PBOManager.exe"" ""%1""")
        SetDefault("Applications\PBOManager.exe\Shell\Open\Command", """/opt/PBOManager.exe"" ""%1""")
    End Sub

    ' AssociateFileType: the previous handler goes to OpenWithList (an .exe) or OpenWithProgids (a ProgID).
    Private Shared Sub Associate(ByVal ext As String, ByVal editor As String, ByVal progid As String, Optional ByVal previous As String = Nothing)
        ' The extension's default value becomes the ProgID; a previous handler ending in ".exe"
        ' goes under OpenWithList, any other name under OpenWithProgids, e.g. "RcTestEditor.exe"
        ' gives OpenWithList\RcTestEditor.exe and "RcTest.File" gives OpenWithProgids\RcTest.File.
        Dim key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ext)
        key.SetValue("", progid)
        key.CreateSubKey("OpenWithList\" & editor).Close()
        key.CreateSubKey("OpenWithProgids\" & progid).Close()
        If previous IsNot Nothing Then
            key.CreateSubKey(If(previous.EndsWith(".exe"), "OpenWithList\", "OpenWithProgids\") & previous).Close()
        End If
        key.Close()
        ' The per-user list holds notepad.exe as "a" and the editor as "b", with MRUList "ab"
        ' naming both in that order.
        key = Registry.CurrentUser.CreateSubKey(FileExts & ext & "\OpenWithList")
        key.SetValue("a", "notepad.exe")
        key.SetValue("b", editor)
        key.SetValue("MRUList", "ab")
        key.Close()
    End Sub

    <Fact>
    Public Sub InstallThenCommit_FlagKeyExistsBetweenAndIsGoneAfter()
        cleaner.Install(state)
        Assert.True(Exists(Registry.LocalMachine, FlagKey))
        cleaner.Commit(state)
        Assert.False(Exists(Registry.LocalMachine, FlagKey))
    End Sub

    <Fact>
    Public Sub InstallThenRollback_FlagKeyIsGone()
        cleaner.Install(state)
        cleaner.Rollback(state)
        Assert.False(Exists(Registry.LocalMachine, FlagKey))
    End Sub

    <Fact>
    Public Sub Uninstall_RemovesSettingsAndAssociations_HandsExtensionsOn()
        ' Four cases are set up: .sqs has a previous .exe, .cpp a previous ProgID, and .sqf and
        ' .pbo have none.
        WriteSettingsAndProgIDs()
        Registry.ClassesRoot.CreateSubKey("Applications\RcTestEditor.exe").Close()
        Registry.ClassesRoot.CreateSubKey("RcTest.File").Close()
        Associate(".sqs", "OFPMDE.exe", "OfpMde.3.File", "RcTestEditor.exe")
        Associate(".cpp", "OFPMDE.exe", "OfpMde.3.File", "RcTest.File")
        Associate(".sqf", "OFPMDE.exe", "OfpMde.3.File")
        Associate(".pbo", "PBOManager.exe", "PboMng.File")

        cleaner.Uninstall(state)

        Assert.False(Exists(Registry.CurrentUser, "Software\OFPMDE"))
        For Each k As String In New String() {"OfpMde.3.File", "PboMng.File", "Applications\OFPMDE.exe", "Applications\PBOManager.exe", ".sqf", ".pbo"}
            Assert.False(Exists(Registry.ClassesRoot, k), k)
        Next
        ' An extension with a previous handler is handed on to that handler, while .sqf and .pbo,
        ' which had none, were removed entirely above.
        Assert.Equal("RcTestEditor.exe", CStr(Registry.ClassesRoot.OpenSubKey(".sqs").GetValue("")), True)
        Assert.Equal("RcTest.File", CStr(Registry.ClassesRoot.OpenSubKey(".cpp").GetValue("")), True)
        Dim userlist As RegistryKey = Registry.CurrentUser.OpenSubKey(FileExts & ".sqs\OpenWithList")
        ' The editor's "b" entry is removed and MRUList shrinks from "ab" to "a", while notepad's
        ' entry stays.
        Assert.Null(userlist.GetValue("b"))
        Assert.Equal("a", userlist.GetValue("MRUList"))
        userlist.Close()
    End Sub

    <Fact>
    Public Sub Uninstall_WhileFlagKeyExists_RemovesNothing()
        WriteSettingsAndProgIDs()
        Associate(".sqf", "OFPMDE.exe", "OfpMde.3.File")
        ' Install creates the flag key, and while it exists Uninstall must leave settings, ProgIDs
        ' and associations as they are.
        cleaner.Install(state)

        cleaner.Uninstall(state)

        Assert.True(Exists(Registry.CurrentUser, "Software\OFPMDE"))
        Assert.True(Exists(Registry.ClassesRoot, "OfpMde.3.File"))
        Assert.Equal("OfpMde.3.File", Registry.ClassesRoot.OpenSubKey(".sqf").GetValue(""))
    End Sub

    <Fact>
    Public Sub Uninstall_LeavesExtensionAnotherProgramOwns()
        Associate(".sqs", "OFPMDE.exe", "OfpMde.3.File")
        ' The default value is overwritten, so the extension now points to another program's
        ' ProgID; the cleaner must then keep both that default and its own OpenWithList entry.
        SetDefault(".sqs", "RcTest.File")

        cleaner.Uninstall(state)

        Assert.Equal("RcTest.File", Registry.ClassesRoot.OpenSubKey(".sqs").GetValue(""))
        Assert.True(Exists(Registry.ClassesRoot, ".sqs\OpenWithList\OFPMDE.exe"))
    End Sub
End Class
