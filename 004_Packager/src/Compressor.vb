' Builds a packed archive file in a chosen folder, either from a list of files or, through
' CompressLDF, from a single file compressed with LZ77. CompressFolder writes a header entry and
' then one entry per file to the output stream. Meanwhile each file's bytes, compressed or raw, go
' to a temporary file, and only after the closing header entry are those bytes copied onto the
' output. Progress is reported through the CompressionStep event, whose ByRef flag lets a handler
' stop the run. Both public methods reset all state first and close every stream at the end, and
' CompressFolder hands back its accumulated log.
Imports System.Text
Imports System.IO
Imports Microsoft.VisualBasic


Public Class Compressor

#Region "Members"

    ''' <summary>
    ''' Package description supplied by the constructor: ExtractionPath plus each entry's
    ''' PackedFullName gives a source file's path, and Name gives the output file name.
    ''' </summary>
    Private m_PkI As modGlb.PACKAGE_INFO

    ''' <summary>
    ''' Holds file bodies while the header entries are still being written, because the data can
    ''' only be appended after the whole header is complete.
    ''' </summary>
    Private m_TempFile As FileStream
    Private m_TempFileColl As System.CodeDom.Compiler.TempFileCollection


    Private m_PBO As FileStream
    Private m_bwPBO As BinaryWriter

    Private m_sSaveDir As String 'Directory to save uncompressed and compressed mission 

    ''' <summary>
    ''' Log of both progress messages and errors, grown one slot at a time by AddError;
    ''' m_iErrorsUBound is the last used index, -1 when empty.
    ''' </summary>
    Private m_CompressionErrors() As String 'file compressing errors
    Private m_iErrorsUBound As Integer

    ''' <summary>
    ''' Count of files whose entries were written, or -1 when CompressFolder fails before packing.
    ''' </summary>
    Private m_CompressedFiles As Integer

    Private m_iHeaderLen As Integer

    'Progress (event-based)
    Private m_iProgressStepsCount As Integer 'Number of progress steps
    Private m_iProgressSteps As Integer = 0        'Current progress step
    ''' <summary>
    ''' Passed ByRef to CompressionStep so a handler can set it True; each stage checks it right
    ''' after raising the event and returns False.
    ''' </summary>
    Private m_bInterrupt As Boolean = False ' Send this by reference

#End Region

#Region "Events"

    ''' <summary>
    ''' iStepsCount is the total number of planned steps and iStepsSum is the current step.
    ''' </summary>
    Public Event CompressionStep(ByVal iStepsCount As Integer, ByVal iStepsSum As Integer, ByVal sStepMessage As String, ByRef bInterrupt As Boolean)

#End Region

#Region "Constructors"

    'Constructor 
    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <param name="packageInfo">Minimun data for mission compressing</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal packageInfo As PACKAGE_INFO)
        m_PkI = packageInfo
        m_iErrorsUBound = -1
    End Sub
#End Region

#Region "MFM"

    ''' <summary>
    ''' Create PBO Mission from files
    ''' </summary>
    ''' <param name="SaveDir">Directory to save compressed mission file</param>
    ''' <param name="Errors">Array whe errors are returned</param>
    ''' <returns>Number of compressed files</returns>
    Public Function CompressFolder(ByVal SaveDir As String, Optional ByRef Errors() As String = Nothing) As Integer
        ' Starts from a clean log and clean progress counters so a second call on the same
        ' instance inherits nothing.
        ResetVars()

        If Directory.Exists(SaveDir) Then
            m_sSaveDir = SaveDir
        Else
            AddError("Can't save PBO file to the folder specified [" & SaveDir & "]")
            m_CompressedFiles = -1
            ' Skips all file creation and goes straight to returning the log and closing whatever
            ' is open.
            GoTo CompressionEnd
        End If

        If Not CreatePBOFile() Then
            AddError("Can't create PBO file. The directory " & Environment.NewLine & m_sSaveDir & Environment.NewLine & "is probably write-protected.")
            m_CompressedFiles = -1
        ElseIf Not CreateTempFile() Then
            AddError("Can't create temporary file")
            m_CompressedFiles = -1
        Else

            ' From here on the log also records successes, so callers get a full packaging report
            ' rather than only failures.
            AddError("*** Mission packaging log : " & m_PkI.ExtractionPath & " ***")
            AddError(String.Empty)

            If Not CreateHeaderInfoSection() Then
                AddError("PBO header creation failed.")
                m_CompressedFiles = -1
            Else
                AddError("PBO header created successfully")

                ' PackFiles sets m_CompressedFiles through its ByRef parameter, so after a partial
                ' failure the count holds only the files whose entries were written.
                Dim bResult As Boolean = PackFiles(m_CompressedFiles)

                If bResult = True Then
                    AddError("Packaging result : Success")
                Else
                    AddError("Packaging result : Some errors has occured.")
                End If

                AddError(String.Empty)
                AddError("Number of packed files : " & CStr(m_CompressedFiles))
            End If
        End If

CompressionEnd:
        ' The caller keeps this array reference even though ResetVars below sets the field to
        ' Nothing.
        Errors = Me.m_CompressionErrors
        CompressFolder = m_CompressedFiles

        CloseFiles()
        ResetVars()
        GC.Collect()
    End Function

#End Region


#Region "LDF"

    ''' <summary>
    ''' Create PBO Addon from LDF file
    ''' </summary>
    ''' <param name="SaveDirFullName">The directory where the packed LDF will be saved</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompressLDF(ByVal SaveDirFullName As String) As Boolean
        ' Reports only True or False and keeps no log for the caller; only the first entry of
        ' Files is packed.
        ResetVars()

        CompressLDF = False

        Dim codec As New Codecs
        Dim pq() As Byte
        Dim ldf() As Byte
        Dim fs As FileStream = Nothing

        Try
            If Not Directory.Exists(SaveDirFullName) Then
                ' Creating the missing folder lets CreatePBOFile's existence check pass.
                Directory.CreateDirectory(SaveDirFullName)
            End If

            m_sSaveDir = SaveDirFullName

            ' If the output cannot be opened, m_bwPBO stays Nothing, so the Write below throws and
            ' the Catch returns False.
            CreatePBOFile()

            CreateLDFHeader()

            fs = New FileStream(m_PkI.ExtractionPath & "\" & m_PkI.Files(0).PackedFullName, FileMode.Open, FileAccess.Read)

            ' After the header the output holds a 4-byte original length followed by the LZ77
            ' bytes.
            m_bwPBO.Write(CInt(fs.Length)) 'size uncompressed
            ReDim ldf(fs.Length - 1)
            fs.Read(ldf, 0, fs.Length)

            fs.Close()

            ' A result of -1 means failure; the output then keeps the header and length but no
            ' data, and the function returns False.
            If codec.CompressionLZ77(ldf, pq) > -1 Then
                m_bwPBO.Write(pq)
                CompressLDF = True
            End If

        Catch ex As Exception
            CompressLDF = False
        End Try

        If fs IsNot Nothing Then fs.Close()
        fs = Nothing

        pq = Nothing
        ldf = Nothing

        codec = Nothing

        CloseFiles()
        ResetVars()
        GC.Collect()

    End Function

#End Region

#Region "Pack files"
    ''' <summary>
    ''' Pack the files into PBO. One file by one !
    ''' </summary>
    ''' <param name="iCompressedFilesCount"></param>
    ''' <returns></returns>
    Private Function PackFiles(ByRef iCompressedFilesCount As Integer) As Boolean

        ' Set when any single file fails; packing continues with the next file, but the overall
        ' result becomes False.
        Dim bw As Boolean

        iCompressedFilesCount = 0

        ' When Files is Nothing or empty, the result is False with a zero count, and no closing
        ' header entry is written.
        If m_PkI.Files Is Nothing OrElse m_PkI.Files.GetLength(0) = 0 Then
            AddError("No file that could be packed has been found.")
            Return False
        End If

        Dim enc As Encoding = Encoding.Default
        Dim size As Integer
        Dim iUncompressedSize, iCompressedSize As Integer

        Try

            For Each pfi As PACKED_FILE_INFO In m_PkI.Files
                m_iProgressSteps += 1

                ' One progress step per file. With 3 files the total is 5: the header takes step
                ' 1, the files take steps 2 to 4, and the data copy takes step 5.
                RaiseEvent CompressionStep(m_iProgressStepsCount, m_iProgressSteps, "Packaging file : " & pfi.PackedFullName, m_bInterrupt)

                If m_bInterrupt Then Return False

                ' A result of -1 means the file was missing or unreadable, and no header entry is
                ' written for it.
                size = PackFileBytes(pfi, iUncompressedSize, iCompressedSize)

                If size = -1 Then
                    bw = True
                Else


                    ' Each entry is laid out as the name bytes in Encoding.Default, a null, a
                    ' 4-byte method tag, a 4-byte original size, 4 zero bytes, a 4-byte timestamp
                    ' and a 4-byte stored size, all little-endian through BinaryWriter.
                    Me.m_bwPBO.Write(enc.GetBytes(pfi.PackedFullName.ToCharArray))
                    Me.m_bwPBO.Write(CByte(0))      ' write a null terminator
                    If pfi.Compressed Then
                        Me.m_bwPBO.Write(CInt(1131442803)) 'write 'Cprs'
                        Me.m_bwPBO.Write(iUncompressedSize) 'write original size
                    Else
                        ' Uncompressed entries carry zeros for both the method tag and the
                        ' original size, written as one 8-byte value.
                        Me.m_bwPBO.Write(CLng(0))       ' these 8 bytes are the packing method and original size
                    End If

                    Me.m_bwPBO.Write(CInt(0))              ' 4 bytes of crap
                    Me.m_bwPBO.Write(CInt(pfi.FileTimeStamp))

                    ' For uncompressed files this equals the original size; for compressed ones it
                    ' is the value CompressionOFP returned.
                    Me.m_bwPBO.Write(iCompressedSize)

                    If pfi.Compressed Then
                        AddError("Packing file (Compressed): " & m_PkI.ExtractionPath & "\" & pfi.PackedFullName & " ..... OK")
                    Else
                        AddError("Packing file (Not compressed): " & m_PkI.ExtractionPath & "\" & pfi.PackedFullName & " ..... OK")
                    End If

                    ' Empty source files, for which PackFileBytes returns 0, still get an entry
                    ' with sizes of zero and are counted as packed.
                    iCompressedFilesCount += 1

                End If
            Next

            'This ends header
            Me.m_bwPBO.Write(CByte(0))
            ' The closing entry has an empty name, the same tag and 16 zero bytes, matching the 20
            ' bytes that follow a file entry's name.
            Me.m_bwPBO.Write(CInt(1131442803)) 'Cprs
            Me.m_bwPBO.Write(CLng(0))
            Me.m_bwPBO.Write(CLng(0))

            ' so we have a completely finished header, now we need to append the compressed data
            ' onto the file

            m_iProgressSteps += 1
            ' Final progress step; an interrupt here leaves the header written but no data copied.
            RaiseEvent CompressionStep(m_iProgressStepsCount, m_iProgressSteps, "Writing data ", m_bInterrupt)
            If m_bInterrupt Then Return False


            Dim Buffer() As Byte 'Storing file in memory
            ' The whole temp file is loaded into one array, so its length bounds memory use.
            ' Writing straight to m_PBO places the data after the header because both writers
            ' share that stream.
            ReDim Buffer(m_TempFile.Length - 1)
            m_TempFile.Position() = 0
            m_TempFile.Read(Buffer, 0, m_TempFile.Length)
            m_PBO.Write(Buffer, 0, m_TempFile.Length)
            Buffer = Nothing
            GC.Collect()

            Return Not bw

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get byte data for one file. write temp data to temp file
    ''' </summary>
    ''' <param name="pfi">Information for the file.</param>
    ''' <param name="iUncompressedSize"> </param>
    ''' <param name="iCompressedSize"> </param>
    ''' <returns></returns>
    Private Function PackFileBytes(ByVal pfi As PACKED_FILE_INFO, ByRef iUncompressedSize As Integer, ByRef iCompressedSize As Integer) As Integer
        ' Both sizes stay 0 when the file is missing, empty or fails to read.
        iUncompressedSize = 0
        iCompressedSize = 0

        If Not IO.File.Exists(m_PkI.ExtractionPath & "\" & pfi.PackedFullName) Then
            AddError("File not exists : " & m_PkI.ExtractionPath & "\" & pfi.PackedFullName)
            PackFileBytes = -1
            Exit Function
        End If

        Dim pq() As Byte 'bytes of the file
        Dim fs As New FileStream(m_PkI.ExtractionPath & "\" & pfi.PackedFullName, FileMode.Open, FileAccess.Read)

        ' A zero-length file is only logged as a warning and returns 0, writing nothing to the
        ' temp file.
        If fs.Length = 0 Then
            AddError("Warning !!! : File [" & m_PkI.ExtractionPath & "\" & pfi.PackedFullName & "] has a size of NULL")
            PackFileBytes = 0
        Else

            Try

                If pfi.Compressed Then
                    Dim rv() As Byte 'bytes of the file
                    ReDim rv(fs.Length - 1)
                    fs.Read(rv, 0, fs.Length)

                    Dim codec As New Codecs
                    ' The compressed size is taken from CompressionOFP's return value, while the
                    ' bytes appended to the temp file and this function's result come from pq's
                    ' length.
                    iCompressedSize = codec.CompressionOFP(rv, pq) 'compress with OFP codec
                    codec = Nothing
                    GC.Collect()

                Else
                    ReDim pq(fs.Length - 1)
                    fs.Read(pq, 0, fs.Length)
                    iCompressedSize = fs.Length

                End If

                ' Bytes reach the temp file in the same order as the header entries, so the data
                ' blocks follow the entry order.
                m_TempFile.Write(pq, 0, pq.GetLength(0))

                iUncompressedSize = fs.Length
                PackFileBytes = pq.GetLength(0)

            Catch ex As Exception
                AddError("File packaging error : " & m_PkI.ExtractionPath & "\" & pfi.PackedFullName)
                PackFileBytes = -1
            End Try

        End If

        pq = Nothing
        If fs IsNot Nothing Then fs.Close()
        fs = Nothing

    End Function

#End Region

#Region "Create Header"
    ''' <summary>
    ''' Create/open PBO file for writting
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreatePBOFile() As Boolean

        ' OpenOrCreate followed by SetLength(0) truncates an existing file of the same name, so no
        ' bytes from an older, longer file remain.
        Try
            If Directory.Exists(m_sSaveDir) Then
                m_PBO = New FileStream(m_sSaveDir & "\" & m_PkI.Name, FileMode.OpenOrCreate, FileAccess.Write)
                m_PBO.SetLength(0)
                m_bwPBO = New BinaryWriter(m_PBO)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Places the scratch file in the system temp folder through TempFileCollection with a .pbo
    ''' extension, opened for writing and for the later read-back.
    ''' </summary>
    Private Function CreateTempFile() As Boolean
        Try
            m_TempFileColl = New System.CodeDom.Compiler.TempFileCollection
            m_TempFile = New FileStream(m_TempFileColl.AddExtension(".pbo"), FileMode.OpenOrCreate, FileAccess.ReadWrite)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Create header info section  
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateHeaderInfoSection() As Boolean

        'm_PkI.Files.GetLength(0) + 2 is the total steps
        m_iProgressStepsCount = 2
        ' The total number of steps is the file count plus 2: one for this header and one for the
        ' final data copy.
        If m_PkI.Files IsNot Nothing Then m_iProgressStepsCount += m_PkI.Files.GetLength(0)
        m_iProgressSteps += 1
        RaiseEvent CompressionStep(m_iProgressStepsCount, m_iProgressSteps, "Creating PBO header", m_bInterrupt)
        If m_bInterrupt Then Return False

        Dim enc As Encoding = Encoding.Default

        Try
            ' The header is shaped like an entry: an empty name, a 4-byte tag and 16 zero bytes.
            ' Null-terminated text strings follow, and a final extra null ends them.
            Me.m_bwPBO.Write(CByte(0))  ' start off with the null terminator
            Me.m_bwPBO.Write(CInt(1449489011)) 'write 'sreV'
            Me.m_bwPBO.Write(CLng(0))       ' write 8 bytes of 0
            Me.m_bwPBO.Write(CLng(0))

            ' Encoding.Default decides the bytes of these strings, so the header length can differ
            ' with the runtime's code page.
            Me.m_bwPBO.Write(enc.GetBytes("Encoded".ToCharArray))
            Me.m_bwPBO.Write(CByte(0)) 'string terminator
            Me.m_bwPBO.Write(enc.GetBytes("by ZenveRio®   ".ToCharArray))
            Me.m_bwPBO.Write(CShort(0)) ' a double-null to finish everything off

            m_iHeaderLen = 46

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create header for LDF files
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateLDFHeader() As Boolean

        ' Writes a null byte and then the fixed text through BinaryWriter's own encoding, UTF-8 by
        ' default, with no terminator after it.
        Dim enc As Encoding = Encoding.Default

        Try
            Me.m_bwPBO.Write(CByte(0))  ' start off with the null terminator
            Me.m_bwPBO.Write("OFPMDE Language Definition File".ToCharArray())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Functions"

    Private Sub AddError(ByVal errMsg As String)
        ' Every message costs a ReDim Preserve copy, so logging n lines copies the array n times.
        m_iErrorsUBound += 1
        ReDim Preserve Me.m_CompressionErrors(m_iErrorsUBound)
        Me.m_CompressionErrors(m_iErrorsUBound) = errMsg
    End Sub

    ''' <summary>
    ''' Closes the writer before its stream and drops the temp collection; each handle is checked
    ''' for Nothing, so this also runs after a partial setup.
    ''' </summary>
    Private Sub CloseFiles()

        If m_bwPBO IsNot Nothing Then m_bwPBO.Close()
        m_bwPBO = Nothing

        If m_PBO IsNot Nothing Then m_PBO.Close()
        m_PBO = Nothing

        If m_TempFile IsNot Nothing Then m_TempFile.Close()
        m_TempFile = Nothing
        m_TempFileColl = Nothing

    End Sub

    ''' <summary>
    ''' Does not close any stream; both public methods pair it with CloseFiles.
    ''' </summary>
    Private Sub ResetVars()
        Me.m_CompressionErrors = Nothing
        m_iErrorsUBound = -1
        m_CompressedFiles = 0
        m_iHeaderLen = 0
        m_iProgressStepsCount = 0
        m_iProgressSteps = 0        'Progress
        m_bInterrupt = False
        m_sSaveDir = Nothing
    End Sub

#End Region

End Class
