' Shared helpers: filling message text, reading resources through UI, mapping between file
' extensions and document types, icon numbers and dialog filters, and starting outside programs
' for files the application does not open itself. GetRsc and GetRscBitmap both need the global UI
' to exist, so they work only after startup has created it. IsExternalyHandledFile picks the files
' that go to OpenExternalyHandledFile. OpenPBOManager starts or reuses the one process kept in the
' shared PBOManager variable and sends it the main window's handle.
Imports System.Runtime.InteropServices, SHEditBox, System.IO
Imports System.Text
Imports System.Threading

Module modGlb

#Region "M E S S A G E S [ S T R I N G   G R I D ]:"
    'STRING GRID :
    Public Function FormatMsg(ByVal sMsg As String, ByVal ParamArray sReplacement() As String) As String
        ' A value repeated in sReplacement keeps only its first position, and later copies become
        ' empty. For example, FormatMsg("%1 and %2", "x", "x") gives "x and ". An array passed
        ' explicitly is changed in place.
        ' A literal backslash-n in the message text (not in the values put in) becomes a line break.
        sMsg = sMsg.Replace("\n", Environment.NewLine)
        ' Called with no values, the ParamArray is an empty array and both loops skip. Nothing
        ' arrives only when passed explicitly, and then only the line breaks change.
        If Not sReplacement Is Nothing Then
            Dim i, j, icnt As Integer
            For i = 0 To sReplacement.GetUpperBound(0) 'prohledani obsahu
                For j = 0 To sReplacement.GetUpperBound(0)
                    If j <> i Then
                        If sReplacement(i) = sReplacement(j) Then
                            sReplacement(j) = "" 'odstraneni >>[i]%i%
                        End If
                    End If
                Next
            Next
            ' Placeholders count from 1: sReplacement(0) fills "%1" and sReplacement(1) fills
            ' "%2", and every occurrence of each is replaced.
            For i = 0 To sReplacement.GetUpperBound(0)
                sMsg = sMsg.Replace("%" & CStr(i + CInt(1)), sReplacement(i))
            Next
        End If
        Return sMsg
    End Function

#End Region

#Region "G E T   R E S O U R C E   S T R I N G S"
    Public Function GetRsc(ByVal sRscKey As String) As String
        ' Reads UI's resource manager in UI's culture, so UI must already be set.
        ' InitializeGlobals creates it before LoadDictionaries calls this.
        Return UI.RM.GetString(sRscKey, UI.CI)
    End Function
#End Region

    Public Function GetRscBitmap(ByVal sRscKey As String) As System.Drawing.Bitmap
        ' No culture is passed, so the resource manager uses its own current UI culture. A stored
        ' object that is not a Bitmap makes CType throw.
        Return CType(UI.RM.GetObject(sRscKey), System.Drawing.Bitmap)
    End Function

    Public Function GetTypeFromExt(ByVal sExtension As String) As DOC_TYPES
        ' Dots are removed and case is ignored, so ".sqs" and "SQS" both give SQS.
        sExtension = sExtension.Replace(".", String.Empty)
        Select Case sExtension.ToUpper
            Case "SQS" 'OK
                Return DOC_TYPES.SQS
            Case "SQF" 'OK
                Return DOC_TYPES.SQF
            Case "EXT" 'OK
                Return DOC_TYPES.EXT
            Case "CSV" 'OK
                Return DOC_TYPES.CSV
            Case "SQM"
                Return DOC_TYPES.SQM
            Case "HTM", "HTML"
                Return DOC_TYPES.HTM
            Case "TXT"
                Return DOC_TYPES.TXT
            Case "CPP"
                Return DOC_TYPES.CPP
            Case Else
                Return DOC_TYPES.UNKNOWN
        End Select
    End Function

    ''' <summary>
    ''' The inverse of GetTypeFromExt: upper case with no dot, and "*" for UNKNOWN or any other
    ''' value. Each known type maps back to itself through GetTypeFromExt.
    ''' </summary>
    Public Function GetExtFromType(ByVal DocType As DOC_TYPES) As String
        Select Case DocType
            Case DOC_TYPES.SQS
                Return "SQS"
            Case DOC_TYPES.SQF
                Return "SQF"
            Case DOC_TYPES.EXT
                Return "EXT"
            Case DOC_TYPES.CSV
                Return "CSV"
            Case DOC_TYPES.SQM
                Return "SQM"
            Case DOC_TYPES.HTM
                Return "HTM"
            Case DOC_TYPES.TXT
                Return "TXT"
            Case DOC_TYPES.CPP
                Return "CPP"
            Case Else
                Return "*"
        End Select
    End Function

    Public Function GetFileAssocIcon(ByVal sExtension As String) As Short
        ' Unlike GetTypeFromExt, dots are not removed here, so ".sqs" falls to Case Else and gives
        ' 15. SQS and SQF share 5, and each group of image, archive or sound types shares one
        ' number.
        Select Case UCase(sExtension)
            Case "SQS", "SQF"
                Return 5
            Case "EXT"
                Return 6
            Case "CSV"
                Return 7
            Case "SQM"
                Return 8
            Case "HTM", "HTML"
                Return 9
            Case "TXT"
                Return 10
            Case "JPG", "BMP", "GIF", "PAA", "PAC"
                Return 11
            Case "ZIP", "RAR", "CAB"
                Return 12
            Case "PBO"
                Return 20
            Case "OGG", "MP3", "WAV"
                Return 14
            Case "CPP"
                Return 18
            Case "BIN"
                Return 21
            Case Else
                Return 15
        End Select
    End Function

    Public Function IsExternalyHandledFile(ByVal sFileExtension As String) As Boolean
        ' These are the same eight extensions that OpenExternalyHandledFile gives a branch of its
        ' own.
        sFileExtension = sFileExtension.Replace(".", "")
        Select Case sFileExtension.ToUpper
            Case "JPG", "GIF", "BMP", "PAA", "OGG", "WAV", "MP3", "LOG"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Hands a document to the desktop. Mono's shell execute does not pass a document on to xdg-open,
    ' so there it is called itself.
    Public Sub OpenDocument(ByVal sFile As String)
        If Type.GetType("Mono.Runtime") Is Nothing Then
            System.Diagnostics.Process.Start(sFile)
        Else
            System.Diagnostics.Process.Start("xdg-open", """" & sFile.Replace("\"c, "/"c) & """")
        End If
    End Sub

    Public Sub OpenExternalyHandledFile(ByVal fi As System.IO.FileInfo)
        Try
            Dim sProgramPath As String
            ' FileInfo.Extension keeps its dot, hence ".OGG" and not "OGG". Log files always go to
            ' notepad.exe, and the rest go to the paths set in UI.ExternalPrograms.
            Select Case fi.Extension.ToUpper
                Case ".OGG"
                    sProgramPath = UI.ExternalPrograms.OGG
                Case ".MP3", ".WAV"
                    sProgramPath = UI.ExternalPrograms.MP3
                Case ".PAA"
                    sProgramPath = UI.ExternalPrograms.PAA
                Case ".JPG", ".BMP", ".GIF"
                    sProgramPath = UI.ExternalPrograms.JPG
                Case ".LOG"
                    sProgramPath = "notepad.exe"
            End Select
            ' The path stays Nothing for an extension outside the list, or when the configured
            ' path is Nothing. The file is then started on its own, so its shell association picks
            ' the program.
            If sProgramPath Is Nothing Then
                System.Diagnostics.Process.Start(fi.FullName)
            Else
                System.Diagnostics.Process.Start(sProgramPath, """" & fi.FullName & """")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OKOnly, THIS_APP)
        End Try
    End Sub

    Public Function OpenPBOManager(ByVal sFileOrDirFullName As String) As IntPtr
        Dim bJustShowUpPboManager As Boolean
        If sFileOrDirFullName Is Nothing Then
            bJustShowUpPboManager = True
        End If

        ' Only one manager process is kept. It is started when none exists, and disposed and
        ' started again when it has exited. A running one is reused as it is, and
        ' sFileOrDirFullName is then not passed to it here.
        If PBOManager Is Nothing Then
            If bJustShowUpPboManager Then
                PBOManager = Process.Start(PBO_MANAGER_EXE)
            Else
                PBOManager = Process.Start(PBO_MANAGER_EXE, """" & sFileOrDirFullName & """")
            End If
        ElseIf PBOManager.HasExited Then
            PBOManager.Dispose()
            PBOManager = Nothing
            If bJustShowUpPboManager Then
                PBOManager = Process.Start(PBO_MANAGER_EXE)
            Else
                PBOManager = Process.Start(PBO_MANAGER_EXE, """" & sFileOrDirFullName & """")
            End If
        End If

        MDIFrame.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' Process caches MainWindowHandle, so Refresh is needed on each 500 ms poll. The UI thread
        ' is blocked until the window appears; Mono never gives another process's window, so there
        ' it does not wait and IntPtr.Zero is returned.
        While PBOManager.MainWindowHandle.Equals(IntPtr.Zero) AndAlso Type.GetType("Mono.Runtime") Is Nothing
            Thread.Sleep(500)
            PBOManager.Refresh()
        End While
        MDIFrame.Cursor = Cursors.Default
        AllowSetForegroundWindow(PBOManager.Id)
        ' Tells the manager which window to answer: BEGIN with SEND_HANDLE carries the main
        ' frame's handle in lParam, using the message set from modStartUp.
        Call SendMessageIntercomm(PBOManager.MainWindowHandle, OFPMDE_INTERCOMM_MSGS.BEGIN, _
                OFPMDE_INTERCOMM_TYPES.SEND_HANDLE, MDIFrame.Handle.ToInt32)

        PBOManager.Refresh()
        Return PBOManager.MainWindowHandle
    End Function

    Public Function getFIFromString(ByVal sFilePath As String) As FileInfo
        ' Returns Nothing when the file does not exist, because the function then ends with no
        ' return value.
        If System.IO.File.Exists(sFilePath) Then Return New FileInfo(sFilePath)
    End Function

#Region "D L G   F I L T E R :"
    Public Function GetDLGFilter() As String
        Dim sFilter As String
        ' Joined with "|", so each resource must hold a description and pattern pair. In this
        ' order a dialog's FilterIndex 1 is SQS and the last index is STR_FT_ALL.
        sFilter = GetRsc("STR_FT_SQS") & "|"
        sFilter &= GetRsc("STR_FT_SQF") & "|"
        sFilter &= GetRsc("STR_FT_EXT") & "|"
        sFilter &= GetRsc("STR_FT_CSV") & "|"
        sFilter &= GetRsc("STR_FT_HTM") & "|"
        sFilter &= GetRsc("STR_FT_TXT") & "|"
        sFilter &= GetRsc("STR_FT_CPP") & "|"
        sFilter &= GetRsc("STR_FT_ALL")
        Return sFilter
    End Function
#End Region

    Public Function GetStringLenInPoints(ByVal ctrl As Control, ByVal str As String) As Integer
        ' Measured with a Graphics made from the control itself in the control's Font. The
        ' Graphics is disposed at once, and the Single width is rounded to an Integer on return.
        Dim grah As Drawing.Graphics = ctrl.CreateGraphics
        Dim LenF As Drawing.SizeF = grah.MeasureString(str, ctrl.Font)
        grah.Dispose()
        grah = Nothing
        Return LenF.Width
    End Function

End Module
