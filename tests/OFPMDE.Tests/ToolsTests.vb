Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The frame's Tools menu and project tree start the other programs from OFPMDE's folder (here
''' the test's folder, which holds them as bin/ does). Each started program is found among this
''' process's children by its command line, then ended.
''' </summary>
Public Class ToolsTests
    Private Shared ReadOnly AppDir As String = Path.GetDirectoryName(GetType(ToolsTests).Assembly.Location)

    ''' <summary>As modStartUp makes it: UI first, then the frame as MDIFrame.</summary>
    Private Shared Function NewFrame() As OFPMDE.frmMain
        StartUpTests.Field("UI").SetValue(Nothing, New OFPMDE.CUIProperties)
        Dim frame As New OFPMDE.frmMain
        StartUpTests.Field("MDIFrame").SetValue(Nothing, frame)
        Return frame
    End Function

    Private Shared Sub Click(ByVal frame As OFPMDE.frmMain, ByVal sHandler As String)
        GetType(OFPMDE.frmMain).GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(frame, New Object() {frame, EventArgs.Empty})
    End Sub

    ''' <summary>Ends the child process that runs sExe (waiting up to 10 s) and returns its command line.</summary>
    Private Shared Function EndChild(ByVal sExe As String) As String()
        Dim sMe As String = CStr(Process.GetCurrentProcess.Id)
        For i As Integer = 1 To 100
            For Each p As Process In Process.GetProcesses()
                Try
                    ' /proc/<pid>/stat: "pid (name) state ppid ..."
                    Dim sStat As String = File.ReadAllText("/proc/" & p.Id & "/stat")
                    Dim args() As String = File.ReadAllText("/proc/" & p.Id & "/cmdline").TrimEnd(ChrW(0)).Split(ChrW(0))
                    If sStat.Substring(sStat.LastIndexOf(")"c) + 2).Split(" "c)(1) = sMe _
                            AndAlso Array.Exists(args, Function(a) a.EndsWith(sExe)) Then
                        p.Kill()
                        Return args
                    End If
                Catch ex As IOException
                End Try
            Next
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ToolsMenu_StartsColourCalculatorAndDebugConsole()
        Dim frame As OFPMDE.frmMain = NewFrame()
        Dim sCurDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = AppDir
        Try
            Click(frame, "mnuToolsColorCalc_Click")
            Assert.Equal(New String() {"colorCalc.exe"}, EndChild("colorCalc.exe").Skip(1))

            ' The debug console's warning comes first and is closed as the user does.
            Dim answer As New Windows.Forms.Timer With {.Interval = 500}
            AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Last(Function(f) f.Modal).Close()
            answer.Start()
            Click(frame, "mnuToolsDebug_Click")
            answer.Dispose()
            Assert.Equal(New String() {"dcmng.exe"}, EndChild("dcmng.exe").Skip(1))
        Finally
            Environment.CurrentDirectory = sCurDir
        End Try
    End Sub

    <Fact>
    Public Sub ProjectTreePack_StartsPBOManagerWithTheFolder()
        Dim frame As OFPMDE.frmMain = NewFrame()
        ' As modStartUp gives it beside OFPMDE.exe (the test host runs from elsewhere).
        StartUpTests.Field("PBO_MANAGER_EXE").SetValue(Nothing, Path.Combine(AppDir, "PBOManager.exe"))
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & " mission")
        Directory.CreateDirectory(sDir)
        Dim tvw As TreeView = CType(frame.Controls.Find("tvwProj", True)(0), TreeView)
        tvw.SelectedNode = tvw.Nodes.Add(sDir)
        tvw.SelectedNode.Tag = sDir

        ' The click runs on its own thread, ended after the check, so that a wait for the
        ' manager's window handle (which Mono never gives) cannot hold the test up.
        Dim t As New Thread(Sub()
                                Try
                                    Click(frame, "mnucProjsPack_Click")
                                Catch ex As Exception
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
        Dim args() As String = EndChild("PBOManager.exe")
        t.Abort()
        Assert.Equal(New String() {Path.Combine(AppDir, "PBOManager.exe"), sDir}, args.Skip(1))
    End Sub

    <Fact>
    Public Sub HelpMenu_HandsTheCommandReferenceToTheDesktop()
        ' The desktop's opener, xdg-open, is here a script on PATH that waits to be ended.
        Dim sBin As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(sBin)
        File.WriteAllText(Path.Combine(sBin, "xdg-open"), "#!/bin/sh" & vbLf & "sleep 30" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(sBin, "xdg-open")).WaitForExit()
        Dim sPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", sBin & ":" & sPath)
        Try
            Click(NewFrame(), "mnuHelpBIS_Click")
            ' The page is asked for in the program's folder; the test host's is elsewhere, so it is
            ' read from the test's folder, which holds it as bin/ does.
            Assert.Equal(Path.Combine(Application.StartupPath, "Help/ComRef/comref.html"), EndChild("xdg-open").Last())
            Assert.Contains("<html", File.ReadAllText(Path.Combine(AppDir, "Help/ComRef/comref.html")))
        Finally
            Environment.SetEnvironmentVariable("PATH", sPath)
        End Try
    End Sub

    <Fact>
    Public Sub ToolsMenuPBOManager_StartsTheManagerAndLeavesTheFrameUsable()
        Dim frame As Form = Ide.Start()
        StartUpTests.Field("PBO_MANAGER_EXE").SetValue(Nothing, Path.Combine(AppDir, "PBOManager.exe"))
        StartUpTests.Field("PBOManager").SetValue(Nothing, Nothing)
        Try
            ' Should the click wait for a window handle, the manager is taken from it after 10 s
            ' (the wait then ends in an error), so the test fails rather than hangs.
            Using watchdog As New Threading.Timer(Sub(o) StartUpTests.Field("PBOManager").SetValue(Nothing, Nothing), Nothing, 10000, Timeout.Infinite)
                Ide.Click(frame, "mnuToolsPBO")
            End Using
            Assert.Equal(New String() {Path.Combine(AppDir, "PBOManager.exe")}, EndChild("PBOManager.exe").Skip(1))
            Assert.Equal(Cursors.Default, frame.Cursor)
            Ide.Click(frame, "mnuFileNewFileSQS")
            Assert.StartsWith("; SQS script", Ide.Doc().RTB.Text)
        Finally
            Ide.Stop()
        End Try
    End Sub
End Class
