' Loads a comma-separated table from bytes, characters, a stream or a file, splits it into lines
' and classifies each line as empty, header, comment or data row. Raw lines and their cached types
' sit in two parallel arrays. Every constructor fills m_CharBytes and then calls GetherInfo, which
' decodes, splits and types the lines; Refresh repeats that from the same bytes. The header is the
' first line that parses to cells, and only if its first cell reads LANGUAGE; header, width and
' padded row cells are recomputed from it on each read. InsertLine, RemoveLine and SetField edit
' the arrays in place, and CreateText, CreateFields and CreateFile write the table back out with
' cells rejoined by a comma and a space.
Imports System
Imports System.IO
Public Class CSVParser

	''' <summary>
	''' Source bytes that GetherInfo decodes; InsertLine and RemoveLine rebuild them from the joined
	''' lines, while SetField leaves them unchanged.
	''' </summary>
	Private m_CharBytes As Byte()
    ''' <summary>
    ''' Used to decode the input and to encode output and inserted text; ParseRow uses
    ''' Encoding.Default directly rather than this field.
    ''' </summary>
    Private m_Enc As System.Text.Encoding = System.Text.Encoding.Default
    ''' <summary>
    ''' Line text without terminators; m_LinesTypes holds the cached type at the same index, so
    ''' every edit must keep both arrays the same length.
    ''' </summary>
    Private m_Lines() As String
    Private m_LinesTypes() As CSV_LINE_TYPES
    ''' <summary>
    ''' Set as a side effect of each HeaderLineID read; several members read HeaderLineID first only
    ''' to refresh this value before testing it.
    ''' </summary>
    Private m_LastHeaderError As CSV_HEADER_ERRORS

    Public Enum CSV_LINE_TYPES As Short
        UNPARSED = 0
        EMPTY = 1
        HEADER = 2
        STRING_SET = 4
        COMMENT = 8
    End Enum
    Public Enum CSV_HEADER_ERRORS As Short
        NO_ERROR = 0
        MISSING_HEADER = 1
        BAD_FIRST_FIELD = 2
        UNSPECIFIED = 4
    End Enum

    'Constructors
    Public Sub New(ByVal charBytes() As Byte)
        ' A zero-length array is rejected with the same exception as a missing one.
        If charBytes Is Nothing OrElse charBytes.GetLength(0) = 0 Then Throw New ArgumentNullException("charBytes")
        m_CharBytes = charBytes
        GetherInfo()
    End Sub

    Public Sub New(ByVal chars() As Char)
        If chars Is Nothing OrElse chars.GetLength(0) = 0 Then Throw New ArgumentNullException("chars")
        ' Encoded with m_Enc so that GetLines decodes the characters back with the same encoding.
        m_CharBytes = m_Enc.GetBytes(chars)
        GetherInfo()
    End Sub

    Public Sub New(ByVal stream As Stream)
        If stream Is Nothing OrElse stream.Length = 0 Then Throw New ArgumentNullException("stream")
        ' The whole stream is read with one Read call into a buffer sized from Length, and the
        ' caller's stream is closed here.
        ReDim m_CharBytes(stream.Length - 1)
        stream.Read(m_CharBytes, 0, stream.Length)
        stream.Close()
        stream = Nothing
        GetherInfo()
    End Sub

    Public Sub New(ByVal fileInfo As FileInfo)
        If fileInfo Is Nothing Then Throw New ArgumentNullException("fileInfo")
        If fileInfo.Exists = False Then Throw New ArgumentException("File doesn't exist", fileInfo.FullName)
        ' Same read as the stream constructor, but the FileStream is opened and closed here.
        Dim inStream As FileStream = fileInfo.OpenRead()
        ReDim m_CharBytes(inStream.Length - 1)
        inStream.Read(m_CharBytes, 0, inStream.Length)
        inStream.Close()
        inStream = Nothing
        GetherInfo()
    End Sub

    Public Sub New(ByVal fileName As String)
        Dim info As New FileInfo(fileName)
        If fileName Is Nothing OrElse fileName.Length = 0 Then Throw New ArgumentNullException("fileName")
        If info.Exists = False Then Throw New ArgumentException("File doesn't exist", "fileName")
        Dim inStream As FileStream = info.OpenRead()
        ReDim m_CharBytes(inStream.Length - 1)
        inStream.Read(m_CharBytes, 0, inStream.Length)
        inStream.Close()
        inStream = Nothing
        GetherInfo()
    End Sub

    Public ReadOnly Property Lines() As String()
        Get
            Return m_Lines
        End Get
    End Property
    Public ReadOnly Property LinesTypes() As CSV_LINE_TYPES()
        Get
            Return m_LinesTypes
        End Get
    End Property
    Public ReadOnly Property LinesCount() As Integer
        Get
            Dim res As Integer
            ' m_Lines is Nothing only before GetLines runs, and the catch turns that into zero;
            ' Split always yields at least one element, so a loaded parser has at least one line.
            Try : res = m_Lines.GetLength(0)
            Catch ex As Exception : res = 0
            End Try
            Return res
        End Get
    End Property
    Default Public ReadOnly Property LineType(ByVal lineIndex As Integer) As CSV_LINE_TYPES
        Get
            ' Classifies afresh through GetLineType instead of reading m_LinesTypes, so it can
            ' differ from LinesTypes for a line an edit did not retype.
            Return GetLineType(lineIndex)
        End Get
    End Property

    'HEADER

    Public ReadOnly Property HeaderLineID() As Integer
        Get
            ' Lines that parse to nothing (blank or whitespace-only) are skipped; the first other
            ' line is the header only if its first cell, trimmed, unquoted and upper-cased, equals
            ' LANGUAGE, otherwise the search stops there.
            Try
                Dim fields() As String
                For i As Int32 = 0 To LinesCount - 1
                    fields = ParseRow(m_Lines(i))
                    If fields Is Nothing OrElse fields.GetLength(0) = 0 Then Continue For

                    If fields(0) Is Nothing OrElse fields(0).Trim.Length = 0 Then
                        m_LastHeaderError = CSV_HEADER_ERRORS.BAD_FIRST_FIELD
                        Exit For
                    End If
                    If fields(0).Trim.Replace("""", String.Empty).ToUpper.CompareTo("LANGUAGE") <> 0 Then
                        m_LastHeaderError = CSV_HEADER_ERRORS.BAD_FIRST_FIELD
                        Exit For
                    End If

                    m_LastHeaderError = CSV_HEADER_ERRORS.NO_ERROR
                    Return i
                Next
                ' Exit For falls through to here, so after a non-matching first row the stored
                ' error reads MISSING_HEADER, the same as when no line parses at all.
                m_LastHeaderError = CSV_HEADER_ERRORS.MISSING_HEADER
            Catch ex As Exception
                ' Any exception during the scan gives UNSPECIFIED and -1.
                m_LastHeaderError = CSV_HEADER_ERRORS.UNSPECIFIED
            End Try
            Return -1
        End Get
    End Property
    Public ReadOnly Property CommentFieldID() As Int16
        Get
            ' Reading HeaderLineID refreshes m_LastHeaderError for the next line; hid is only a
            ' valid index when that error is NO_ERROR.
            Dim hid As Int32 = HeaderLineID
            If m_LastHeaderError <> CSV_HEADER_ERRORS.NO_ERROR Then Return -1
            Dim header() As String = ParseRow(m_Lines(hid))
            Dim i16 As Int16
            For i16 = 0 To header.GetUpperBound(0)
                ' Quotes are removed and case ignored, so a cell "Comment" or comment matches; the
                ' result is the zero-based column index.
                If header(i16) IsNot Nothing AndAlso header(i16).Trim.ToUpper.Replace("""", String.Empty).CompareTo("COMMENT") = 0 Then Return i16
            Next
            Return -1
        End Get
    End Property
    Public ReadOnly Property Header() As String()
        Get
            Dim hid As Int32 = HeaderLineID
            If m_LastHeaderError <> CSV_HEADER_ERRORS.NO_ERROR Then Return Nothing
            ' The header is reparsed on every read, so each call returns a new array.
            Return ParseRow(m_Lines(hid))
        End Get
    End Property

    ''' <summary>
	''' Все ячейки, начиная с нулевого столбца (включая его)
	''' </summary>
	Public ReadOnly Property LineFields(ByVal lineIndex As Int32) As String()
		Get
			If lineIndex < 0 OrElse lineIndex > LinesCount - 1 Then Return Nothing
			Dim fields() As String
			' Header and data rows are parsed and padded; other types return the raw line as a
			' single cell.
			Select Case m_LinesTypes(lineIndex)
				Case CSV_LINE_TYPES.HEADER, CSV_LINE_TYPES.STRING_SET
					fields = ParseRow(m_Lines(lineIndex))
					' A row that parses to nothing gets FieldsCount Nothing cells; with no header
					' FieldsCount is zero, ReDim to -1 gives an empty array, and one empty string
					' is returned instead.
					If fields Is Nothing OrElse fields.GetLength(0) = 0 Then
						ReDim fields(FieldsCount - 1)
						If fields.GetUpperBound(0) = -1 Then
							ReDim fields(0)
							fields(0) = String.Empty
						End If
					ElseIf fields.GetLength(0) < FieldsCount Then
						' Short rows are padded with Nothing up to the header width, e.g. header
						' LANGUAGE, en, de and row Key, x give Key, x, Nothing; longer rows keep
						' their extra cells.
						ReDim Preserve fields(FieldsCount - 1)
						If fields.GetUpperBound(0) = -1 Then
							ReDim fields(0)
							fields(0) = String.Empty
						End If
					End If
				Case Else 'Empty, Comment, Unparsed
					ReDim fields(0)
					fields(0) = m_Lines(lineIndex)
			End Select
			Return fields
		End Get
    End Property
    Public ReadOnly Property FieldsCount() As Int16
        Get
            Dim res As Int16
            ' Header is Nothing when no header is found, and the catch turns the resulting
            ' exception into zero.
            Try : res = Header.GetLength(0)
            Catch ex As Exception : res = 0
            End Try
            Return res
        End Get
    End Property
    Public ReadOnly Property LastHeaderError() As CSV_HEADER_ERRORS
        Get
            Return m_LastHeaderError
        End Get
    End Property
    'RowNames

    Public ReadOnly Property RowNames() As String()
        Get
            Dim resnames() As String
            ' ReDim to -1 makes an empty array, so no matches return an empty array rather than
            ' Nothing; each match grows it by one.
            ReDim resnames(-1)
            For i As Int32 = 0 To LinesCount - 1
                If m_LinesTypes(i) = CSV_LINE_TYPES.STRING_SET Then
                    ReDim Preserve resnames(resnames.GetLength(0))
                    ' Uses the cached types; the name is the first cell as ParseRow returned it,
                    ' quotes included.
                    resnames(resnames.GetUpperBound(0)) = LineFields(i)(0)
                End If
            Next
            Return resnames
        End Get
    End Property
    Public ReadOnly Property CommentLines() As String()
        Get
            Dim comms() As String
            ReDim comms(-1)
            For i As Int32 = 0 To LinesCount - 1
                If m_LinesTypes(i) = CSV_LINE_TYPES.COMMENT Then
                    ReDim Preserve comms(comms.GetLength(0))
                    ' The whole raw line is returned, including the first cell that made it a
                    ' comment line.
                    comms(comms.GetUpperBound(0)) = m_Lines(i)
                End If
            Next
            Return comms
        End Get
    End Property

    Public Sub Refresh()
        ' Rebuilds lines and types from m_CharBytes, so lines changed by SetField take back the
        ' content those bytes hold.
        GetherInfo()
    End Sub

    Public Function CreateFile(ByVal FilePath As String, ByVal Overwrite As Boolean) As Boolean
        ' Text is built before FilePath is checked, so CreateText runs even when the call returns
        ' False.
        Dim content As String = CreateText()
        If FilePath Is Nothing OrElse content Is Nothing Then Return False
        If File.Exists(FilePath) AndAlso Overwrite = False Then Return False
        Dim fileStr As FileStream
        Try
            Dim info As New FileInfo(FilePath)
            ' Missing parent directories are created first.
            If Not Directory.Exists(info.DirectoryName) Then Directory.CreateDirectory(info.DirectoryName)
            Dim charbytes() As Byte = m_Enc.GetBytes(content.ToCharArray)
            ' FileMode.Create truncates an existing file; SetLength then fixes its size to the
            ' encoded byte count, and Write sends exactly that many bytes.
            fileStr = New FileStream(FilePath, IO.FileMode.Create)
            fileStr.SetLength(charbytes.GetLength(0))
            fileStr.Write(charbytes, 0, fileStr.Length)
            fileStr.Close()
            info.Refresh()
            fileStr = Nothing
            info = Nothing
            Return True
        Catch ex As Exception
            ' Any failure closes a stream that was opened and reports False instead of throwing.
            If fileStr Is Nothing = False Then fileStr.Close()
            Return False
        End Try
    End Function

	Public Function GetText() As String
		If m_Lines Is Nothing Then Return String.Empty
		' Lines are returned as stored, without reparsing, joined by the platform newline.
		Return String.Join(Environment.NewLine, m_Lines)
	End Function

    Public Function CreateText(Optional ByVal WithoutHeader As Boolean = False) As String
        ' The header lookup refreshes m_LastHeaderError; fldCount stays zero without a header, so
        ' data rows are then not padded.
        Dim hid As Int32 = HeaderLineID
        Dim fldCount As Int32
        If m_LastHeaderError = CSV_HEADER_ERRORS.NO_ERROR Then fldCount = FieldsCount
        Dim fields() As String
        Dim resLines() As String
        ' The result is one line shorter only when a header was found and WithoutHeader is set.
        If m_LastHeaderError = CSV_HEADER_ERRORS.NO_ERROR AndAlso WithoutHeader Then
            ReDim resLines(LinesCount - 2)
        Else
            ReDim resLines(LinesCount - 1)
        End If
        Dim removedHeader As Int16
        For i As Int32 = 0 To LinesCount - 1
            Select Case m_LinesTypes(i)
                Case CSV_LINE_TYPES.EMPTY
                    ' Blank and whitespace-only lines come out as empty strings.
                    resLines(i - removedHeader) = String.Empty
                Case CSV_LINE_TYPES.HEADER
                    ' removedHeader becomes 1 after the skipped header and moves every later line
                    ' up one slot; only the first HEADER line is dropped.
                    If WithoutHeader AndAlso removedHeader = 0 Then removedHeader = 1 : Continue For
                    fields = ParseRow(m_Lines(i))
                    ' Cells are rejoined with a comma and a space, normalising spacing; quoted
                    ' cells keep their quotes because ParseRow keeps them.
                    resLines(i - removedHeader) = String.Join(", ", fields)
                Case CSV_LINE_TYPES.STRING_SET
					fields = ParseRow(m_Lines(i))
					If fields Is Nothing OrElse fields.GetLength(0) = 0 Then
						resLines(i - removedHeader) = String.Empty
					Else
						' Padding cells are Nothing, which String.Join writes as empty text: under
						' a three-cell header, row k becomes k, , with two trailing separators.
						If fields.GetLength(0) < fldCount Then ReDim Preserve fields(fldCount - 1)
						resLines(i - removedHeader) = String.Join(", ", fields)
					End If
                Case CSV_LINE_TYPES.COMMENT, CSV_LINE_TYPES.UNPARSED
                    ' Comment and unparsed lines are copied unchanged.
                    resLines(i - removedHeader) = m_Lines(i)
            End Select
        Next
        Return String.Join(Environment.NewLine, resLines)
    End Function
    ''' <summary>
    ''' Returns one entry per line with no header removal: Nothing for empty lines, parsed cells for
    ''' header and data rows, and a one-cell array with the raw text otherwise.
    ''' </summary>
    Public Function CreateFields() As Array
        Dim resLines(LinesCount - 1) As Array
        Dim hid As Int32 = HeaderLineID
        Dim fldCount As Int32
        If m_LastHeaderError = CSV_HEADER_ERRORS.NO_ERROR Then fldCount = FieldsCount
        Dim fields() As String
        For i As Int32 = 0 To LinesCount - 1
            Select Case m_LinesTypes(i)
                Case CSV_LINE_TYPES.EMPTY
                    resLines(i) = Nothing
                Case CSV_LINE_TYPES.HEADER
                    fields = ParseRow(m_Lines(i))
                    resLines(i) = fields
                Case CSV_LINE_TYPES.STRING_SET
                    fields = ParseRow(m_Lines(i))
                    If fields Is Nothing OrElse fields.GetLength(0) = 0 Then
                        ' A data row that parses to nothing becomes fldCount Nothing cells, or an
                        ' empty array when fldCount is zero.
                        ReDim fields(fldCount - 1)
                        resLines(i) = fields
                    Else
                        If fields.GetLength(0) < fldCount Then ReDim Preserve fields(fldCount - 1)
                        resLines(i) = fields
                    End If
                Case CSV_LINE_TYPES.COMMENT, CSV_LINE_TYPES.UNPARSED
                    ReDim fields(0)
                    fields(0) = m_Lines(i)
                    resLines(i) = fields
            End Select
        Next
        Return resLines
    End Function

	Public Sub InsertLine(ByVal lineIndex As Int32, ByVal lineText As String)
		' The index is clamped to 0..LinesCount, so out-of-range values insert at the start or the
		' end.
		If lineIndex < 0 Then lineIndex = 0
		If lineIndex > LinesCount Then lineIndex = LinesCount
		Dim lc As Int32 = LinesCount
		Dim resLines(lc) As String
		Dim resTypes(lc) As CSV_LINE_TYPES
		'i: line number in new array, fault: shifting index value for source array
		Dim i, fault As Int32
		' fault switches from 0 to 1 at the insertion point so later slots read the previous
		' source index, e.g. lines A, B, C with X at 1 give A, X, B, C.
		For i = 0 To lc
			If i = lineIndex Then
				fault = 1
				resLines(i) = lineText
			Else
				resLines(i) = m_Lines(i - fault)
				resTypes(i) = m_LinesTypes(i - fault)
			End If
		Next
		m_Lines = resLines
		m_LinesTypes = resTypes
		' GetLineType reads m_Lines, so it must run after the swap; only the new line is
		' classified, and the others keep their cached types even if HeaderLineID now finds
		' another line.
		m_LinesTypes(lineIndex) = GetLineType(lineIndex)
		' Bytes are rebuilt from the lines so Refresh keeps the inserted line.
		m_CharBytes = m_Enc.GetBytes(String.Join(Environment.NewLine, m_Lines))
	End Sub

	Public Sub RemoveLine(ByVal lineIndex As Int32)
		If lineIndex < 0 Then Exit Sub
		If lineIndex >= LinesCount Then Exit Sub
		Dim lc As Int32 = LinesCount - 2
		' Removing the only line leaves one empty line typed EMPTY, so m_Lines never becomes
		' empty.
		If lc < 0 Then
			ReDim m_Lines(0)
			m_Lines(0) = String.Empty
			ReDim m_LinesTypes(0)
			m_LinesTypes(0) = CSV_LINE_TYPES.EMPTY
			m_CharBytes = m_Enc.GetBytes(String.Join(Environment.NewLine, m_Lines))
		Else
			Dim resLines(lc) As String
			Dim resTypes(lc) As CSV_LINE_TYPES
			'i: line number in new array, fault: shifting index value for source array
			Dim i, fault As Int32
			' fault becomes 1 at the removed index, so each later line moves one slot down; types
			' are copied, not recomputed.
			For i = 0 To LinesCount - 1
				If i = lineIndex Then
					fault = 1
				Else
					resLines(i - fault) = m_Lines(i)
					resTypes(i - fault) = m_LinesTypes(i)
				End If
			Next
			m_Lines = resLines
			m_LinesTypes = resTypes
			m_CharBytes = m_Enc.GetBytes(String.Join(Environment.NewLine, m_Lines))
		End If
	End Sub

	Public Function SetField(ByVal lineIndex As Int32, ByVal fieldIndex As Int32, ByVal fieldText As String) As Boolean
		If lineIndex < 0 OrElse lineIndex >= LinesCount Then Return False
		If fieldIndex < 0 Then Return False
		' LineFields gives padded cells for header and data rows but a single raw-text cell for
		' other types, so on a comment line the whole text counts as cell zero.
		Dim flds() As String = LineFields(lineIndex)
		' Indexes beyond the row extend it with Nothing cells, which join as empty text.
		If fieldIndex > flds.GetUpperBound(0) Then ReDim Preserve flds(fieldIndex)
		flds(fieldIndex) = fieldText
		' Row k, a under a three-cell header with cell 2 set to z becomes k, a, z; fieldText is
		' inserted as given.
		m_Lines(lineIndex) = String.Join(", ", flds)
		' Retyping means setting cell zero to empty or COMMENT turns the row into a comment line;
		' m_CharBytes is not updated.
		m_LinesTypes(lineIndex) = GetLineType(lineIndex)
		Return True
	End Function

	Public Function FindRowName(ByVal rowName As String) As Int32
		For i As Int32 = 0 To LinesCount - 1
			If m_LinesTypes(i) = CSV_LINE_TYPES.STRING_SET Then
				Dim defStr As String = LineFields(i)(0)
				' Only the stored cell is trimmed; the comparison is case-sensitive and the first
				' matching data row wins.
				If defStr.Trim.CompareTo(rowName) = 0 Then
					Return i
				End If
			End If
		Next
		Return -1
    End Function

    Public Function FindCommentLine(ByVal commentLineText As String) As Int32
        For i As Int32 = 0 To LinesCount - 1
            ' Compares whole trimmed lines, ignoring case, against comment lines only.
            If m_LinesTypes(i) = CSV_LINE_TYPES.COMMENT AndAlso _
            String.Compare(m_Lines(i).Trim, commentLineText.Trim, True) = 0 Then
                Return i
            End If
        Next
        Return -1
    End Function
    Public Function FindHeaderField(ByVal headerFieldText As String) As Int16
        Dim hid As Int32 = HeaderLineID
        ' Any nonzero header error converts to True, so -1 is returned whenever no header was
        ' found.
        If LastHeaderError Then Return -1
        Dim header() As String = LineFields(hid)
        Dim i16 As Int16
        For i16 = 0 To header.GetUpperBound(0)
            ' Both sides are trimmed and case ignored, but quotes are not stripped as in
            ' CommentFieldID, so a quoted header cell only matches text that includes its quotes.
            If header(i16) IsNot Nothing AndAlso String.Compare(header(i16).Trim(), headerFieldText.Trim(), True) = 0 Then Return i16
        Next
        Return -1
    End Function
    'PRIVATE

    Private Sub GetherInfo()
        ' Lines must exist before the type array can be sized and filled.
        GetLines()
        ReDim m_LinesTypes(LinesCount - 1)
        For i As Int32 = 0 To LinesCount - 1
            ' Each GetLineType call reads HeaderLineID, which reparses from the top, so earlier
            ' lines are reread for every line classified.
            m_LinesTypes(i) = GetLineType(i)
        Next
        ' The final lookup leaves m_LastHeaderError describing the loaded text.
        Dim hid As Int32 = HeaderLineID()
    End Sub
    Private Sub GetLines()
        Dim tmp As String = New String(m_Enc.GetChars(m_CharBytes))
        ' CRLF is collapsed first so it does not count as two breaks, then lone LF becomes CR, so
        ' all three styles split alike; text ending in a newline yields a final empty line.
        tmp = tmp.Replace(Chr(13) & Chr(10), Chr(13))
        tmp = tmp.Replace(Chr(10), Chr(13))
        m_Lines = tmp.Split(Chr(13))
    End Sub
    Private Function GetLineType(ByVal lineIndex As Int32) As CSV_LINE_TYPES
        If lineIndex < 0 OrElse lineIndex > LinesCount - 1 Then Return CSV_LINE_TYPES.UNPARSED
        'Comment and Empty types defines CSV_LINE_TYPE.COMMENT
        Dim res As CSV_LINE_TYPES
        ' An Int32 argument makes ParseRow read m_Lines at that index.
        Dim fields() As String = ParseRow(lineIndex)
        If fields Is Nothing OrElse fields.GetLength(0) = 0 Then
            'Empty line
            res = CSV_LINE_TYPES.EMPTY
        Else
            ' A first cell that is Nothing or empty (a row starting with a comma) or reads COMMENT
            ' makes a comment line; anything else is a data row.
            If fields(0) Is Nothing OrElse fields(0).Length = 0 OrElse fields(0).Trim.ToUpper. _
                                                                                 Replace("""", _
                                                                                         String.Empty) _
            .CompareTo("COMMENT") = 0 Then
                'Comment
                res = CSV_LINE_TYPES.COMMENT
            Else
                'Definition string
                res = CSV_LINE_TYPES.STRING_SET
            End If
        End If
        ' Overrides the earlier result, so the LANGUAGE line is typed HEADER.
        If lineIndex = HeaderLineID Then res = CSV_LINE_TYPES.HEADER
        Return res
    End Function

    ''' <summary>
    ''' Accepts a string, an Int32 index into m_Lines or a byte array; any other argument throws
    ''' ArgumentException.
    ''' </summary>
    Private Function ParseRow(ByVal Row As Object) As String()
        If Row Is Nothing Then Return Nothing
        Dim fields() As String
        Dim bytes() As Byte
        If TypeOf Row Is String Then
            bytes = System.Text.Encoding.Default.GetBytes(CStr(Row).ToCharArray)
        ElseIf TypeOf Row Is Integer Then
            ' A bad index returns Nothing rather than throwing.
            Try : bytes = System.Text.Encoding.Default.GetBytes(m_Lines(CInt(Row)).ToCharArray)
            Catch ex As Exception : Return Nothing
            End Try
        ElseIf TypeOf Row Is Array Then
            If DirectCast(Row, Array).GetLength(0) = 0 Then Return Nothing
            'Byte array
            If TypeOf DirectCast(Row, Array)(0) Is Byte Then
                bytes = DirectCast(Row, Byte())
            Else
                Throw New ArgumentException("Only string or byte array is allowed as an argument.", "Row")
            End If
        Else
            Throw New ArgumentException("Only string or byte array is allowed as an argument.", "Row")
        End If


        ' Works byte by byte: quote (34), comma (44) and bytes above space are recognised, while
        ' spaces, tabs and control bytes outside a cell are skipped; empty input returns Nothing.
        Dim ubo As Int32 = bytes.GetUpperBound(0)
        ' Set after a quoted cell is captured so the next comma ends that cell instead of adding
        ' an empty one; bytes between a closing quote and that comma are ignored.
        Dim foundComma As Boolean
        Dim curField As Int32 = -1
        Dim cellStart As Int32
        Dim j As Int32
        For i As Int32 = 0 To ubo
            Select Case bytes(i)

                Case 34 '"
                    ' A quoted cell runs from its opening quote to the next single quote, skipping
                    ' doubled quotes; the stored text keeps the outer quotes and any doubled
                    ' quotes.
                    If foundComma = False Then
                        cellStart = i
                        For j = i + 1 To ubo
                            ' Without a closing quote the cell runs to the end of the row.
                            If j = ubo Then 'end of array
                                Dim buf(j - cellStart) As Byte
                                System.Buffer.BlockCopy(bytes, cellStart, buf, 0, j - cellStart + 1)
                                curField += 1
                                ReDim Preserve fields(curField)
                                fields(curField) = System.Text.Encoding.Default.GetChars(buf)
                                Exit For
                            End If
                            If bytes(j) = 34 Then '"
                                If bytes(j + 1) = 34 Then '""
                                    j += 1
                                Else
                                    Dim buf(j - cellStart) As Byte
                                    System.Buffer.BlockCopy(bytes, cellStart, buf, 0, j - cellStart + 1)
                                    curField += 1
                                    ReDim Preserve fields(curField)
                                    fields(curField) = System.Text.Encoding.Default.GetChars(buf)
                                    Exit For
                                End If
                            End If
                        Next
                        foundComma = True
                        ' i moves to the closing quote, so the scan resumes just after it.
                        i = j
                    End If
                Case 44 ', {comma}
                    ' A comma with no cell pending adds a Nothing cell, e.g. a,,b gives a,
                    ' Nothing, b; a trailing comma adds none, since the cell before it consumed
                    ' it.
                    If foundComma = True Then
                        foundComma = False
                    Else
                        curField += 1
                        ReDim Preserve fields(curField)
                    End If
                Case Is > 32 '32 = {space} 
                    ' An unquoted cell starts at its first byte above space and runs up to, not
                    ' including, the next comma, keeping inner and trailing spaces; setting i to
                    ' that comma makes the loop step past it.
                    If foundComma = False Then
                        cellStart = i
                        For j = i To ubo
                            ' At the last byte the cell includes it unless it is a comma, which
                            ' the next test excludes.
                            If j = ubo AndAlso bytes(j) <> 44 Then 'end of array
                                Dim buf(j - cellStart) As Byte
                                System.Buffer.BlockCopy(bytes, cellStart, buf, 0, j - cellStart + 1)
                                curField += 1
                                ReDim Preserve fields(curField)
                                fields(curField) = System.Text.Encoding.Default.GetChars(buf)
                                Exit For
                            End If
                            If bytes(j) = 44 Then ', {comma}
                                Dim buf(j - cellStart - 1) As Byte
                                System.Buffer.BlockCopy(bytes, cellStart, buf, 0, j - cellStart)
                                curField += 1
                                ReDim Preserve fields(curField)
                                fields(curField) = System.Text.Encoding.Default.GetChars(buf)
                                Exit For
                            End If

                        Next
                        i = j
                    End If
            End Select
        Next
' Nothing when no cell was found, as for blank or whitespace-only rows.
Return fields
End Function

End Class
