' Starts the application: builds the main form, hands it the first command-line argument as a file
' (SelPBO) or folder (SelDir) when that path exists on disk, then runs the form's message loop.
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Strings
Imports System.Runtime.InteropServices
Imports PBOManager.clsCommonCode
Imports Packager.clsCommonCode


Module modStartUp


    Public Const THIS_APP As String = "PBO Manager"
    Public MainFrame As frmMain
    Public goHwndOwner As IntPtr

    Public Enum OFPMDE_INTERCOMM_MSGS
        BEGIN = &H7FFF
        ''' <summary>
        ''' The message codes count down from BEGIN, so END is &amp;H7FFE, SEND_FILE_OR_DIR
        ''' &amp;H7FFD and SEND_DIR &amp;H7FFC.
        ''' </summary>
        [END] = BEGIN - 1
        SEND_FILE_OR_DIR = BEGIN - 2
        SEND_DIR = BEGIN - 3
    End Enum

    Public Enum OFPMDE_INTERCOMM_TYPES
        FILE_SEND = 0
        DIR_SEND = FILE_SEND + 1
        SEND_HANDLE = DIR_SEND + 1
        NOTIFY_OUTSIDE_CHANGE = SEND_HANDLE + 1
    End Enum


    Declare Function SendMessageIntercomm Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As OFPMDE_INTERCOMM_MSGS, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Declare Function AllowSetForegroundWindow Lib "user32.dll" (ByVal dwProcessId As Integer) As Integer
    Declare Function WindowExistsAPI Lib "user32.dll" Alias "IsWindow" (ByVal hWnd As IntPtr) As Boolean
    Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Integer

    <STAThread()> _
    Public Sub Main(ByVal CmdLineArgs() As String)

        ' Created before the arguments are read so that SelPBO or SelDir can act on the form
        ' before it is shown.
        MainFrame = New frmMain

        ' Only the first argument is used; if it names neither a file nor a folder, the form opens
        ' with nothing selected.
        If CmdLineArgs.GetLength(0) > 0 Then
            If System.IO.File.Exists(CmdLineArgs(0)) Then
                MainFrame.SelPBO(CmdLineArgs(0))
            ElseIf System.IO.Directory.Exists(CmdLineArgs(0)) Then
                MainFrame.SelDir(CmdLineArgs(0))
            End If
        End If

        ' Blocks until the form closes.
        System.Windows.Forms.Application.Run(MainFrame)

    End Sub

End Module
