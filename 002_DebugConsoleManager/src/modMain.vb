' Starts the tool by choosing the UI language, then checks that every bundled Debug Console file
' exists under the current working directory, and only then opens the main form. A mission folder
' given on the command line is filled into that form. gnLang is set first because every message
' lookup into the two-element string arrays depends on it. Option Strict Off lets MsgBox index an
' Object prompt through late binding.
Option Strict Off
Option Explicit On 
Option Infer Off

Imports System.IO, System.Threading

Public Module modMain
  Public Const SCRIPT_DIR As String = "Data/DebugConsole/DebugDLGScripts/"
  Public Const DEFS_DIR As String = "Data/DebugConsole/"
  Public MainFrame As frmMain
  ' Jazyk aplikace
  Public gnLang As Short
  ' seznamy souborů v distribuci
  Public ScriptFiles(),DefsFiles() As String

  <STAThread()> _
  Sub Main(CmdLineArgs() As String)
    gnLang = GetLanguageID
    ' naplnění popisných seznamů souborů
    LoadDCFileNames
    ' CriticalError only requests Application.Exit, and no message loop is running yet, so Exit
    ' Sub is what actually stops startup.
    If Not CheckDCFiles Then
      CriticalError(modStrings.ERR_DC_FILES_CHECK) ' Nejen dcmng.exe, chybí nějaký ze souborů debug consoly
      Exit Sub
    End If

    MainFrame = New frmMain
    If CmdLineArgs.GetLength(0) > 0 Then
      If Directory.Exists(CmdLineArgs(0)) Then
        MainFrame.tbMissPath.Text= CmdLineArgs(0)
      Else
        ' A file path yields its containing folder. A path that exists as neither a folder nor a
        ' file leaves the text box unchanged.
        If File.Exists(CmdLineArgs(0)) Then
          Dim oMisPath As New FileInfo(CmdLineArgs(0))
          MainFrame.tbMissPath.Text = oMisPath.DirectoryName
          End If
        End If
      End If
    Application.Run(MainFrame)
    MainFrame.Dispose()

  End Sub

  Private Function GetLanguageID As Short ' Vrací kód řeči: čeština = 1, angličtina = 0
    If Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.CompareTo("cs") = 0 Then
      Return 1
    Else
      Return 0
    End If
  End Function
  Private Sub LoadDCFileNames
    ReDim ScriptFiles(9),DefsFiles(1)
    ScriptFiles(0)="activateDebug.sqs"
    ScriptFiles(1)="changeTextColor.sqs"
    ScriptFiles(2)="onClickCloseDebug.sqs"
    ScriptFiles(3)="onClickExecuteCommand.sqs"
    ScriptFiles(4)="onClickGetCBObjectData.sqs"
    ScriptFiles(5)="onClickGetCBVariableValue.sqs"
    ScriptFiles(6)="onClickGetEBObjectData.sqs"
    ScriptFiles(7)="onClickGetEBVariableValue.sqs"
    ScriptFiles(8)="onClickGetPlayerData.sqs"
    ScriptFiles(9)="settings.sqs"

    DefsFiles(0)="description.ext"
    DefsFiles(1)="stringtable.csv"

  End Sub
  ''' <summary>
  ''' The paths are relative, so they resolve against the current directory. LoadDCFileNames must
  ''' fill the arrays first, and the first missing file ends the check with False.
  ''' </summary>
  Function CheckDCFiles() As Boolean ' Vrací true, pokud deifinované soubory debug consoly existují, jinak false
    Dim sFile As String
    For Each sFile In ScriptFiles
      If Not File.Exists(SCRIPT_DIR & sFile) Then Return False
    Next
    For Each sFile In DefsFiles
      If Not File.Exists(DEFS_DIR & sFile) Then Return False
    Next
    Return True
  End Function

  Sub CriticalError(ByVal msg() As String) ' zobrazení chyby a ukončení
    MsgBox(msg(gnLang), MsgBoxStyle.Critical)
    Application.Exit()
  End Sub

  Friend Function MsgBox(ByVal prompt As Object, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.Exclamation, Optional ByVal title As String = Nothing) As MsgBoxResult
    If title Is Nothing Then
      title = modStrings.THIS_APP(gnLang)
    End If
    If prompt Is Nothing Then
      prompt = String.Empty
    ElseIf TypeOf prompt Is Array Then
      ' Late-bound indexing picks the English (0) or Czech (1) entry, so modStrings arrays can be
      ' passed in directly as the prompt.
      prompt = prompt(gnLang)
    End If
    Return Interaction.MsgBox(prompt, buttons, title)
  End Function
End Module
