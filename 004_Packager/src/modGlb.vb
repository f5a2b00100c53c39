Option Compare Binary
Option Explicit On
Option Strict On

Public Module modGlb
    Public Const LDF_HEADER As String = "OFPMDE Language Definition File"
    Public Const MAX_BUFFER As Integer = 65535
    Friend Const raP_ID As Integer = &H4506172
    Friend Const sreV_ID As Integer = &H56657273
    Friend Const srpC_ID As Integer = &H43707273

    '--- this function returns the local system date/time for the given
    '    argument interpreted as the UNIX universal time-stamp integer value
    '    (see http://en.wikipedia.org/wiki/Unix_time):
    Public Function DateTimeFromUnixTimeStamp(ByVal UnixTimeStamp As Integer,
                                              Optional ByVal ConvertToLocalTime As Boolean = True) As Date
        Dim loc_ts As TimeSpan
        Dim loc_d1970 As Date
        Dim ticksxsec As Long = 10000000 'ticks per second
        ' Widening to Long before multiplying keeps large stamps from overflowing: 2,000,000,000
        ' seconds is 2e16 ticks, far beyond Integer. Negative stamps give dates before 1970.
        Dim secs As Long = CType(UnixTimeStamp, Long) * ticksxsec '= Number of seconds since 1/1/1970 * number of ticks in a second
        Dim sp1970 As New TimeSpan(secs)

        ' The epoch is taken as UTC; only the optional step below shifts the result to local time.
        loc_d1970 = New Date(1970, 1, 1, 0, 0, 0)
        DateTimeFromUnixTimeStamp = loc_d1970.Add(sp1970)
        If ConvertToLocalTime Then
            'this converts the date/time from UTC (universal time)
            'to local time of the system:
            DateTimeFromUnixTimeStamp = DateTimeFromUnixTimeStamp.ToLocalTime
        End If

    End Function

    '--- this function returns the UNIX universal time-stamp for the given date/time
    '    argument (if not specified it is assumed the local time of the system)
    '    (see http://en.wikipedia.org/wiki/Unix_time):
    Public Function DateTimeToUnixTimeStamp(ByVal dt As Date, Optional ByVal UseLocalTime As Boolean = True) As Integer
        Dim dt1970 As Date, ticknow, ticks1970, elapsed_ticks As Long
        Dim elapsed_ts As TimeSpan

        dt1970 = New Date(1970, 1, 1, 0, 0, 0)

        ' ToFileTime treats dt as local and converts it to UTC ticks, while ToFileTimeUtc takes dt
        ' as already UTC. Both count from 1601, so subtracting the epoch's value leaves ticks
        ' since 1970.
        If UseLocalTime Then
            ticknow = dt.ToFileTime()
        Else
            ticknow = dt.ToFileTimeUtc()
        End If
        ticks1970 = dt1970.ToFileTimeUtc()

        elapsed_ticks = ticknow - ticks1970

        ' The division rounds to the nearest second, with halves going to even. Results beyond
        ' Integer.MaxValue seconds raise an OverflowException.
        DateTimeToUnixTimeStamp = CType(elapsed_ticks / 10000000.0, Integer)

    End Function

    Public Enum PACKAGE_TYPES As Short
        UNKNOWN = 0             'this is an internal flag
        OFP_NO_INFO_SECTION = 2 'uncompressed (or not decodable)
        '                         section (version header) was not detected: the
        '                         actual package type is guessed on its content
        '                         (to better support modded OFP packages)

        OFP_INFO_SECTION = 4    'uncompressed (or not decodable)
        '                         section was detected
        LZ77 = 8
    End Enum

    Public Structure BYTES_RANGE
        Public bpMin As Integer
        Public bpMax As Integer
        Public Sub New(ByVal minPos As Integer, ByVal maxPos As Integer)
            bpMin = minPos
            bpMax = maxPos
        End Sub
    End Structure

    Public Structure PACKED_FILE_INFO
        Public DataSize As Integer              'stored size
        Public UncompressedSize As Integer      'original size before packaging
        Public PackedFullName As String         'path of the packaged file
        Public ExtractionDir As String          'output path (might be different from the one implicit in PackedFullName)
        Public Name As String                   'name of the packaged file
        Public Compressed As Boolean
        Public Encoded As Boolean
        Public FileTimeStamp As Integer
    End Structure

    Public Structure PACKAGE_INFO
        Public PackageType As PACKAGE_TYPES
        Public HeaderLength As Integer
        Public HeaderInfoSection As String
        Public ErrorMessage As String
        Public Files As PACKED_FILE_INFO()
        Public PackageFullName As String        'full name of the OFP package
        Public ExtractionPath As String         'full path of the extraction folder
        Public DecodeBinaries As Boolean        'decodes binary files during extraction
        '                                        (to text files)

        Public ReadOnly Property Name() As String
            Get
                ' An empty or missing path yields Nothing rather than reaching FileInfo. Otherwise
                ' only the file name part is returned, without its directory.
                If PackageFullName Is Nothing OrElse PackageFullName.Length = 0 Then Return Nothing
                Dim fi As New System.IO.FileInfo(PackageFullName)
                Return (fi.Name)
            End Get
        End Property

        ''' <summary>
        ''' Reorders Files by PackedFullName using SortedList's default string comparer, which
        ''' Option Compare Binary does not affect.
        ''' </summary>
        Public Sub SortFiles()
            If Files Is Nothing OrElse Files.GetLength(0) = 0 Then Exit Sub

            Dim oList As New SortedList(Files.GetLength(0))
            Dim oFiles As PACKED_FILE_INFO() = New PACKED_FILE_INFO(Files.GetUpperBound(0)) {}, i As Integer

            Try
                For i = 0 To Files.GetUpperBound(0)
                    ' Add throws on a duplicate or Nothing path; the catch then leaves Files in
                    ' its original order.
                    oList.Add(Files(i).PackedFullName, i)
                Next
                For i = 0 To oList.Count - 1
                    oFiles(i) = Files(CType(oList.GetByIndex(i), Integer))
                Next

                ' Files is replaced only after every entry has been copied, so a failure never
                ' leaves it half sorted.
                Files = oFiles
            Catch ex As Exception
            End Try
            oFiles = Nothing
            oList = Nothing
        End Sub

    End Structure

End Module
