Imports System.IO
Imports System.Text


''' <summary>
''' Source files are read from the relative path Data\DebugConsole, so they resolve against the
''' current working directory. Mission paths are built by plain concatenation, so the mission
''' directory must end with a path separator.
''' </summary>
Public Class DCInstaller
    '==========================================================================================================
    'ENUMS, VARIABLES AND STRUCTURES
    '==========================================================================================================

    '===== COMMON =====
    Private Const MISS_DC_SCRIPT_DIR As String = "DebugDLGScripts\"
    Private m_sMissDir As String
    ''' <summary>
    ''' Every reader and writer uses this one encoding, the system ANSI code page on .NET Framework,
    ''' so rewritten files keep that encoding.
    ''' </summary>
    Private m_Enc As Encoding = System.Text.Encoding.Default

    '===== ENUMERATORS =====
    Public Enum FILE_COMAPRE_RESULT As Short
        NOT_INSTALLED = -1
        MATCH = 0
        LENGTH_DIFFERS = 1
        CONTENT_DIFFERS = 2
        SOURCE_INVALID = 4
        STRTBL_HEADER_ERROR = 8
        ''' <summary>
        ''' INSTALLING and CREATING_DIR mark progress entries whose Result holds "OK" or "Failed".
        ''' The other values are check results, one per entry.
        ''' </summary>
        INSTALLING = 16         'Special result flag
        CREATING_DIR = 32       'Special result flag
    End Enum

    '===== TYPES =====
    Public Structure FileError
        Public FileName As String
        Public Result As String
        Public [Error] As FILE_COMAPRE_RESULT
    End Structure
    '==========================================================================================================
    'FUNCTIONS - PUBLIC
    '==========================================================================================================
    Public Sub New(ByVal MissionDirectory As String)
        m_sMissDir = MissionDirectory
    End Sub


    ''' <summary>
    ''' Returns True only when the scripts, the description and the stringtable all match.
    ''' ErrorFiles is reset by CompareScriptFiles and then collects one entry per checked file, so
    ''' the stringtable state is listed even when the scripts fail.
    ''' </summary>
    Public Function CheckDCInstalled(ByRef ErrorFiles() As FileError) As Boolean
        'Checks if the Debug Console is installed in game installation specified in creator settings

        Dim bRes As Boolean = True

        'Check the script files
        bRes = CompareScriptFiles(ErrorFiles)

        If bRes Then
            'Check the description files only if the scripts are OK
            bRes = CompareStringtables(ErrorFiles, "Data/DebugConsole/" & DefsFiles(1), m_sMissDir & DefsFiles(1), True)
        Else
            'Check the description even if the scripts are NOT OK
            'This can occur, when scripts are modified, not installed or the installation failed and we want to check the status
            CompareStringtables(ErrorFiles, "Data/DebugConsole/" & DefsFiles(1), m_sMissDir & DefsFiles(1), True)
        End If

        Return bRes
    End Function


    ''' <summary>
    ''' Undoes InstallDC in this order: script files, appended description, stringtable rows.
    ''' ErrorFiles gets entries only for problems, never MATCH. An exception in any step shows a
    ''' message box and returns False. A CheckDCFiles failure stops before any change.
    ''' </summary>
    Public Function UninstallDC(ByRef ErrorFiles() As FileError) As Boolean
        'Uninstalls debug console from game installation specified in creator settings

        Dim sFileName As String
        Dim sText As String
        Dim sExtract As String
        ' Starts at -1 because ErrorFiles is cleared below, so the first ReDim makes one element.
        Dim iNewSize As Short = -1
        Dim sr As StreamReader
        Dim srOrig As StreamReader
        Dim sw As StreamWriter
        Dim diDirInfo As DirectoryInfo = New DirectoryInfo(m_sMissDir & MISS_DC_SCRIPT_DIR)
        Dim fiFileInfo As FileInfo
        Dim bRes As Boolean

        bRes = True

        'Clear the ErrorFiles array
        ErrorFiles = Nothing

        'Check stringtable
        If CheckDCFiles() = False Then
            CriticalError(ERR_DC_FILES_CHECK)
            Return False
        End If

        Try
            'Remove the script dir with all files in it
            If diDirInfo.Exists = True Then
                ' Only files listed in ScriptFiles are deleted. The folder itself is removed only
                ' when nothing else is left in it, so other files in it survive.
                For Each sFileName In ScriptFiles
                    'Delete the file if exists
                    fiFileInfo = New FileInfo(m_sMissDir & MISS_DC_SCRIPT_DIR & sFileName)
                    If fiFileInfo.Exists = True Then
                        fiFileInfo.Delete()
                        fiFileInfo.Refresh()
                    End If
                    fiFileInfo = Nothing
                Next

                'Check if the folder is empty and the remove it
                If diDirInfo.GetFiles.GetLength(0) = 0 Then diDirInfo.Delete()
                diDirInfo.Refresh()
            End If

            'Remove the description from the fescatter_dlgs.csv
            sFileName = DefsFiles(0)
            If File.Exists(m_sMissDir & sFileName) Then
                sr = New StreamReader("Data\DebugConsole\" & sFileName, m_Enc)
                srOrig = New StreamReader(m_sMissDir & sFileName, m_Enc)
                ' The source text is trimmed before the search, and Replace removes every
                ' occurrence, so a description appended twice goes in one pass. Whitespace around
                ' the trimmed block stays in the file.
                sExtract = sr.ReadToEnd.Trim
                sText = srOrig.ReadToEnd

                sr.Close()
                srOrig.Close()
                sr = Nothing
                srOrig = Nothing

                ' The block is not found when the description was edited or never installed. It is
                ' reported as CONTENT_DIFFERS and the stringtable is still uninstalled, but the
                ' result becomes False.
                If sText.IndexOf(sExtract) > -1 Then
                    'the extracted string was found in the file text - uninstall it by extracting it from the file text
                    sw = New StreamWriter(m_sMissDir & sFileName, False, m_Enc)
                    sw.Write(sText.Replace(sExtract, String.Empty))
                    sw.Close()
                Else
                    iNewSize += 1
                    ReDim Preserve ErrorFiles(iNewSize)
                    ErrorFiles(iNewSize).FileName = sFileName
                    ErrorFiles(iNewSize).Error = FILE_COMAPRE_RESULT.CONTENT_DIFFERS
                    bRes = False
                End If
            End If

            'Remove the strings from the stringtable
            If bRes = True Then
                ' The stringtable is uninstalled even after a description problem, and that
                ' problem still decides the result.
                bRes = UninstallStringtable(ErrorFiles)
            Else
                'Report problem but continue
                UninstallStringtable(ErrorFiles)
            End If

            If diDirInfo IsNot Nothing Then diDirInfo.Refresh()

            Return bRes
        Catch exp As Exception
            'Close the StreamReader if exists
            If sr IsNot Nothing Then sr.Close()
            If srOrig IsNot Nothing Then srOrig.Close()
            If sw IsNot Nothing Then sw.Close()

            'Critical error on file write
            MsgBox(exp.Message, MsgBoxStyle.Exclamation, Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Any previous installation is removed first, so the appended description and stringtable rows
    ''' are not added a second time. The uninstall result is ignored, and its error list is
    ''' discarded because Nothing is passed ByRef as a temporary. Installation goes on even if the
    ''' uninstall failed.
    ''' </summary>
    Public Function InstallDC(ByRef ErrorFiles() As FileError) As Boolean
        'Installs debug console to game installation specified in creator settings

        Dim bRes As Boolean

        'Uninstall debug console from game installation first
        UninstallDC(Nothing)

        'Clear the ErrorFiles array
        bRes = True
        ' Cleared after the uninstall so the list holds only installation entries. The steps below
        ' stop at the first one returning False, and whatever earlier steps wrote stays in place.
        ErrorFiles = Nothing

        'At first check if the installation is valid
        If CheckDCFiles() = False Then
            CriticalError(ERR_DC_FILES_CHECK)
            Return False
        End If

        'Install scripts
        If InstallScripts(ErrorFiles) = False Then Return False

        'Install Description
        If InstallDescription(ErrorFiles) = False Then Return False

        'Install Stringtables
        If InstallStringtable(ErrorFiles) = False Then Return False

        Return True
    End Function


    ''' <summary>
    ''' STRTBL_HEADER_ERROR ignores fileName, and only INSTALLING and CREATING_DIR use result.
    ''' Unknown values return Nothing. Each message is picked from its array by gnLang.
    ''' </summary>
    Public Function GetErrorMsgByResult(ByVal value As FILE_COMAPRE_RESULT, Optional ByVal fileName As String = "", Optional ByVal result As String = "") As String

        'Return the description according to a checking result code

        Select Case value
            Case FILE_COMAPRE_RESULT.NOT_INSTALLED
                Return String.Format(ERR_MSG_FILE_COMPARE_NOT_EXISTS(gnLang), fileName)
            Case FILE_COMAPRE_RESULT.MATCH
                Return String.Format(ERR_MSG_FILE_COMPARE_MATCH(gnLang), fileName)
            Case FILE_COMAPRE_RESULT.LENGTH_DIFFERS
                Return String.Format(ERR_MSG_FILE_COMPARE_LENGTH_DIFFERS(gnLang), fileName)
            Case FILE_COMAPRE_RESULT.CONTENT_DIFFERS
                Return String.Format(ERR_MSG_FILE_COMPARE_CONTENT_DIFFERS(gnLang), fileName)
            Case FILE_COMAPRE_RESULT.SOURCE_INVALID
                Return String.Format(ERR_MSG_FILE_COMPARE_SOURCE_INVALID(gnLang), fileName)
            Case FILE_COMAPRE_RESULT.STRTBL_HEADER_ERROR
                Return ERR_MSG_FILE_COMPARE_STRTBL_HEADER_ERROR(gnLang)
            Case FILE_COMAPRE_RESULT.INSTALLING
                Return String.Format(ST_DC_INSTALLING_FILE(gnLang), fileName, result)
            Case FILE_COMAPRE_RESULT.CREATING_DIR
                Return String.Format(ST_DC_CREATING_DIR(gnLang), fileName, result)
            Case Else
                Return Nothing
        End Select
    End Function


    '==========================================================================================================
    'FUNCTIONS - PRIVATE
    '==========================================================================================================
    Private Function CompareScriptFiles(ByRef ErrorFiles() As FileError) As Boolean
        'Compares the script files in the directory and detect if they match with this version of Debug Console

        Dim bRes As Boolean = True
        Dim sFile As String

        'Clear the ErrorFiles array
        ErrorFiles = Nothing

        'Check stringtable
        If CheckDCFiles() = False Then
            CriticalError(ERR_DC_FILES_CHECK)
            Return False
        End If

        'Check script files
        For Each sFile In ScriptFiles
            ' Every file is compared even after a failure, so each one gets its own entry.
            If CompareFiles(ErrorFiles, "Data/DebugConsole/DebugDLGScripts/" & sFile, m_sMissDir & MISS_DC_SCRIPT_DIR & sFile, False) = False Then bRes = False
        Next

        'check description in fescatter_dlgs.csv as well
        If CompareFiles(ErrorFiles, "Data\DebugConsole\" & DefsFiles(0), m_sMissDir & DefsFiles(0), True) = False Then bRes = False

        Return bRes
    End Function


    ''' <summary>
    ''' Adds exactly one entry per call, named after the source file: NOT_INSTALLED, LENGTH_DIFFERS,
    ''' CONTENT_DIFFERS or MATCH. A script file must have the same byte length as the source and
    ''' contain its trimmed text. With bDescription only containment is checked, since the
    ''' description is appended to a file that also holds other text. A missing source file raises
    ''' an exception, which shows a message box and adds no entry.
    ''' </summary>
    Private Function CompareFiles(ByRef ErrorFiles() As FileError, ByVal source As String, ByVal installed As String, Optional ByVal bDescription As Boolean = False) As Boolean
        'Compares two text files if the source patern is found in the target file
        'Used for checking command description and the script files
        'bDescription - pass true if you want to check file source patern presence in the target file

        Dim bRes As Boolean = True
        Dim bSupressOK As Boolean            'Supression flag
        Dim fiSource As FileInfo
        Dim fiInstalled As FileInfo
        Dim srPatern As StreamReader         'File patern
        Dim srComfile As StreamReader        'File to compare
        Dim sPatern As String                'Content of srPatern
        Dim sComfile As String               'Content of srComfile
        Dim iLastError As Short

        'Get current last error ID
        If ErrorFiles Is Nothing Then
            iLastError = -1
        Else
            iLastError = CShort(ErrorFiles.GetUpperBound(0))
        End If

        Try
            bSupressOK = True
            fiSource = New FileInfo(source)
            fiInstalled = New FileInfo(installed)

            'Check if both file exists
            If fiInstalled.Exists = False Then
                iLastError += 1
                ReDim Preserve ErrorFiles(iLastError)
                ErrorFiles(iLastError).FileName = fiSource.Name
                ErrorFiles(iLastError).Error = FILE_COMAPRE_RESULT.NOT_INSTALLED
                bRes = False
                bSupressOK = False
            Else
                'Both files exists
                'If we are not comparing description (installer.csv), check at first if their length count are the same (if not then its the early end)
                'Number of characters contains also number of line breaks, so we wont make the mistake of ending in the middle of the first line
                If bDescription = False Then
                    ' A zero-length installed file fails even against an empty source. Example: a
                    ' 1200-byte source and a 1201-byte copy give LENGTH_DIFFERS without either
                    ' file being read.
                    If fiSource.Length <> fiInstalled.Length OrElse fiInstalled.Length = 0 Then
                        iLastError += 1
                        ReDim Preserve ErrorFiles(iLastError)
                        ErrorFiles(iLastError).FileName = fiSource.Name
                        ErrorFiles(iLastError).Error = FILE_COMAPRE_RESULT.LENGTH_DIFFERS
                        bRes = False
                        bSupressOK = False
                    End If
                End If

                'Compare length was either not checked or lengths are the same
                'Continue to check the file content
                If bSupressOK = True Then
                    srPatern = New StreamReader(source, m_Enc)
                    srComfile = New StreamReader(installed, m_Enc)
                    ' Only the pattern is trimmed, so leading or trailing whitespace in the source
                    ' does not affect the match.
                    sPatern = srPatern.ReadToEnd.Trim
                    sComfile = srComfile.ReadToEnd

                    srPatern.Close()
                    srComfile.Close()

                    'Kill the readers
                    srPatern = Nothing
                    srComfile = Nothing

                    'Check the content of the ContentFile
                    If sComfile.IndexOf(sPatern) = -1 Then
                        iLastError += 1
                        ReDim Preserve ErrorFiles(iLastError)
                        ErrorFiles(iLastError).FileName = fiSource.Name
                        ErrorFiles(iLastError).Error = FILE_COMAPRE_RESULT.CONTENT_DIFFERS
                        bRes = False
                        bSupressOK = False
                    End If
                End If
            End If

            ' bSupressOK stays True only when no error entry was added, so a file never gets both
            ' an error and MATCH.
            If bSupressOK = True Then
                iLastError += 1
                ReDim Preserve ErrorFiles(iLastError)
                ErrorFiles(iLastError).FileName = fiSource.Name
                ErrorFiles(iLastError).Error = FILE_COMAPRE_RESULT.MATCH
            End If

            fiSource.Refresh()
            fiInstalled.Refresh()
            fiSource = Nothing
            fiInstalled = Nothing

            Return bRes
        Catch exp As Exception
            'Close the StreamReader if exists
            If srPatern IsNot Nothing Then srPatern.Close()
            If srComfile IsNot Nothing Then srComfile.Close()

            'Critical error on file write
            MsgBox(exp.Message, MsgBoxStyle.Exclamation, Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Adds at most one entry, named after the installed file, and returns at the first source key
    ''' missing from the target. Only row names are compared, not values or comment lines. A source
    ''' header error raises a critical error and adds no entry. Passing bReportOK as False omits the
    ''' MATCH entry. Exceptions from the parsers are not caught here.
    ''' </summary>
    Private Function CompareStringtables(ByRef ErrorFiles() As FileError, ByVal sourceFile As String, ByVal installedFile As String, Optional ByVal bReportOK As Boolean = True) As Boolean
        'Compares source and target stringtables, checks if all source keys are in the target

        Dim fiSource As FileInfo = New FileInfo(sourceFile)
        Dim fiInstalled As FileInfo = New FileInfo(installedFile)
        Dim csvSource As CSVParser
        Dim csvInstalled As CSVParser
        Dim lastError As Integer

        If ErrorFiles Is Nothing Then
            lastError = -1
        Else
            lastError = ErrorFiles.GetUpperBound(0)
        End If

        'Check if the destination exists
        If fiInstalled.Exists = False Then
            lastError += 1
            ReDim Preserve ErrorFiles(lastError)
            ErrorFiles(lastError).FileName = fiInstalled.Name
            ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.NOT_INSTALLED
            Return False
        End If

        'Create the parsers
        csvSource = New CSVParser(fiSource)
        csvInstalled = New CSVParser(fiInstalled)

        'Check if the source csv is OK (has stringtable format)
        If csvSource.LastHeaderError <> CSVParser.CSV_HEADER_ERRORS.NO_ERROR Then
            'Debug Console files unmatch - error in installer script
            CriticalError(ERR_DC_FILES_CHECK)
            Return False
        End If

        'Check if the target csv is OK (has stringtable format)
        If csvInstalled.LastHeaderError <> CSVParser.CSV_HEADER_ERRORS.NO_ERROR Then
            'Header error in target file, return false and write patern into the errors array
            lastError += 1
            ReDim Preserve ErrorFiles(lastError)
            ErrorFiles(lastError).FileName = fiInstalled.Name
            ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.STRTBL_HEADER_ERROR
            Return False
        End If

        'CSV's seems to be both OK
        'Compare their keys, if the source have all its keys in the destination
        Dim sKey As String
        Dim aSourceKeys As String()
        Dim aInstKeys As String()
        aSourceKeys = csvSource.RowNames
        aInstKeys = csvInstalled.RowNames

        'Find if source keys matches those in the destination
        For Each sKey In aSourceKeys
            ' Array.IndexOf uses exact, case-sensitive string equality.
            If Array.IndexOf(aInstKeys, sKey) = -1 Then
                'Key not found
                'Return false
                lastError += 1
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).FileName = fiInstalled.Name
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.CONTENT_DIFFERS
                Return False
            End If
        Next

        'O.K.
        If bReportOK = True Then
            lastError += 1
            ReDim Preserve ErrorFiles(lastError)
            ErrorFiles(lastError).FileName = fiInstalled.Name
            ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.MATCH
        End If

        Return True
    End Function


    ''' <summary>
    ''' Removes the Debug Console keys and comment lines from the installed stringtable. Nothing is
    ''' removed when CompareStringtables finds a key missing, and that check adds an entry only on
    ''' failure. A missing target file returns False without an entry.
    ''' </summary>
    Private Function UninstallStringtable(ByRef ErrorFiles() As FileError) As Boolean
        'Perform uninstalation (deletion) of strings from the stringtable

        Dim bRes As Boolean
        Dim fiSource As FileInfo
        Dim fiInstalled As FileInfo
        Dim sKey As String
        Dim csvSource As CSVParser
        Dim csvInstalled As CSVParser
        Dim iLineNo As Integer
        Dim sCommentLine As String
        Dim lastError As Integer
        Dim aCommentLines As String()


        'Check if the target stringtable file exists
        If File.Exists(m_sMissDir & DefsFiles(1)) = False Then Return False

        fiSource = New FileInfo("Data/DebugConsole/" & DefsFiles(1))
        fiInstalled = New FileInfo(m_sMissDir & DefsFiles(1))

        'Perform compare the stringtables to see if the commands are there
        If ErrorFiles Is Nothing Then
            lastError = -1
        Else
            lastError = ErrorFiles.GetUpperBound(0)
        End If

        If CompareStringtables(ErrorFiles, fiSource.FullName, fiInstalled.FullName, False) = False Then
            'One of the commands or comment lines is not in the installed stringtables
            Return False
        End If

        'Create the parsers
        csvSource = New CSVParser(fiSource)
        csvInstalled = New CSVParser(fiInstalled)

        If csvInstalled.LastHeaderError <> CSVParser.CSV_HEADER_ERRORS.NO_ERROR Then
            'Header error in target file, return false
            Return False
        End If

        'CSV seems to be OK
        bRes = True

        'Delete each source string from the installed stringtable
        For Each sKey In csvSource.RowNames
            iLineNo = csvInstalled.FindRowName(sKey)
            If iLineNo = -1 Then
                'Key not found - removed earlier?
                bRes = False
            Else
                'Key Found - remove it
                csvInstalled.RemoveLine(iLineNo)
            End If
        Next

        'Delete each source comment line from the installed stringtable
        aCommentLines = csvSource.CommentLines
        ' Comment lines are not checked by CompareStringtables, so a missing one only turns the
        ' result False.
        For Each sCommentLine In aCommentLines
            iLineNo = csvInstalled.FindCommentLine(sCommentLine)
            If iLineNo = -1 Then
                'Comment line not found = removed earlier?
                bRes = False
            Else
                'Comment line found - removr it
                csvInstalled.RemoveLine(iLineNo)
            End If
        Next

        'Save the uninstalled stringtable
        If bRes = True Then
            ' The file is written in both cases, so the removals already made are kept.
            bRes = csvInstalled.CreateFile(fiInstalled.FullName, True)
        Else
            csvInstalled.CreateFile(fiInstalled.FullName, True)
        End If

        'return status
        Return bRes
    End Function


    ''' <summary>
    ''' Each entry is added with Result "OK" before its action and switched to "Failed" if the
    ''' action throws, so the list shows where installation stopped. The first failing copy ends the
    ''' step, and later files are neither copied nor listed. Existing files are overwritten.
    ''' </summary>
    Private Function InstallScripts(ByRef ErrorFiles() As FileError) As Boolean
        'Copies the script files into the mission folder
        Dim sFileName As String
        Dim diDirInfo As DirectoryInfo = New DirectoryInfo(m_sMissDir & MISS_DC_SCRIPT_DIR)
        Dim bRes As Boolean
        Dim lastError As Integer

        bRes = True

        'Get array length or default index array value
        If ErrorFiles Is Nothing Then
            lastError = -1
        Else
            lastError = ErrorFiles.GetUpperBound(0)
        End If

        'Try to create the scripts directory
        If diDirInfo.Exists = False Then
            Try

                lastError += 1
                'Redim the FileError array to accomodate one more item
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.CREATING_DIR
                ' Drops the trailing backslash for display: "DebugDLGScripts\" becomes
                ' "DebugDLGScripts".
                ErrorFiles(lastError).FileName = MISS_DC_SCRIPT_DIR.Substring(0, MISS_DC_SCRIPT_DIR.Length - 1)
                ErrorFiles(lastError).Result = "OK"

                'Create the directory
                diDirInfo.Create()
            Catch exp As Exception
                ErrorFiles(lastError).Result = "Failed"
                Return False
            End Try
        Else
            'Do nothing, directory already exists (we deleted the files before in Uninstall function)
            'Probably new version of DC with more scripts and possibly new folder in the future
        End If

        For Each sFileName In ScriptFiles
            Try

                lastError += 1
                'Redim the FileError array to accomodate one more item
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.INSTALLING
                ErrorFiles(lastError).FileName = sFileName
                ErrorFiles(lastError).Result = "OK"

                'Copy the script to the scripts dir
                File.Copy("Data\DebugConsole\DebugDLGScripts\" & sFileName, diDirInfo.FullName & "\" & sFileName, True)
            Catch exp As Exception
                ErrorFiles(lastError).Result = "Failed"
                Return False
            End Try
        Next

        Return bRes
    End Function


    ''' <summary>
    ''' If the mission file is absent, the source is copied. Otherwise the whole untrimmed source
    ''' text is appended in m_Enc, straight after the last existing character with no separator
    ''' added. UninstallDC must find that text again to remove it.
    ''' </summary>
    Private Function InstallDescription(ByRef ErrorFiles() As FileError) As Boolean
        'Install command descriptions

        Dim bRes As Boolean
        Dim srSource As StreamReader
        Dim swDestination As StreamWriter
        Dim lastError As Integer

        If Directory.Exists(m_sMissDir) = False Then Return False

        bRes = True

        'Get array size
        If ErrorFiles Is Nothing Then
            lastError = -1
        Else
            lastError = ErrorFiles.GetUpperBound(0)
        End If

        'Open description file - check if it exists
        If File.Exists(m_sMissDir & DefsFiles(0)) = False Then
            'Description file do not exists - simply copy the Debug Console description file there
            Try

                lastError += 1
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.INSTALLING
                ErrorFiles(lastError).FileName = DefsFiles(0)
                ErrorFiles(lastError).Result = "OK"

                File.Copy("Data\DebugConsole\" & DefsFiles(0), m_sMissDir & DefsFiles(0), True)
            Catch exp As Exception
                ErrorFiles(lastError).Result = "Failed"
                Return False
            End Try
            Return True
        End If

        'The description file already exists 
        'Read the Debug Console description file and append it after the regular description file
        Try
            lastError += 1
            ReDim Preserve ErrorFiles(lastError)
            ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.INSTALLING
            ErrorFiles(lastError).FileName = DefsFiles(0)
            ErrorFiles(lastError).Result = "OK"

            srSource = New StreamReader("Data\DebugConsole\" & DefsFiles(0), m_Enc)
            swDestination = New StreamWriter(m_sMissDir & DefsFiles(0), True, m_Enc)
            swDestination.Write(srSource.ReadToEnd)

            'Close the streams
            srSource.Close()
            swDestination.Close()
        Catch exp As Exception
            'close the readers
            If srSource IsNot Nothing Then srSource.Close()
            If swDestination IsNot Nothing Then swDestination.Close()
            ErrorFiles(lastError).Result = "Failed"
            Return False
        End Try

        Return bRes
    End Function


    ''' <summary>
    ''' A missing stringtable is copied from the source, and an existing one is merged and rewritten
    ''' in m_Enc. Returns False without an entry when the mission directory is missing.
    ''' </summary>
    Private Function InstallStringtable(ByRef ErrorFiles() As FileError) As Boolean
        'Install Stringtables

        Dim bRes As Boolean
        Dim di As DirectoryInfo
        Dim swDestination As StreamWriter


        'Check if the target directory exists
        If Directory.Exists(m_sMissDir) = False Then Return False

        bRes = True

        'Get array size
        Dim lastError As Integer
        If ErrorFiles Is Nothing Then
            lastError = -1
        Else
            lastError = ErrorFiles.GetUpperBound(0)
        End If

        'Open stringtable file - check if it exists
        If File.Exists(m_sMissDir & DefsFiles(1)) = False Then
            'Stringtable file do not exists - simply copy the Debug Console stringtable file there
            Try
                lastError += 1
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.INSTALLING
                ErrorFiles(lastError).FileName = DefsFiles(1)
                ErrorFiles(lastError).Result = "OK"

                File.Copy("Data\DebugConsole\" & DefsFiles(1), m_sMissDir & DefsFiles(1), True)
            Catch exp As Exception
                ErrorFiles(lastError).Result = "Failed"
                Return False
            End Try
        Else
            'The stringtable file already exists 
            'Create parser for the source file
            Try
                lastError += 1
                ReDim Preserve ErrorFiles(lastError)
                ErrorFiles(lastError).Error = FILE_COMAPRE_RESULT.INSTALLING
                ErrorFiles(lastError).FileName = DefsFiles(1)
                ErrorFiles(lastError).Result = "OK"

                Dim csvSourceParser As CSVParser
                Dim csvTranstlationParser As CSVParser
                Dim fiCreatedFile As FileInfo
                Dim sText As String
                csvSourceParser = New CSVParser(New FileInfo("Data/DebugConsole/" & DefsFiles(1)))
                csvTranstlationParser = New CSVParser(New FileInfo(m_sMissDir & DefsFiles(1)))

                ' When the existing stringtable has no valid header, the file is rebuilt in this
                ' order: the source header joined with ", ", then the existing content, then the
                ' Debug Console rows. The result is reparsed before writing, so it gains a
                ' stringtable header.
                If csvTranstlationParser.LastHeaderError <> CSVParser.CSV_HEADER_ERRORS.NO_ERROR Then
                    'There was a header error in the original stringtable file
                    'Write the source header, then the original file content and then add the debug command lines

                    sText = String.Join(", ", csvSourceParser.Header) & Environment.NewLine
                    sText = sText & csvTranstlationParser.CreateText(True) & Environment.NewLine
                    sText = sText & csvSourceParser.CreateText(True)

                    'Create the new parser instance from the text
                    Dim csvTargetParser As CSVParser = New CSVParser(sText.ToCharArray)
                    swDestination = New StreamWriter(m_sMissDir & DefsFiles(1), False, m_Enc)
                    swDestination.Write(csvTargetParser.CreateText(False))
                    swDestination.Close()
                Else
                    'Both files are valid
                    'Append all the lines of the source file after the last line of the target file
                    'and fill the fields of each string line according to the target header
                    Dim iTargetFreeLine As Integer
                    Dim iSourceHeadLine As Integer
                    Dim iSrcLne As Integer
                    Dim iField As Short
                    Dim sEnglishField As Short
                    Dim sCzechField As Short
                    Dim sCommentField As Short
                    Dim aFields() As String

                    sEnglishField = csvTranstlationParser.FindHeaderField("English")
                    sCzechField = csvTranstlationParser.FindHeaderField("Czech")
                    sCommentField = csvTranstlationParser.CommentFieldID
                    iTargetFreeLine = csvTranstlationParser.LinesCount
                    iSourceHeadLine = csvSourceParser.HeaderLineID

                    'Insert new lines to the translation csv parser
                    For iSrcLne = iTargetFreeLine To iTargetFreeLine + csvSourceParser.LinesCount - 1
                        If (iSrcLne - iTargetFreeLine) = iSourceHeadLine Then
                            'The line is the header line, simply insert an empty line
                            csvTranstlationParser.InsertLine(iSrcLne, String.Empty)
                        Else
                            'This line is no header,
                            'Name of the string must be inserted into the first field and the corresponding value must be set to English,Czech and the comment field
                            aFields = csvSourceParser.LineFields(iSrcLne - iTargetFreeLine)

                            'Add the string name to the CVS parser
                            csvTranstlationParser.InsertLine(iSrcLne, aFields(0))

                            'Add the comment and other fields
                            If csvSourceParser.LinesTypes(iSrcLne - iTargetFreeLine) = CSVParser.CSV_LINE_TYPES.STRING_SET Then
                                ' Source string lines are read as name, English, Czech, comment. A
                                ' source line lacking the field a target column needs throws here,
                                ' and the step reports Failed. Field 0 is skipped because the name
                                ' went in with InsertLine. Lines of any other type keep only their
                                ' first field.
                                For iField = 1 To csvTranstlationParser.FieldsCount - 1
                                    'Check the name of the field it has or just check if it is the comment field
                                    'Insert the corresponding fields into each field in the target file
                                    If iField = sEnglishField Then
                                        csvTranstlationParser.SetField(iSrcLne, iField, aFields(1))
                                    ElseIf iField = sCzechField Then
                                        csvTranstlationParser.SetField(iSrcLne, iField, aFields(2))
                                    ElseIf iField = sCommentField Then
                                        csvTranstlationParser.SetField(iSrcLne, iField, aFields(3))
                                    Else
                                        ' Every language column other than English, Czech and the
                                        ' comment gets the English text, so no column is left
                                        ' unset for the new keys.
                                        csvTranstlationParser.SetField(iSrcLne, iField, aFields(1))
                                    End If
                                Next
                            End If

                        End If
                    Next

                    'Once the target file has place for the messages, save it
                    swDestination = New StreamWriter(m_sMissDir & DefsFiles(1), False, m_Enc)
                    swDestination.Write(csvTranstlationParser.CreateText(False))
                    swDestination.Close()
                End If

                'Refresh the file info of the stringtables file
                fiCreatedFile = New FileInfo(m_sMissDir & DefsFiles(1))
                fiCreatedFile.Refresh()
                fiCreatedFile = Nothing
            Catch exp As Exception
                If swDestination IsNot Nothing Then swDestination.Close()
                ErrorFiles(lastError).Result = "Failed"
                Return False
            End Try
        End If

        'Refresh directory info for the mission directory
        di = New DirectoryInfo(m_sMissDir)
        di.Refresh()

        Return True
    End Function

End Class
