Imports System.IO
Imports System.Windows.Forms
Imports DebugConsoleManager
Imports Xunit

' Each test starts the program through modMain.Main, as "mono dcmng.exe [missionFolder]" does from the folder
' that holds Data\DebugConsole, and clicks its buttons from Application.Idle.
Public Class DebugConsoleManagerTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own random folder under the
    ''' temp path.
    ''' </summary>
    Private ReadOnly m_Miss As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        ' Relative paths such as Data\DebugConsole then resolve against the test output folder.
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.CreateDirectory(m_Miss)
        ' A minimal mission: one user line in description.ext and a stringtable with a language
        ' header and one user string, which the tests check survive install and uninstall.
        File.WriteAllText(Path.Combine(m_Miss, "mission.sqm"), "version=11;")
        File.WriteAllText(Path.Combine(m_Miss, "description.ext"), "onLoadMission = ""Test"";" & vbLf)
        File.WriteAllText(Path.Combine(m_Miss, "stringtable.csv"), "LANGUAGE, English, German, Czech, COMMENT" & vbLf & "STR_MY_HELLO, Hello, Hallo, Ahoj, greeting" & vbLf)
    End Sub

    ''' <summary>
    ''' Runs Main on its own STA thread, as Windows Forms requires; job runs on the first Idle, once
    ''' the message loop is running and MainFrame exists.
    ''' </summary>
    Private Shared Sub Run(arg As String, job As Action(Of Form))
        Dim err As Exception = Nothing
        Dim onIdle As EventHandler = Nothing
        onIdle = Sub(s, e)
                     ' Idle fires again and again, and again after Close, so the handler is
                     ' removed first to run job only once.
                     RemoveHandler Application.Idle, onIdle
                     ' An assert failing inside job would otherwise be lost on this thread; it is
                     ' kept and rethrown on the test thread after Join.
                     Try : job(modMain.MainFrame)
                     Catch ex As Exception : err = ex
                     End Try
                     ' Closing the main form ends Main's message loop, which lets the thread
                     ' finish and Join return.
                     modMain.MainFrame.Close()
                 End Sub
        Dim t As New Threading.Thread(Sub()
                                          AddHandler Application.Idle, onIdle
                                          modMain.Main(New String() {arg})
                                      End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ' A minute's limit, so a dialog left open fails the test rather than hanging it.
        Assert.True(t.Join(60000), "dcmng did not close")
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    ' Clicks a button and returns the state line the form selects: the verdict of the action.
    Private Shared Function Click(f As Form, button As String) As String
        ' Controls(name) looks only at the form's direct children, so these controls must sit on
        ' the form itself.
        CType(f.Controls(button), Button).PerformClick()
        Return CStr(CType(f.Controls("lbState"), ListBox).SelectedItem)
    End Function

    Private Function Read(name As String) As String
        Return File.ReadAllText(Path.Combine(m_Miss, name))
    End Function

    <Fact>
    Public Sub CommandLine_FileGivesItsFolder()
        ' Given a file path, the program uses the folder that holds it.
        Run(Path.Combine(m_Miss, "mission.sqm"), Sub(f)
                                                     Assert.Equal(m_Miss, f.Controls("tbMissPath").Text)
                                                     Assert.True(f.Controls("btnInstall").Enabled)
                                                 End Sub)
    End Sub

    <Fact>
    Public Sub Check_NotInstalledThenInstalled()
        Run(m_Miss, Sub(f)
                        Assert.Equal(ST_DC_INSTALLED_NOT_OK(gnLang), Click(f, "btnCheck"))
                        Click(f, "btnInstall")
                        Assert.Equal(ST_DC_INSTALLED_OK(gnLang), Click(f, "btnCheck"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Install_BacksUpCopiesAppendsMergesAndAddsReadme()
        ' The file checks run after Run returns, when the form is closed and the install is done.
        Run(m_Miss, Sub(f) Assert.Equal(ST_DC_INSTALL_OK(gnLang), Click(f, "btnInstall")))
        Assert.True(File.Exists(Path.Combine(m_Miss, "description.ext.dc_inst.bak")))
        Assert.True(File.Exists(Path.Combine(m_Miss, "stringtable.csv.dc_inst.bak")))
        Assert.Equal(10, Directory.GetFiles(Path.Combine(m_Miss, "DebugDLGScripts")).Length)
        Assert.Contains("onLoadMission", Read("description.ext"))
        Assert.Contains("class DebugConsole", Read("description.ext"))
        ' The user's row stays as it was, and the added row has a value for each header column.
        Assert.Contains("STR_MY_HELLO, Hello, Hallo, Ahoj, greeting", Read("stringtable.csv"))
        Assert.Contains("STR_DC_EXECUTE, Execute, Execute, Spustit, runs the command line", Read("stringtable.csv"))
        Assert.True(File.Exists(Path.Combine(m_Miss, "DC_ReadMe.txt")))
    End Sub

    <Fact>
    Public Sub Uninstall_RemovesWhatInstallAdded()
        Run(m_Miss, Sub(f)
                        Click(f, "btnInstall")
                        Assert.Equal(ST_DC_UNINSTALL_OK(gnLang), Click(f, "btnUninstall"))
                    End Sub)
        Assert.False(Directory.Exists(Path.Combine(m_Miss, "DebugDLGScripts")))
        Assert.False(File.Exists(Path.Combine(m_Miss, "DC_ReadMe.txt")))
        Assert.Contains("onLoadMission", Read("description.ext"))
        Assert.DoesNotContain("DebugConsole", Read("description.ext"))
        Assert.Contains("STR_MY_HELLO", Read("stringtable.csv"))
        Assert.DoesNotContain("STR_DC_", Read("stringtable.csv"))
        Assert.DoesNotContain("COMMENT, Debug Console", Read("stringtable.csv"))
        ' Uninstall saves the stringtable as it was before uninstalling, so this backup still
        ' holds the added rows.
        Assert.Contains("STR_DC_", Read("stringtable.csv.dc_uninst.bak"))
    End Sub

    ' Run under the README's ISO-8859-1 locale: Encoding.Default is then Windows-1252, as on a western Windows.
    <Fact>
    Public Sub InstallUninstall_KeepsTheUsersBytes()
        ' Code page 28591 is ISO-8859-1, where each character here is one byte, so any re-encoding
        ' or BOM changes what the bytes decode to.
        Dim latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
        Dim desc As String = "onLoadMission = ""Grüße aus München"";" & vbLf
        Dim table As String = "LANGUAGE, English, German, Czech, COMMENT" & vbLf & "STR_MY_HELLO, Hello, Grüß Gott, Dobrý den, greeting" & vbLf
        File.WriteAllBytes(Path.Combine(m_Miss, "description.ext"), latin1.GetBytes(desc))
        File.WriteAllBytes(Path.Combine(m_Miss, "stringtable.csv"), latin1.GetBytes(table))
        Run(m_Miss, Sub(f)
                        Click(f, "btnInstall")
                        Assert.Equal(ST_DC_UNINSTALL_OK(gnLang), Click(f, "btnUninstall"))
                    End Sub)
        ' Byte for byte, with no BOM in front; uninstall leaves only empty lines behind.
        Assert.Equal(desc, latin1.GetString(File.ReadAllBytes(Path.Combine(m_Miss, "description.ext"))).TrimEnd(ChrW(10)) & vbLf)
        Assert.Equal(table, latin1.GetString(File.ReadAllBytes(Path.Combine(m_Miss, "stringtable.csv"))).TrimEnd(ChrW(10)) & vbLf)
    End Sub

    <Fact>
    Public Sub MissingMissionFolder_LeavesTheButtonsOff()
        ' A folder that does not exist is not put in the path box, and typing it by hand still
        ' leaves the buttons off.
        Run(Path.Combine(m_Miss, "gone"), Sub(f)
                                              Assert.Equal("", f.Controls("tbMissPath").Text)
                                              f.Controls("tbMissPath").Text = Path.Combine(m_Miss, "gone")
                                              Assert.False(f.Controls("btnCheck").Enabled)
                                              Assert.False(f.Controls("btnInstall").Enabled)
                                          End Sub)
    End Sub

    <Fact>
    Public Sub BrokenStringtableHeader_IsRebuilt()
        ' A file with no LANGUAGE header line.
        File.WriteAllText(Path.Combine(m_Miss, "stringtable.csv"), "STR_MY_HELLO, Hello" & vbLf)
        Run(m_Miss, Sub(f)
                        Click(f, "btnInstall")
                        Assert.Equal(ST_DC_INSTALLED_OK(gnLang), Click(f, "btnCheck"))
                    End Sub)
        Dim lines() As String = File.ReadAllLines(Path.Combine(m_Miss, "stringtable.csv"))
        ' The rebuilt header names only English and Czech.
        Assert.Equal("LANGUAGE, English, Czech, COMMENT", lines(0))
        ' The user's row keeps its first two fields, and more fields follow after them.
        Assert.StartsWith("STR_MY_HELLO, Hello,", lines(1))
    End Sub

    <Fact>
    Public Sub StringtableHeaderWithAnEmptyColumn_TakesTheStrings()
        ' The header's third column is empty.
        File.WriteAllText(Path.Combine(m_Miss, "stringtable.csv"), "LANGUAGE, English,, Czech, COMMENT" & vbLf & "STR_MY_HELLO, Hello,, Ahoj, greeting" & vbLf)
        Run(m_Miss, Sub(f) Assert.Equal(ST_DC_INSTALL_OK(gnLang), Click(f, "btnInstall")))
        Assert.Contains("STR_DC_EXECUTE, Execute, Execute, Spustit, runs the command line", Read("stringtable.csv"))
    End Sub

    <Fact>
    Public Sub InstallTwice_SecondReplacesFirst()
        Run(m_Miss, Sub(f)
                        Click(f, "btnInstall")
                        Assert.Equal(ST_DC_INSTALL_OK(gnLang), Click(f, "btnInstall"))
                    End Sub)
        Dim desc As String = Read("description.ext")
        ' Each marker appears exactly once when its first and last positions match; both would
        ' also be -1 if it were missing.
        Assert.Equal(desc.IndexOf("class DebugConsole"), desc.LastIndexOf("class DebugConsole"))
        Dim table As String = Read("stringtable.csv")
        Assert.Equal(table.IndexOf("STR_DC_TITLE"), table.LastIndexOf("STR_DC_TITLE"))
    End Sub
End Class
