' Starts the application, shuts it down and holds the global state the rest of the program reads.
' Main first looks for another running copy with a window; if one exists, it forwards that copy
' the first existing file from the command line as a series of window messages and quits.
' Otherwise InitializeGlobals creates UI, loads the keyword dictionaries, the macro tree and the
' command reference, and builds the main frame. A file is then opened from the arguments or the
' startup setting, the message loop runs, and DestroyGlobals releases everything. MacrosNode is
' filled by LoadDictionaries and emptied into the main frame by LoadMainFrame, so those two must
' run in that order.
Imports System.Threading, Scripting, System.Text.RegularExpressions
Imports System.IO, System.Runtime.InteropServices
Imports Packager

Module modStartUp
    'kwd dict uses Scripting lib
#Region "C O N S T S :"
    ' C O N S T S
    ' Name, title általános konstansok.
    Public Const THIS_APP As String = "OFPMDE"
    Public Const THIS_APP_LONG As String = "OFP Mission Development Environment"
    Public Const OFPMDE_EXE As String = "OFPMDE.exe"
    Public Const PBOMNG_EXE As String = "PBOManager.exe"

    'ProgIDs
    Public Const THIS_PROG_ID As String = "OfpMde.3.File"
    Public Const PBOMNG_PROG_ID As String = "PboMng.File"

    ' App. internal consts :
    ' MDIFrame: !!OUT CONSTs!!  DO NOT CHANGE OR REMOVE THIS !!!
    Public Const MDIFRAME_WND_CLASS_NAME As String = "WindowsForms10.Window.8.app11"
#End Region

#Region "P U B L I C   V A R S :"
    ' M O D U L E   P U B L I C   V A R S :
    Public APP_PATH As String = Application.StartupPath & "\"
    Public LDF_FILE As String = APP_PATH & "Data\kwddef.ldf"
    Public TEMPLATES_FILE As String = APP_PATH & "Data\templates.ldf"
    Public FILEINFO_FILE As String = APP_PATH & "Data\fileinfo.xml"
    Public COMREF_FILE As String = APP_PATH & "Help\ComRef\Data\comref.xml"
    Public PBO_MANAGER_EXE As String = Path.Combine(Application.StartupPath, PBOMNG_EXE)

    Public MDIFrame As frmMain
    Public Docs() As frmDoc
    Public TopFrame As frmTabs
    Public FindReplaceDlg As frmFindReplace
    Public UIOptions As frmUIOptions
    Public UI As CUIProperties
    Public ProjectHandler As CProjectHandler
    Public BISHelp As CFormViewer
    Public PBOManager As Process
    Public KwdDictSQS As DictionaryClass
    Public KwdDictEXT As DictionaryClass
    Public KwdDictCPP As DictionaryClass
    Public BisCmds As BisCommandsCollection
    Private MacrosNode As TreeNode
    Public TTT As ToolTip
    Public giCurDoc As Integer
    ''' <summary>
    ''' Set only when the startup setting is NOFILE, in the same step that opens an empty TXT
    ''' document.
    ''' </summary>
    Public gbCloseFileOnStartup As Boolean

#End Region

    ''' <summary>
    ''' Message numbers 32767, 32766 and 32765. A transfer is BEGIN with the type in wParam, then
    ''' one SEND_FILE_OR_DIR per byte, then END. BEGIN with SEND_HANDLE passes a window handle
    ''' alone.
    ''' </summary>
    Public Enum OFPMDE_INTERCOMM_MSGS As Integer
        BEGIN = Short.MaxValue
        [END] = Short.MaxValue - 1
        SEND_FILE_OR_DIR = Short.MaxValue - 2
    End Enum

    ''' <summary>
    ''' Passed as wParam of BEGIN and END to say what the transfer carries. The values run from 0 to
    ''' 3.
    ''' </summary>
    Public Enum OFPMDE_INTERCOMM_TYPES As Integer
        FILE_SEND = 0
        DIR_SEND
        SEND_HANDLE
        NOTIFY_OUTSIDE_CHANGE
    End Enum

    ''' <summary>
    ''' SendMessageA waits until the receiving window procedure returns. SendFileOrDirNameToWndProc
    ''' treats a 0 reply as failure.
    ''' </summary>
    Friend Declare Ansi Function SendMessageIntercomm Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As OFPMDE_INTERCOMM_MSGS, _
            ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Friend Declare Ansi Function AllowSetForegroundWindow Lib "user32.dll" (ByVal dwProcessId As Integer) As Integer

#Region "M A I N   M E T H O D :"
    ' M A I N   M E T H O D :
    <STAThread()> Public Sub Main(ByVal CmdLineArgs() As String)
        'prev instance
        Dim hPrevInstMainWnd As IntPtr = PrevInstance()
        ' PrevInstance runs before any form exists, so a window found here belongs to another
        ' copy. This copy then only forwards a file and never starts its own UI.
        If Not hPrevInstMainWnd.Equals(IntPtr.Zero) Then
            'send file name or dir name to prev instance's Window's MessageLoop's WndProc, compare strings there
            If Not CmdLineArgs Is Nothing AndAlso CmdLineArgs.GetUpperBound(0) > -1 Then
                ' Only the first argument naming an existing file is sent. Directories and later
                ' files are skipped, and with no such argument nothing is sent at all.
                For Each sFile As String In CmdLineArgs
                    If File.Exists(sFile) Then
                        'send message and end this instance
                        If Not SendFileOrDirNameToWndProc(hPrevInstMainWnd, sFile, OFPMDE_INTERCOMM_TYPES.FILE_SEND) Then
                            MsgBox("The file " & sFile & Environment.NewLine & _
                                "was not sent to the running OFPMDE application instance successfuly.", MsgBoxStyle.Exclamation, _
                                    THIS_APP)
                        End If
                        Exit For
                    End If
                Next
            End If
            Application.Exit()
            Exit Sub
        End If
        'else app starts
        'check objects
        If Not InitializeGlobals() Then
            If System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName.CompareTo("cs") = 0 Then
                MsgBox("Inicializace aplikace se nezdařila." & Environment.NewLine & _
            "Aplikaci bude nutné přeinstalovat." & Environment.NewLine & "Nelze pokračovat !", MsgBoxStyle.Critical, THIS_APP)
            Else
                MsgBox("The application was not initialized successfully." & Environment.NewLine & _
            "It will be neccesary to reinstall the application." & Environment.NewLine & "It can not be continued !", MsgBoxStyle.Critical, THIS_APP)
            End If

            Exit Sub
        End If
        'open cmd line 
        If CmdLineArgs Is Nothing OrElse CmdLineArgs.GetUpperBound(0) = -1 Then
            ' With no arguments, the startup setting chooses the first document: an empty one of a
            ' given type, an empty TXT marked by gbCloseFileOnStartup, or the first recent file.
            Select Case UI.FileOnStartup
                Case CUIProperties.STARTUP_FILE.SQS
                    FileOpenEmpty(DOC_TYPES.SQS)
                Case CUIProperties.STARTUP_FILE.SQF
                    FileOpenEmpty(DOC_TYPES.SQF)
                Case CUIProperties.STARTUP_FILE.EXT
                    FileOpenEmpty(DOC_TYPES.EXT)
                Case CUIProperties.STARTUP_FILE.CSV
                    FileOpenEmpty(DOC_TYPES.CSV)
                Case CUIProperties.STARTUP_FILE.CPP
                    FileOpenEmpty(DOC_TYPES.CPP)
                Case CUIProperties.STARTUP_FILE.NOFILE
                    FileOpenEmpty(DOC_TYPES.TXT)
                    gbCloseFileOnStartup = True
                Case CUIProperties.STARTUP_FILE.RECENTFILE
                    If Not UI.RecentFiles Is Nothing Then
                        If Not FileOpen(UI.RecentFiles(0).Text, False) Then
                            ' The recent file could not be opened, so an empty document of its
                            ' type is opened instead. For example, "D:\m\init.sqs" gives "sqs" and
                            ' SQS. With no dot, the whole path is passed on and gives UNKNOWN.
                            Dim sExt As String = UI.RecentFiles(0).Text
                            sExt = sExt.Substring(sExt.LastIndexOf("."c) + 1)
                            FileOpenEmpty(GetTypeFromExt(sExt))
                        End If
                    End If
            End Select
        Else
            ' As when forwarding to a running copy, only the first argument that names an existing
            ' file is opened.
            For Each sFile As String In CmdLineArgs
                If File.Exists(sFile) Then
                    FileOpen(sFile, True)
                    Exit For
                End If
            Next
        End If
        MDIFrame.RefreshSB(-1, False)
        ' Blocks until the main frame closes; only then are the globals released and the help
        ' windows closed.
        Application.Run(MDIFrame)
        'app is closed,  cleanup 
        DestroyGlobals()
        Dim chh As New CHtmlHelp
        chh.CloseAllUsedWindows()
        chh = Nothing
        Application.Exit()
    End Sub
#End Region

#Region "H E L P   M E T H O D S"
    ' H E L P   M E T H O D S :

    Private Function InitializeGlobals() As Boolean
        Try
            ' UI comes first because LoadDictionaries reads resource strings through GetRsc, which
            ' needs UI.RM.
            UI = New CUIProperties
            If Not LoadDictionaries() Then
                MsgBox("Error loading keywords.", MsgBoxStyle.Exclamation, THIS_APP)
                Return False
            End If

            UI.LoadSettings()
            Call SetToolTips()
            ' The splash form is shown without waiting, and DoEvents lets it paint before the main
            ' frame is built.
            If UI.ShowSplash Then
                Dim f As New frmSplash
                f.Show()
                Application.DoEvents()
            End If
            ' Its Boolean result is not checked, so an empty macro tree still lets startup
            ' succeed. Only an exception it rethrows makes startup fail through the Catch below.
            LoadMainFrame()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, THIS_APP)
            Return False 'err exit
        End Try
        Return True 'success
    End Function
    Private Sub SetToolTips()
        TTT = New ToolTip
        ' The longest time Windows keeps a tip up; Mono's ToolTip takes no 0 (it is its timer's interval).
        TTT.AutoPopDelay = Short.MaxValue
        TTT.InitialDelay = 500
        ' ReshowDelay 0 shows the next tip at once when the mouse moves between controls.
        ' ShowAlways shows tips even when the form is not active.
        TTT.ReshowDelay = 0
        TTT.ShowAlways = True
    End Sub
    Private Function LoadDictionaries() As Boolean
        If Not File.Exists(LDF_FILE) Then Return False
        Dim keyDict As DictionaryClass
        Dim ldfExtractor As New Packager.Extractor(LDF_FILE)
        Dim bOperationStatus As Boolean = False
        Dim sBlockEndName As String
        Dim sRow As String
        Dim i As Integer
        Dim bisHP As BisXmlHelpParser

        ' The LDF file is unpacked into one text and split at carriage returns only. The Trim
        ' below removes the line feed left at the start of each row.
        Dim sSource As String = ldfExtractor.ExtractLDF
        If Not sSource Is Nothing Then
            Dim strs() As String = sSource.Split(New Char() {ControlChars.Cr})
            Try
                KwdDictSQS = New Scripting.DictionaryClass
                KwdDictSQS.CompareMode = Scripting.CompareMethod.TextCompare
                KwdDictEXT = New Scripting.DictionaryClass
                KwdDictEXT.CompareMode = Scripting.CompareMethod.TextCompare
                KwdDictCPP = New Scripting.DictionaryClass
                KwdDictCPP.CompareMode = Scripting.CompareMethod.TextCompare
                keyDict = New Scripting.DictionaryClass
                keyDict.CompareMode = Scripting.CompareMethod.TextCompare
                ' Rows inside an <SQS>, <EXT> or <CPP> block go into keyDict, keyed in upper case
                ' with the original text as value. At the closing tag, keyDict becomes that
                ' block's dictionary and a fresh one is started. A row outside any block also
                ' lands in keyDict, and so in the next block to close. A block that never closes
                ' leaves the empty dictionary made above.
                For i = 0 To strs.GetUpperBound(0)
                    sRow = strs(i)
                    If Not sRow Is Nothing Then
                        sRow = sRow.Trim
                    End If
                    If Not sRow Is Nothing AndAlso sRow.Length > 0 Then
                        If sRow.CompareTo("<SQS>") = 0 Then '<SQS>
                            sBlockEndName = "</SQS>"
                        ElseIf sRow.CompareTo("<EXT>") = 0 Then '<EXT>
                            sBlockEndName = "</EXT>"
                        ElseIf sRow.CompareTo("<CPP>") = 0 Then '<CPP>
                            sBlockEndName = "</CPP>"
                        ElseIf sRow.CompareTo(sBlockEndName) = 0 Then '</SQS>, </EXT>, </CPP>
                            If sBlockEndName.CompareTo("</SQS>") = 0 Then
                                KwdDictSQS = keyDict
                            ElseIf sBlockEndName.CompareTo("</EXT>") = 0 Then
                                KwdDictEXT = keyDict
                            ElseIf sBlockEndName.CompareTo("</CPP>") = 0 Then
                                KwdDictCPP = keyDict
                                ' Leaves i on the </CPP> row, where the macro loop below resumes.
                                ' Macro blocks are therefore read only after </CPP>; if it is
                                ' missing, that loop never runs.
                                Exit For
                            End If
                            keyDict = Nothing
                            keyDict = New Scripting.DictionaryClass
                            keyDict.CompareMode = Scripting.CompareMethod.TextCompare
                        Else
                            ' Adding a key that is already present raises an error. A keyword
                            ' listed twice in one block, in any case, therefore fails the whole
                            ' load through the Catch.
                            keyDict.Add(sRow.ToUpper, sRow)
                        End If
                    End If
                Next

                bOperationStatus = True
            Catch ex As Exception
                bOperationStatus = False
                GoTo CleanUp
            End Try
            Try
                MacrosNode = New TreeNode
                Dim nod As TreeNode
                For i = i To strs.GetUpperBound(0)
                    sRow = strs(i)
                    If Not sRow Is Nothing Then
                        sRow = sRow.Trim
                    End If
                    If Not sRow Is Nothing AndAlso sRow.Length > 0 Then
                        If sRow.CompareTo("<MACROS_EXT>") = 0 Then '<MACROS_EXT>
                            nod = MacrosNode.Nodes.Add(GetRsc("STR_CONSTANTS_EXT"))
                            sBlockEndName = "</MACROS_EXT>"
                        ElseIf sRow.CompareTo("<MACROS_CPP>") = 0 Then '<MACROS_CPP>
                            nod = MacrosNode.Nodes.Add(GetRsc("STR_CONSTANTS_CPP"))
                            sBlockEndName = "</MACROS_CPP>"
                        ElseIf sRow.CompareTo(sBlockEndName) = 0 Then '</MACROS_EXT>,  </MACROS_CPP>
                            If sBlockEndName.CompareTo("</MACROS_EXT>") = 0 Then
                                Continue For
                            ElseIf sBlockEndName.CompareTo("</MACROS_CPP>") = 0 Then

                                Exit For
                            End If
                        Else
                            ' A macro row is a name and a value separated by a tab; the name
                            ' becomes the node text and the value its Tag. A row with no tab, or a
                            ' row before the first macro block where nod is still Nothing, throws
                            ' and fails the load.
                            Dim parts() As String = sRow.Split(New Char() {ControlChars.Tab})
                            Dim subnod As TreeNode = nod.Nodes.Add(parts(0))
                            subnod.Tag = parts(1)
                        End If
                    End If
                Next

                bOperationStatus = True
            Catch ex As Exception
                bOperationStatus = False
                GoTo CleanUp
            End Try
            Try
                ' Parses the command reference into BisCmds. A failure here sets the result to
                ' False but still reaches CleanUp.
                bisHP = New BisXmlHelpParser(COMREF_FILE)
                Call bisHP.GetCommands(BisCmds)
                bOperationStatus = True
            Catch ex As Exception
                bOperationStatus = False
            End Try
        End If
CleanUp:
        keyDict = Nothing
        ldfExtractor = Nothing
        bisHP = Nothing
        GC.Collect()
        ' False when the LDF file is missing or unpacks to Nothing, or when any step fails. True
        ' only after all three steps succeed.
        Return bOperationStatus

    End Function
    Private Function LoadMainFrame() As Boolean
        Try
            MDIFrame = New frmMain
            TopFrame = New frmTabs
            ' Without macro blocks, both frames are already built but False is returned and the
            ' templates tree stays empty.
            If MacrosNode Is Nothing OrElse MacrosNode.Nodes.Count = 0 Then Return False
            ' The top-level macro nodes are copied into an array because AddRange takes an array.
            ' MacrosNode is dropped once they are in tvwTemplates.
            Dim arrNod(MacrosNode.Nodes.Count - 1) As TreeNode
            MacrosNode.Nodes.CopyTo(arrNod, 0)
            MDIFrame.tvwTemplates.Nodes.AddRange(arrNod)
            MacrosNode = Nothing
            arrNod = Nothing
            GC.Collect()
            Return True
        Catch ex As Exception
            ' An error before both frames exist is rethrown, so InitializeGlobals fails. A later
            ' error only returns False.
            If MDIFrame Is Nothing OrElse TopFrame Is Nothing Then Throw
            Return False
        End Try
    End Function
    'app is being shut down
    Private Sub DestroyGlobals()
        ' Each step still runs after an earlier one fails, so one dispose that throws does not
        ' stop the rest of the release.
        On Error Resume Next
        If Not TopFrame Is Nothing Then
            TopFrame.Dispose()
            TopFrame = Nothing
        End If
        If Not MDIFrame Is Nothing Then
            MDIFrame.Dispose()
            MDIFrame = Nothing
        End If
        If Not TTT Is Nothing Then
            TTT.Dispose()
            TTT = Nothing
        End If
        If Not BISHelp Is Nothing Then
            BISHelp.Close()
            BISHelp.Dispose()
            BISHelp = Nothing
        End If
        UI = Nothing
        ProjectHandler = Nothing
        Docs = Nothing
        KwdDictSQS = Nothing
        KwdDictEXT = Nothing
        KwdDictCPP = Nothing
        GC.Collect()
    End Sub
    Public Function PrevInstance() As IntPtr
        Dim pl As Process() = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        ' An upper bound above 0 means at least two processes have this name, this one included.
        ' The first with a main window is taken; this copy has none yet when Main calls this at
        ' startup.
        If pl.GetUpperBound(0) > 0 Then
            For i As Short = 0 To pl.GetUpperBound(0)
                Dim hMain As IntPtr = pl(i).MainWindowHandle
                If Not hMain.Equals(IntPtr.Zero) Then
                    AllowSetForegroundWindow(pl(i).Id)
                    Return pl(i).MainWindowHandle
                End If
            Next
        End If

        Return IntPtr.Zero
    End Function

    Friend Function SendFileOrDirNameToWndProc(ByVal hWnd As IntPtr, ByVal sFileOrDirName As String, ByVal msgType As OFPMDE_INTERCOMM_TYPES) As Boolean
        If sFileOrDirName Is Nothing OrElse sFileOrDirName.Length = 0 Then Return False

        Dim idx As Short
        Dim bytes() As Byte
        ' Bytes come from the system's default ANSI code page, while BEGIN's lParam carries the
        ' length in characters. For example, "C:\a.sqs" sends BEGIN with 8, then eight
        ' SEND_FILE_OR_DIR messages from (0, 67) to (7, 115), then END with 0.
        bytes = System.Text.Encoding.Default.GetBytes(sFileOrDirName)
        Try
            Dim iResult As Short = SendMessageIntercomm(hWnd, OFPMDE_INTERCOMM_MSGS.BEGIN, msgType, sFileOrDirName.Length)
            If iResult = 0 Then Return False
            For idx = 0 To bytes.GetUpperBound(0)
                ' Each byte goes alone, with its index in wParam and its value from 0 to 255 in
                ' lParam. The first 0 reply stops the transfer and returns False.
                If SendMessageIntercomm(hWnd, OFPMDE_INTERCOMM_MSGS.SEND_FILE_OR_DIR, idx, bytes(idx)) = 0 Then Return False
            Next
            If SendMessageIntercomm(hWnd, OFPMDE_INTERCOMM_MSGS.[END], msgType, 0) = 0 Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Module
