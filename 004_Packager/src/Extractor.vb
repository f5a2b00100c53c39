' Reads a packed archive whose header lists each entry's name, compression flag, sizes and
' timestamp, and writes each entry's data into a folder named after the archive. GetPackageInfo
' opens the file, uses the first byte to pick ReadHeader or ReadHeaderNoInfoSection, and fills the
' shared m_PkI. ExtractFiles calls GetPackageInfo and then reopens the file. For each requested
' entry it reads the bytes with GetFileData, decompresses them through Codecs when flagged, saves
' them, and can decode binarized content with DecodeBIN. m_FS is the single stream these methods
' share, and progress is reported through ExtractionStep. ExtractLDF separately reads one
' compressed text file with its own header.
Imports System.IO

Public Class Extractor

    ''' <summary>
    ''' States of the header reader; ReadHeaderNoInfoSection moves only through FILE_NAME,
    ''' COMPRESSION_IDENTIFIER and ENDING.
    ''' </summary>
    Private Enum HEADER_SECTIONS As Short
        UNKNOWN_SECTION = 0
        NULL_BYTE = 1
        INFO = 2
        FILE_NAME = 4
        COMPRESSION_IDENTIFIER = 8
        UNCOMPRESSED_FILE_SIZE = 16
        NO_NAME = 32
        DATA_SIZE = 64
        ENDING = 128
    End Enum

#Region "Constructor"
    ''' <summary>
    ''' Only stores the path; the file is first opened by GetPackageInfo, ExtractFiles or
    ''' ExtractLDF.
    ''' </summary>
    Public Sub New(ByVal packageFullName As String)
        m_PkI.PackageFullName = packageFullName
    End Sub
#End Region

    ''' <summary>
    ''' Raised by ExtractFiles; a handler can set bInterrupt to True, and ExtractFiles then stops
    ''' before the next entry.
    ''' </summary>
    Public Event ExtractionStep(ByVal iStepsCount As Integer, _
                                ByVal iStepsSum As Integer, _
                                ByVal sStepMessage As String, _
                                ByRef bInterrupt As Boolean)

#Region "Properties"
    ''' <summary>
    ''' Holds whatever the last GetPackageInfo call (direct or through ExtractFiles) left in m_PkI.
    ''' </summary>
    Public ReadOnly Property PackageInfo() As PACKAGE_INFO
        Get
            Return m_PkI
        End Get
    End Property
#End Region

#Region "Methods"

#Region "Public"

    ''' <summary>
    ''' DecodeBinaries is copied in first because PackageInfo is overwritten with m_PkI on return.
    ''' Returns False when the file cannot be opened, the header fails to parse or no entries were
    ''' found. Messages are appended after the entries already in Errors.
    ''' </summary>
    Public Function GetPackageInfo(ByRef PackageInfo As PACKAGE_INFO, Optional ByRef Errors As String() = Nothing) As Boolean
        m_PkI.DecodeBinaries = PackageInfo.DecodeBinaries
        Dim i As Integer
        ' i starts at the last used index, so each message goes to i+1; a Nothing or empty array
        ' starts at -1, so the first message lands at index 0.
        If Errors Is Nothing Then
            i = -1
        ElseIf Errors.GetLength(0) = 0 Then
            i = -1
        Else
            i = Errors.GetUpperBound(0)
        End If

        Try
            ' Drops any stream left over from an earlier call before LoadFile reopens and locks
            ' the file.
            CloseFile()
            LoadFile()
        Catch ex As Exception
            m_PkI.PackageType = PACKAGE_TYPES.UNKNOWN
            m_PkI.ErrorMessage = ex.Message
            GetPackageInfo = False
            i += 1
            ReDim Preserve Errors(i)
            Errors(i) = "Opening file failed : " & m_PkI.PackageFullName & Environment.NewLine & "Cannot access file." & Environment.NewLine & "Additional info : " & ex.Message
            GoTo Finish
        End Try

        Dim fi As New FileInfo(m_PkI.PackageFullName)

        ' Example: D:\m\pack.pbo gives D:\m\pack, the folder that receives the entries and that
        ' IsInsideExtractionPath checks targets against.
        m_PkI.ExtractionPath = fi.DirectoryName & "\" & fi.Name.Substring(0, fi.Name.LastIndexOf(fi.Extension))

        m_FS.Position = 0
        Try
            ' A zero first byte means an info block precedes the entry records; any other byte
            ' means the records start at offset 0.
            If m_FS.ReadByte() = 0 Then
                m_PkI.PackageType = PACKAGE_TYPES.OFP_INFO_SECTION
                ReadHeader()
            Else
                m_PkI.PackageType = PACKAGE_TYPES.OFP_NO_INFO_SECTION
                ReadHeaderNoInfoSection(0)
            End If
            m_PkI.ErrorMessage = "Success"
            GetPackageInfo = True
        Catch ex As Exception
            i += 1
            ReDim Preserve Errors(i)
            Errors(i) = "Reading header failed : " & ex.Message
            m_PkI.PackageType = PACKAGE_TYPES.UNKNOWN
            m_PkI.ErrorMessage = ex.Message
            GetPackageInfo = False
            GoTo Finish
        End Try

        If m_PkI.Files Is Nothing OrElse m_PkI.Files.GetLength(0) = 0 Then
            GetPackageInfo = False
            i += 1
            ReDim Preserve Errors(i)
            Errors(i) = "The PBO contains no data packed."
        Else
            i += 1
            ReDim Preserve Errors(i)
            Errors(i) = "Reading header completed successfully."
        End If

' Every path reaches this label, so the caller always gets m_PkI back and the stream ends up
' closed.
Finish:
        PackageInfo = m_PkI
        CloseFile()
    End Function

    ''' <summary>
    ''' Log built by ExtractFiles: index 0 is the title, and GetPackageInfo appends to it directly.
    ''' </summary>
    Private m_ExtractionErrors As String()
    ''' <summary>
    ''' Returns the number of entries saved, or -1 when the header could not be read. An empty
    ''' fileIDs list means every entry; otherwise only the listed indexes into Files are extracted,
    ''' in the given order. bAnyError is only ever set to True here.
    ''' </summary>
    Public Function ExtractFiles(ByRef PackageInfo As PACKAGE_INFO, _
                                 ByRef Errors As String(), _
                                 ByRef bAnyError As Boolean, _
                                 ByVal ParamArray fileIDs As Integer()) As Integer
        m_PkI.DecodeBinaries = PackageInfo.DecodeBinaries
        ReDim m_ExtractionErrors(0)
        Dim bInterrupt, bExtractAll, bCompressed As Boolean
        Dim c As Codecs
        Dim compressedBytes(), buffer() As Byte
        Dim i, j, checksum, realChecksum, iExtractedFilesCount, iBinariesDecodedCount, iFileToExtractCount As Integer

        m_ExtractionErrors(0) = "*** File extraction log : " & m_PkI.PackageFullName & " ***" & Environment.NewLine

        RaiseEvent ExtractionStep(100, 1, "Reading header...", bInterrupt)

        ' The log is passed ByRef, so the entries GetPackageInfo appends and the array it
        ' reallocates are kept here.
        If Not GetPackageInfo(PackageInfo, m_ExtractionErrors) OrElse PackageInfo.PackageType = PACKAGE_TYPES.UNKNOWN OrElse PackageInfo.Files Is Nothing Then
            i = m_ExtractionErrors.GetLength(0)
            ReDim Preserve m_ExtractionErrors(i)
            m_ExtractionErrors(i) = "The file header is missing or corrupted or of an unknown format."
            iExtractedFilesCount = -1
            bAnyError = True
        Else
            i = m_ExtractionErrors.GetLength(0)
            ReDim Preserve m_ExtractionErrors(i)
            m_ExtractionErrors(i) = m_PkI.HeaderInfoSection & Environment.NewLine

            ' Header reading closed the stream (the readers close their BinaryReader, which closes
            ' m_FS, and GetPackageInfo calls CloseFile), so it is reopened for the data reads.
            LoadFile()
            c = New Codecs

            ' iFileToExtractCount holds an upper bound, not a count: with 3 entries it is 2 and
            ' the loop runs j = 0 to 2.
            If fileIDs.GetLength(0) = 0 Then
                bExtractAll = True
                iFileToExtractCount = m_PkI.Files.GetUpperBound(0)
            Else
                iFileToExtractCount = fileIDs.GetUpperBound(0)
            End If

            Dim fi As FileInfo
            Dim pfi As PACKED_FILE_INFO
            Dim fileID As Integer
            For j = 0 To iFileToExtractCount
                ' Setting j to the bound plus one makes the final event report j+1 equal to its
                ' total, as after a complete loop.
                If bInterrupt Then
                    j = iFileToExtractCount + 1
                    Exit For
                End If

                ' bCompressed marks that this entry already logged a problem; while it is set, the
                ' OK line and binary decoding are skipped.
                bCompressed = False

                If bExtractAll Then
                    fileID = j
                Else
                    fileID = fileIDs(j)
                End If

                ' An index outside Files ends the whole loop; entries saved before it stay on disk
                ' and stay counted.
                Try
                    pfi = m_PkI.Files(fileID)
                Catch ex As Exception
                    i += 1
                    ReDim Preserve m_ExtractionErrors(i)
                    m_ExtractionErrors(i) = "Decompression failed : " & Environment.NewLine & _
                        "File ID was out of the possible extracted files range." & Environment.NewLine & _
                        "It was probably caused due some change in the PBO which has been made in the meantime the file has been cheked for decompression and the decompression itself." & Environment.NewLine
                    bAnyError = True
                    Exit For
                End Try

                ' With 3 entries, after the initial (100, 1) the events carry (4, 2), (4, 3) and
                ' (4, 4).
                RaiseEvent ExtractionStep(iFileToExtractCount + 2, j + 2, "Extracting file : " & pfi.PackedFullName, bInterrupt)

                If pfi.Compressed Then
                    If GetFileData(compressedBytes, fileID) = -1 Then
                        i += 1
                        ReDim Preserve m_ExtractionErrors(i)
                        m_ExtractionErrors(i) = "Error - File decompression failed : " & pfi.PackedFullName & Environment.NewLine & _
                            "Compressed data extraction failed. Probably the file header is corupted." & Environment.NewLine
                        bAnyError = True
                        bCompressed = True
                        Continue For
                    End If

                    ' DecompressionOFP returns the count of bytes it produced and outputs a
                    ' checksum. A count that differs from the header's UncompressedSize skips the
                    ' entry.
                    If c.DecompressionOFP(compressedBytes, buffer, checksum) <> pfi.UncompressedSize Then
                        i += 1
                        ReDim Preserve m_ExtractionErrors(i)
                        m_ExtractionErrors(i) = "Error - File decompression failed : " & pfi.PackedFullName & Environment.NewLine _
                            & "Decompressed bytes count doesn't match the number declared in the header." & Environment.NewLine
                        bAnyError = True
                        bCompressed = True
                        Continue For
                    End If

                    '*** CHECKSUM VERIFICATION ***
                    realChecksum = CalcChecksum(buffer)
                    ' A checksum mismatch only warns: the data is still saved and counted, but
                    ' bAnyError is raised and the OK line is suppressed.
                    If checksum <> realChecksum Then
                        i += 1
                        ReDim Preserve m_ExtractionErrors(i)
                        m_ExtractionErrors(i) = "Warning : " & pfi.PackedFullName & " file checksum failed" & Environment.NewLine & _
                            "Checksum declared = " & checksum.ToString & Environment.NewLine & _
                            "Checksum real = " & realChecksum.ToString & Environment.NewLine
                        bAnyError = True
                        bCompressed = True
                    End If
                Else
                    If GetFileData(buffer, fileID) = -1 Then
                        i += 1
                        ReDim Preserve m_ExtractionErrors(i)
                        m_ExtractionErrors(i) = "Error - File extraction failed : " & pfi.PackedFullName & Environment.NewLine & _
                            "Packed data extraction failed. Probably the file header is corupted." & Environment.NewLine
                        bAnyError = True
                        bCompressed = True
                        Continue For
                    End If
                End If

                '*** PBO file contains obfuscated/binarized data ***
                pfi.Encoded = IsEncoded(buffer)

                '*** Now we save the data extracted & decompressed to the actual location ***
                If Not SaveExtractedData(pfi, buffer) Then
                    i += 1
                    ReDim Preserve m_ExtractionErrors(i)
                    m_ExtractionErrors(i) = "Error - File saving failed : " & pfi.PackedFullName & Environment.NewLine & _
                        "The extracted file couldn't be saved. Probably the file already exists or is being used by another process." & Environment.NewLine
                    bAnyError = True
                    bCompressed = True
                Else
                    If Not bCompressed Then
                        i += 1
                        ReDim Preserve m_ExtractionErrors(i)
                        m_ExtractionErrors(i) = String.Format("Extracting file ({0}): {1} {2}", IIf(pfi.Compressed, "Comressed", "Not compressed"), pfi.PackedFullName, " .....OK")
                        ' Decoding reads the saved file back from disk, so it runs only after a
                        ' successful save, and a decoding failure does not lower the extracted
                        ' count.
                        If pfi.Encoded AndAlso m_PkI.DecodeBinaries Then
                            fi = New FileInfo(pfi.ExtractionDir & "\" & pfi.Name)
                            If fi.Exists Then
                                Dim b As Boolean
                                ' A .bin file, in any letter case, gets a .cpp written beside it;
                                ' any other extension is decoded over the file itself.
                                If fi.Extension.ToLower.CompareTo(".bin") = 0 Then
                                    b = DecodeBIN(fi.FullName)
                                Else
                                    b = DecodeBIN(fi.FullName, True)
                                End If
                                If b Then
                                    i += 1
                                    ReDim Preserve m_ExtractionErrors(i)
                                    m_ExtractionErrors(i) = "Decoding binary file : " & pfi.PackedFullName & " .....OK"
                                    iBinariesDecodedCount += 1
                                Else
                                    i += 1
                                    ReDim Preserve m_ExtractionErrors(i)
                                    m_ExtractionErrors(i) = "Error - decoding binary file failed : " & pfi.PackedFullName & Environment.NewLine
                                    bAnyError = True
                                End If
                            End If
                        End If
                    End If
                    ' Counted on a successful save even if a checksum warning was logged for this
                    ' entry.
                    iExtractedFilesCount += 1
                End If
            Next
        End If

        ' j+1 here equals the total after a full or interrupted loop, so a handler sees the run as
        ' finished.
        If bAnyError = False Then
            i += 1
            ReDim Preserve m_ExtractionErrors(i)
            m_ExtractionErrors(i) = "Extraction result : Success"
            RaiseEvent ExtractionStep(iFileToExtractCount + 2, j + 1, "Extraction completed sucessfully.", bInterrupt)
        Else
            i += 1
            ReDim Preserve m_ExtractionErrors(i)
            m_ExtractionErrors(i) = "Extraction result : Some errors occured"
            RaiseEvent ExtractionStep(iFileToExtractCount + 2, j + 1, "Extraction was not completed sucessfully. Check the LOG file.", bInterrupt)
        End If

        i += 1
        ReDim Preserve m_ExtractionErrors(i)
        ' The -1 used for an unreadable header is shown as 0.
        m_ExtractionErrors(i) = Environment.NewLine & "Number of extracted files : " & IIf(iExtractedFilesCount = -1, "0", iExtractedFilesCount.ToString)

        If m_PkI.DecodeBinaries Then
            i += 1
            ReDim Preserve m_ExtractionErrors(i)
            m_ExtractionErrors(i) = "Number of decoded binary files : " & iBinariesDecodedCount.ToString
        End If

        CloseFile()

        ' Errors receives the array before the field is cleared, so clearing the field leaves the
        ' caller's log intact.
        Errors = m_ExtractionErrors

        compressedBytes = Nothing
        buffer = Nothing
        c = Nothing
        m_ExtractionErrors = Nothing
        GC.Collect()

        Return iExtractedFilesCount
    End Function

    ''' <summary>
    ''' Returns the decompressed text, decoded with the system default ANSI code page. Returns
    ''' Nothing if the file is missing, its title does not match or the decompressed size differs.
    ''' </summary>
    Public Function ExtractLDF() As String
        ' Opens m_FS directly, without the lock that LoadFile takes.
        Dim fi As New FileInfo(m_PkI.PackageFullName)
        If Not fi.Exists Then Return Nothing

        m_FS = New FileStream(m_PkI.PackageFullName, FileMode.Open, FileAccess.Read)

        Dim decodedBytes() As Byte
        Dim encodedBytes() As Byte
        Dim checksum As Integer
        ' ReadLDFHeader leaves m_FS just past the size field: one zero byte, the 31-byte title and
        ' 4 size bytes, so the body starts at offset 36.
        Dim iDecodedBytesCount As Integer = ReadLDFHeader()

        If iDecodedBytesCount = -1 Then
            CloseFile()
            Return Nothing
        End If

        Dim encoder As New Codecs
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim strLdf As String
        Try
            ' The buffer takes every remaining byte; for a 1000-byte file that is 964 bytes of
            ' compressed body.
            ReDim encodedBytes(CInt(m_FS.Length - m_FS.Position) - 1)
            m_FS.Read(encodedBytes, 0, CInt(m_FS.Length - m_FS.Position))
            ' Exit Try leaves strLdf as Nothing, which is what the caller receives.
            If iDecodedBytesCount <> encoder.DecompressionLZ77(encodedBytes, decodedBytes, checksum) Then
                Exit Try
            End If
            strLdf = New String(encoding.GetChars(decodedBytes))
        Catch ex As Exception

        End Try

        encodedBytes = Nothing
        decodedBytes = Nothing
        encoder = Nothing
        CloseFile()
        GC.Collect()

        Return strLdf
    End Function

    ''' <summary>
    ''' Only the first five bytes are compared; Nothing or anything shorter counts as not encoded.
    ''' </summary>
    Public Function IsEncoded(ByVal data() As Byte) As Boolean
        If data Is Nothing OrElse data.Length < 5 Then Return False
        '*** Here we check the ArmA encoded file signature (0x00 0x72 0x61 0x50 0x04) ***
        If data(0) <> &H0 Then Return False
        If data(1) <> &H72 Then Return False
        If data(2) <> &H61 Then Return False
        If data(3) <> &H50 Then Return False
        If data(4) <> &H4 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Writes the decoded output to a new .cpp file next to the input; with bKeepExtension the
    ''' output then replaces the input under its original name. Returns False if the input is
    ''' missing, the signature differs or decoding fails.
    ''' </summary>
    Public Function DecodeBIN(ByVal fileFullName As String, Optional ByVal bKeepExtension As Boolean = False) As Boolean
        ' Nothing or an empty name falls back to the package file itself.
        If fileFullName Is Nothing OrElse fileFullName.Length = 0 Then fileFullName = m_PkI.PackageFullName
        Dim fi As New FileInfo(fileFullName)
        If Not fi.Exists Then Return False

        Dim encoder As Codecs, i As Integer
        ' Example: D:\m\pack\config.bin gives D:\m\pack\config, so the output is config.cpp.
        Dim fileDestination As String = fi.FullName.Substring(0, fi.FullName.LastIndexOf(fi.Extension))
        Dim strFile As String = fileDestination & ".cpp"
        ' An existing output is never overwritten: config.cpp taken gives config_1.cpp, then
        ' config_2.cpp, and so on.
        While File.Exists(strFile)
            i += 1
            strFile = fileDestination & "_" & i.ToString & ".cpp"
        End While
        encoder = New Codecs

        Dim fs As FileStream
        Dim fsDest As FileStream
        Dim bRes As Boolean
        Try
            fs = New FileStream(fileFullName, FileMode.Open)
            fs.Lock(0, fs.Length)
            ' The first byte is skipped unchecked and the next four must match; a mismatch jumps
            ' to Cleanup with bRes still False.
            fs.ReadByte()
            If fs.ReadByte <> &H72 Then GoTo Cleanup
            If fs.ReadByte <> &H61 Then GoTo Cleanup
            If fs.ReadByte <> &H50 Then GoTo Cleanup
            If fs.ReadByte <> &H4 Then GoTo Cleanup

            ' Decoding starts at offset 8, past the four checked bytes and the three that follow
            ' them.
            fs.Position = 8
            fsDest = New FileStream(strFile, FileMode.OpenOrCreate)
            bRes = encoder.BinDecoder(fs, fsDest)

        Catch ex As Exception
            bRes = False
        End Try

Cleanup:

        ' Wrapped in Try because fs is Nothing when the open failed, and Unlock would then throw.
        Try
            fs.Unlock(0, fs.Length)
        Catch ex As Exception

        End Try
        If Not fs Is Nothing Then fs.Close()
        If Not fsDest Is Nothing Then fsDest.Close()
        fs = Nothing
        fsDest = Nothing

        ' The copy overwrites the original with the decoded content and the .cpp is deleted; this
        ' happens only when decoding succeeded.
        If bKeepExtension Then
            If bRes Then
                Dim fiTmp As New FileInfo(strFile)
                fiTmp.CopyTo(fi.FullName, True)
                fiTmp.Delete()
            End If
        End If
        GC.Collect()

        Return bRes
    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Throws FileNotFoundException if the path is gone. Locks the whole file against other
    ''' processes until CloseFile; not on Unix, where Mono cannot lock a read-only stream.
    ''' </summary>
    Private Sub LoadFile()
        If Not File.Exists(m_PkI.PackageFullName) Then Throw New FileNotFoundException("File doesn't exist in the specified location.", "filePath")
        m_FS = New FileStream(m_PkI.PackageFullName, FileMode.Open, FileAccess.Read)
        If Environment.OSVersion.Platform <> PlatformID.Unix Then m_FS.Lock(0, m_FS.Length)
    End Sub

    ''' <summary>
    ''' Setting the field to Nothing makes repeated calls harmless; GetPackageInfo calls this both
    ''' before and after reading.
    ''' </summary>
    Private Sub CloseFile()
        If Not m_FS Is Nothing Then m_FS.Close()
        m_FS = Nothing
    End Sub

    ''' <summary>
    ''' Starts past the zero first byte. The layout is a 4-byte tag, 16 skipped bytes, 7 text bytes,
    ''' a zero byte, 15 text bytes and a zero Int16, so the records begin at offset 46. Any mismatch
    ''' closes the reader, and with it m_FS, and throws FileHeaderErrorException, which
    ''' GetPackageInfo catches.
    ''' </summary>
    Private Sub ReadHeader()
        m_FS.Position = 1

        Dim br As BinaryReader
        Dim encoding As System.Text.Encoding
        encoding = System.Text.Encoding.Default
        br = New BinaryReader(m_FS, encoding)
        If br.ReadInt32 = &H56657273 Then 'Request sequence "sreV" (73h 72h 65h 56h)
            br.ReadInt64()  'Protect 64 bit allignement of the following data
            br.ReadInt64()  'Protect 64 bit allignement of the following data

            ' The two texts are joined as "first: second" and written to the log by ExtractFiles.
            m_PkI.HeaderInfoSection = New String(encoding.GetChars(br.ReadBytes(7))) & ": "
            If br.ReadByte() <> 0 Then
                br.Close()
                Throw New FileHeaderErrorException(m_PkI.PackageFullName)
            End If

            m_PkI.HeaderInfoSection &= New String(encoding.GetChars(br.ReadBytes(15)))
            If br.ReadInt16 <> 0 Then
                br.Close()
                Throw New FileHeaderErrorException(m_PkI.PackageFullName)
            End If

            ReadHeaderNoInfoSection(CInt(m_FS.Position))
        Else
            br.Close()
            Throw New FileHeaderErrorException(m_PkI.PackageFullName)
        End If
    End Sub

    ''' <summary>
    ''' Each record is a zero-terminated name followed by five Int32 values: identifier, size or
    ''' unused, one skipped, timestamp and data size. A zero byte in place of the next name ends the
    ''' list. Files starts with one element and grows by one per record, in header order, which is
    ''' the order of the data blocks.
    ''' </summary>
    Private Sub ReadHeaderNoInfoSection(ByVal startingPosition As Integer)
        Dim hs As HEADER_SECTIONS
        hs = HEADER_SECTIONS.FILE_NAME

        Dim encoding As System.Text.Encoding
        encoding = System.Text.Encoding.Default

        m_FS.Position = startingPosition
        Dim br As BinaryReader
        br = New BinaryReader(m_FS)
        Dim t As Byte
        ReDim m_PkI.Files(0)
        Dim fileID As Integer
        Dim tmp As Integer
        Dim loopCounter As Integer
        Dim fi As FileInfo
        Do While br.BaseStream.Position < br.BaseStream.Length
            Select Case hs
                Case HEADER_SECTIONS.FILE_NAME
                    t = br.ReadByte
                    If t = 0 Then 'Null Byte
                        ' Example: ExtractionPath D:\m\pack and name data\a.txt give ExtractionDir
                        ' D:\m\pack\data and Name a.txt.
                        fi = New FileInfo(m_PkI.ExtractionPath & "\" & m_PkI.Files(fileID).PackedFullName)
                        m_PkI.Files(fileID).ExtractionDir = fi.DirectoryName
                        m_PkI.Files(fileID).Name = fi.Name
                        hs = HEADER_SECTIONS.COMPRESSION_IDENTIFIER
                    Else
                        ' Each byte becomes one character through Chr, which maps through the
                        ' system ANSI code page.
                        m_PkI.Files(fileID).PackedFullName &= Chr(t)
                    End If

                Case HEADER_SECTIONS.COMPRESSION_IDENTIFIER
                    ' 1131442803 (&H43707273) = compressed
                    ' 72376690 (&H4506172) = encoded

                    loopCounter = br.ReadInt32
                    ' Only for the compressed identifier is the next Int32 kept, as
                    ' UncompressedSize; otherwise it is read and dropped so the record stays
                    ' aligned.
                    If loopCounter = &H43707273 Then
                        m_PkI.Files(fileID).Compressed = True
                        m_PkI.Files(fileID).UncompressedSize = br.ReadInt32
                    ElseIf loopCounter = &H4506172 Then
                        m_PkI.Files(fileID).Encoded = True
                        br.ReadInt32()
                    Else
                        br.ReadInt32()
                    End If

                    br.ReadInt32()
                    m_PkI.Files(fileID).FileTimeStamp = br.ReadInt32()
                    m_PkI.Files(fileID).DataSize = br.ReadInt32()

                    ' This byte is either the first byte of the next name, carried into the new
                    ' element, or the zero that starts the closing record.
                    t = br.ReadByte
                    If t = 0 Then 'Null Byte --> Last packed file
                        tmp = 1
                        hs = HEADER_SECTIONS.ENDING
                    Else
                        fileID += 1
                        ReDim Preserve m_PkI.Files(fileID)
                        m_PkI.Files(fileID).PackedFullName &= Chr(t)
                        hs = HEADER_SECTIONS.FILE_NAME
                    End If

                Case HEADER_SECTIONS.ENDING
                    ' After the closing record's 20 bytes, the position is where the data blocks
                    ' begin; GetFileData measures every entry's offset from HeaderLength.
                    br.ReadBytes(20)    'Skip the number of last (zero-length) files ?
                    m_PkI.HeaderLength = CInt(br.BaseStream.Position)
                    Exit Do

            End Select
        Loop
        ' Closing the reader closes m_FS too.
        br.Close()
    End Sub

    ''' <summary>
    ''' Returns the declared decompressed size, or -1 if the first byte is not zero or the title
    ''' differs. The reader is dropped, not closed, so m_FS stays open at the body for ExtractLDF.
    ''' </summary>
    Private Function ReadLDFHeader() As Integer
        Dim br As BinaryReader
        Dim encoding As System.Text.Encoding
        Dim iRes As Integer = -1

        encoding = System.Text.Encoding.Default
        m_FS.Position = 0
        br = New BinaryReader(m_FS)
        If br.ReadByte() = 0 Then
            Dim strTmp As String = New String(encoding.GetChars(br.ReadBytes("OFPMDE Language Definition File".Length)))
            If strTmp.CompareTo("OFPMDE Language Definition File") = 0 Then
                iRes = br.ReadInt32()
            End If
        End If
        br = Nothing

        Return iRes
    End Function

    ''' <summary>
    ''' The sum of the byte values, kept to its low 32 bits; e.g. 1, 2 and 255 give 258. Nothing
    ''' gives -1 and an empty array gives 0.
    ''' </summary>
    Private Function CalcChecksum(ByVal decompressedBytes() As Byte) As Integer
        Dim ret As Long

        If decompressedBytes Is Nothing Then Return -1
        If decompressedBytes.GetLength(0) = 0 Then Return 0

        For i As Integer = 0 To decompressedBytes.GetUpperBound(0)
            ret += decompressedBytes(i)
        Next

        decompressedBytes = Nothing

        Return BitConverter.ToInt32(BitConverter.GetBytes(ret), 0)
    End Function

    ''' <summary>
    ''' The offset is HeaderLength plus the DataSize of every earlier entry. With HeaderLength 100
    ''' and sizes 10, 20 and 30, entry 2 starts at 130 and 30 bytes are read. Returns that offset,
    ''' or -1 if any step throws.
    ''' </summary>
    Private Function GetFileData(ByRef data() As Byte, ByVal fileID As Integer) As Integer
        Dim ret As Integer

        ' An empty entry returns 0, not -1, so ExtractFiles treats it as a success and saves an
        ' empty file.
        If m_PkI.Files(fileID).DataSize = 0 Then
            ReDim data(-1)
            Return 0
        End If

        ret = m_PkI.HeaderLength
        Dim i As Integer

        Try
            ReDim data(m_PkI.Files(fileID).DataSize - 1)
            For i = 0 To fileID - 1
                ret += m_PkI.Files(i).DataSize
            Next

            m_FS.Position = ret
            ' When the loop ends, i equals fileID, so this reads the requested entry's size.
            m_FS.Read(data, 0, m_PkI.Files(i).DataSize)
            Return ret
        Catch ex As Exception
            ret = -1
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Returns False without writing when the target resolves outside ExtractionPath or any file
    ''' step throws; ExtractFiles logs both cases as a save failure.
    ''' </summary>
    Private Function SaveExtractedData(ByVal pfi As PACKED_FILE_INFO, ByVal decompressedBytes() As Byte) As Boolean
        Try
            Dim fi As New FileInfo(pfi.ExtractionDir & "\" & pfi.Name)
            If Not IsInsideExtractionPath(fi.FullName) Then
                decompressedBytes = Nothing
                Return False
            End If
            If Not Directory.Exists(m_PkI.ExtractionPath) Then Directory.CreateDirectory(m_PkI.ExtractionPath)
            If Not Directory.Exists(pfi.ExtractionDir) Then Directory.CreateDirectory(pfi.ExtractionDir)
            Using fs As New FileStream(pfi.ExtractionDir & "\" & pfi.Name, FileMode.OpenOrCreate, FileAccess.Write)
                ' OpenOrCreate keeps an existing file's bytes, so SetLength cuts a longer old file
                ' to the new length.
                fs.SetLength(decompressedBytes.GetLength(0))
                fs.Write(decompressedBytes, 0, decompressedBytes.GetLength(0))
                fs.Close()
            End Using
            ' A zero timestamp leaves the write time as set by the write itself.
            If pfi.FileTimeStamp <> 0 Then fi.LastWriteTime = DateTimeFromUnixTimeStamp(pfi.FileTimeStamp, True)
            decompressedBytes = Nothing
            GC.Collect()
            Return True
        Catch ex As Exception
            decompressedBytes = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both paths go through GetFullPath, so ".." segments are resolved: D:\m\pack\..\x.txt becomes
    ''' D:\m\x.txt and is rejected. The added separator keeps D:\m\pack2\a from matching D:\m\pack.
    ''' The length test rejects the folder itself, and the prefix is compared ignoring case.
    ''' </summary>
    Private Function IsInsideExtractionPath(ByVal fullName As String) As Boolean
        Dim basePath As String = Path.GetFullPath(m_PkI.ExtractionPath)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString) Then basePath &= Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(fullName)
        Return target.Length > basePath.Length AndAlso String.Compare(target, 0, basePath, 0, basePath.Length, True) = 0
    End Function
#End Region

#End Region

#Region "Private variables"
    ''' <summary>
    ''' The one stream shared by the header readers, GetFileData and ExtractLDF, opened by LoadFile
    ''' or ExtractLDF and released by CloseFile.
    ''' </summary>
    Private m_FS As FileStream
    ''' <summary>
    ''' Package state: path, type, extraction folder, header length and entry list, filled by
    ''' GetPackageInfo and read by the extraction methods.
    ''' </summary>
    Private m_PkI As PACKAGE_INFO
#End Region

End Class
