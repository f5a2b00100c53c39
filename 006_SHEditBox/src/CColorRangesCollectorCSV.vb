''' <summary>
''' Builds the colored byte ranges for a CSV document held in the editor's byte buffer. GetRanges
''' first has CsvParser read and check the header row, which stores the header's last field index
''' and comment column on the editor; with no valid header nothing is built. It then either scans
''' the rows of the region or splits a selection into selected-text ranges. The row scan colors the
''' first column as keyword, and colors comment rows, the comment column and columns past the header
''' as comment. Both scanners work on the positions and the range array that GetRanges sets at the
''' start of each call.
''' </summary>
Friend Class CColorRangesCollectorCSV
    Inherits CColorRangesCollectorBase
    Private m_RTB As RTB
    ''' <summary>
    ''' Ranges of the current call, grown one entry at a time with ReDim Preserve; stays Nothing
    ''' when none is found.
    ''' </summary>
    Private m_ColorRanges() As COLOR_RANGE

    ''' <summary>
    ''' Byte indexes into m_CharBytes that bound the region; the row scan includes the byte at
    ''' m_iEndPos.
    ''' </summary>
    Private m_iStartPos As Integer
    Private m_iEndPos As Integer
    Private m_iUBound As Integer
    Private m_Enc As System.Text.Encoding = System.Text.Encoding.Default


    Friend Sub New(ByRef oRTB As RTB)
        m_RTB = oRTB
    End Sub

    ''' <summary>
    ''' Sets the region, parses the header and passes the array back by reference. On an invalid
    ''' header it returns before that assignment, so ColorRngs keeps what the caller passed in;
    ''' otherwise it may come back as Nothing.
    ''' </summary>
    Friend Overrides Sub GetRanges(iStartPos As Integer, iEndPos As Integer, ByRef ColorRngs() As COLOR_RANGE, Optional bForSelection As Boolean = False)
        m_iStartPos = iStartPos
        m_iUBound = m_RTB.m_CharBytes.GetUpperBound(0)
        m_iEndPos = iEndPos
        m_ColorRanges = Nothing

        ' The parser writes the header's last field index and comment column onto m_RTB, where the
        ' row scan reads them, so it must run first.
        Dim oCsvParser As New CsvParser(m_RTB)

        If Not oCsvParser.GetCSVHeaderInfo Then
            Return
        End If
        oCsvParser = Nothing

        If bForSelection Then
            GetSelectionRanges()
        Else
            GetColorRangesCSV()
        End If
        ColorRngs = m_ColorRanges
    End Sub


#Region "GetColorRangesCSV()"
    ''' <summary>
    ''' Walks the region row by row. A row whose first printable byte is a comma, or whose first
    ''' field is COMMENT with or without quotes, is colored as comment. Other rows are split at
    ''' commas outside quotes, with iFieldCount counting the commas passed, and a tab closes the
    ''' open range. Example with header LANGUAGE,English,Comment (last index 2, comment column 2):
    ''' in the row ID_A,"Hi, you",note, ID_A gets a KEYWORD range, the quoted field gets none and
    ''' note gets a COMMENT range.
    ''' </summary>
    Private Sub GetColorRangesCSV()

        Dim bIsEmptyRow As Boolean
        Dim bIsComment As Boolean

        Dim bIsInsideRange As Boolean
        Dim bInQuotes As Boolean
        Dim bEscaped As Boolean
        Dim bFieldEnd As Boolean

        Dim i As Integer
        Dim j As Integer

        Dim iMaxId As Integer = -1
        Dim iRowOrFieldStartPos As Integer
        Dim k As Integer
        Dim iFieldCount As Integer

        ' Each pass handles one row: i is moved by hand to the row's first printable byte and then
        ' to its line break, so the loop step only steps over that break.
        For i = m_iStartPos To m_iEndPos
            ' Get next neempty char in row
            For j = i To m_iEndPos
                If m_RTB.m_CharBytes(j) > 32 Then Exit For
            Next
            If j > m_iEndPos Then Exit For ' Must be an empty row
            i = j
            bIsEmptyRow = True
            iFieldCount = 0
            bIsComment = False
            bEscaped = False
            bInQuotes = False
            bFieldEnd = False

            ' IsCommentLine puts its empty-line flag into bIsComment and the line end (CR, LF or
            ' m_iEndPos) into j.
            If IsCommentLine(i, bIsComment, j) Then
                ' A comment row gets COMMENT ranges that start at a printable byte after a gap and
                ' end at a tab or CR; a range still open at an LF is closed by the field loop
                ' below.
                For k = i To j
                    If Not bIsInsideRange AndAlso m_RTB.m_CharBytes(k) > 32 Then
                        iMaxId += 1
                        ReDim Preserve m_ColorRanges(iMaxId)
                        m_ColorRanges(iMaxId).ChRg.cpMin = k
                        m_ColorRanges(iMaxId).ChRg.cpMax = k + 1
                        m_ColorRanges(iMaxId).Color = CSH_COLORS.COLOR_TYPES.COMMENT
                        bIsInsideRange = True
                    ElseIf bIsInsideRange Then
                        If m_RTB.m_CharBytes(k) = 9 OrElse m_RTB.m_CharBytes(k) = 13 Then
                            m_ColorRanges(iMaxId).ChRg.cpMax = k
                            m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                            bIsInsideRange = False
                        End If
                    End If
                Next
                If k > m_iEndPos Then
                    i = k
                    Exit For
                Else
                    ' Falling through, the field loop starts on the line-end byte itself: it
                    ' closes a range still open at an LF and then leaves the row.
                    i = j
                End If
            ElseIf bIsComment Then
                i = j
                i = k
                Continue For
            End If
            For k = i To m_iEndPos
                Select Case m_RTB.m_CharBytes(k)
                    ' A tab ends the open range and sets bFieldEnd, so later printable bytes of an
                    ' unquoted field start a new range in the same color.
                    Case 9
                        If bIsInsideRange Then
                            m_ColorRanges(iMaxId).ChRg.cpMax = k
                            m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                            bIsInsideRange = False
                            bFieldEnd = True
                        End If
                    Case 10, 13
                        If Not bIsInsideRange Then Exit For
                        m_ColorRanges(iMaxId).ChRg.cpMax = k
                        m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                        bIsInsideRange = False
                        Exit For
                    Case Is > 32
                        If bInQuotes Then
                            If bEscaped Then
                                ' search for last " in row or end of range
                                If k >= m_iEndPos Then
                                    bEscaped = False
                                    bInQuotes = False
                                    If Not bIsInsideRange Then Exit For
                                    m_ColorRanges(iMaxId).ChRg.cpMax = k + 1
                                    m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                                    bIsInsideRange = False
                                    Exit For
                                ElseIf m_RTB.m_CharBytes(k) = 34 Then
                                    ' A lone quote closes the field; a doubled quote is an escaped
                                    ' quote and both bytes are skipped. k + 1 stays in the region
                                    ' because k < m_iEndPos here.
                                    If m_RTB.m_CharBytes(k + 1) <> 34 Then
                                        bEscaped = False
                                        bInQuotes = False
                                        iFieldCount += 1
                                        If bIsInsideRange Then
                                            m_ColorRanges(iMaxId).ChRg.cpMax = k + 1
                                            m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                                            bIsInsideRange = False
                                        End If
                                        ' Jump to the comma that ends the field, or to the byte
                                        ' before a line break so the next step lands on it; that
                                        ' comma is not seen again, which is why iFieldCount was
                                        ' raised above.
                                        k = GotoFieldEnd(k)
                                    Else
                                        k += 1
                                    End If
                                End If
                            Else
                                If m_RTB.m_CharBytes(k) = 44 Then
                                    bEscaped = False
                                    bInQuotes = False
                                    bFieldEnd = False
                                    iFieldCount += 1
                                    If bIsInsideRange Then
                                        m_ColorRanges(iMaxId).ChRg.cpMax = k
                                        m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                                        bIsInsideRange = False
                                    End If
                                ElseIf bFieldEnd Then
                                    iMaxId += 1
                                    ReDim Preserve m_ColorRanges(iMaxId)
                                    m_ColorRanges(iMaxId).ChRg.cpMin = k
                                    m_ColorRanges(iMaxId).ChRg.cpMax = k + 1
                                    m_ColorRanges(iMaxId).Color = m_ColorRanges(iMaxId - 1).Color
                                    bIsInsideRange = True
                                    bFieldEnd = False
                                End If
                            End If
                        Else
                            If m_RTB.m_CharBytes(k) = 44 Then
                                iFieldCount += 1
                            Else
                                ' bInQuotes marks being inside any field, and bEscaped that the
                                ' field opened with a quote.
                                bInQuotes = True
                                If m_RTB.m_CharBytes(k) = 34 Then
                                    bEscaped = True
                                End If

                                ' Only the first column, the comment column and columns past the
                                ' header's last field are colored. With a three-field header (last
                                ' index 2) and no comment column (-1), the fourth field of a row
                                ' (iFieldCount 3) becomes COMMENT.
                                If iFieldCount = 0 OrElse iFieldCount = m_RTB.m_nCSVCommentFieldID OrElse iFieldCount > m_RTB.m_nCSVHeaderFieldUBound Then
                                    iMaxId += 1
                                    ReDim Preserve m_ColorRanges(iMaxId)
                                    m_ColorRanges(iMaxId).ChRg.cpMin = k
                                    m_ColorRanges(iMaxId).ChRg.cpMax = k + 1
                                    If iFieldCount = m_RTB.m_nCSVCommentFieldID OrElse iFieldCount > m_RTB.m_nCSVHeaderFieldUBound Then
                                        m_ColorRanges(iMaxId).Color = CSH_COLORS.COLOR_TYPES.COMMENT
                                    ElseIf iFieldCount = 0 Then
                                        m_ColorRanges(iMaxId).Color = CSH_COLORS.COLOR_TYPES.KEYWORD
                                    End If
                                    bIsInsideRange = True
                                End If

                            End If
                        End If
                End Select
            Next
            i = k
        Next
        If bIsInsideRange Then
            ' At the buffer end the range is closed one past the last byte, which keeps GetChars
            ' within the array.
            If m_iEndPos = m_iUBound Then i = m_iUBound + 1
            m_ColorRanges(iMaxId).ChRg.cpMax = i
            m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
            bIsInsideRange = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the comma ending the current field, or the byte before a CR or LF so that the
    ''' caller's loop step lands on the break; with neither it returns m_iEndPos + 1.
    ''' </summary>
    Private Function GotoFieldEnd(iStartPos As Integer) As Integer
        Dim i As Integer
        For i = iStartPos To m_iEndPos
            Select Case m_RTB.m_CharBytes(i)
                Case 10, 13
                    Return i - 1
                Case 44
                    Return i
            End Select
        Next
        Return i
    End Function

    ' This method returns true if the line is comment
    Private Function IsCommentLine(iFirstByteOfLine As Integer, ByRef bIsEmptyLine As Boolean, ByRef iEOL As Integer) As Boolean
        iEOL = -1
        Dim i As Integer
        Dim j As Integer
        ' Skips leading blanks; a line break, or a blank at m_iEndPos, before any printable byte
        ' makes the line empty.
        For i = iFirstByteOfLine To m_iEndPos
            If m_RTB.m_CharBytes(i) = 10 OrElse m_RTB.m_CharBytes(i) = 13 OrElse (i = m_iEndPos AndAlso m_RTB.m_CharBytes(i) <= 32) Then
                iEOL = i
                bIsEmptyLine = True
                Return False
            ElseIf m_RTB.m_CharBytes(i) > 32 Then
                Exit For
            End If
        Next

        ' It is a comment if first printable char is comma: field = empty, next fields - printable.
        If m_RTB.m_CharBytes(i) = 44 Then
            For j = i To m_iEndPos
                If m_RTB.m_CharBytes(j) = 10 OrElse m_RTB.m_CharBytes(j) = 13 OrElse j = m_iEndPos Then Exit For
            Next
            iEOL = j
            Return True
        End If

        ' A quoted COMMENT takes 9 bytes and must be followed by a blank or comma inside the
        ' region; case is ignored.
        If i + 9 <= m_iEndPos AndAlso m_RTB.m_CharBytes(i) = 34 Then
            If i + 9 > m_RTB.m_CharBytes.GetUpperBound(0) OrElse m_RTB.m_CharBytes(i + 9) < 33 OrElse m_RTB.m_CharBytes(i + 9) = 44 Then
                Dim ComBytes((8)) As Byte
                Buffer.BlockCopy(m_RTB.m_CharBytes, i, ComBytes, 0, 9)
                Dim sCom As String = New String(m_Enc.GetChars(ComBytes))
                If sCom.ToUpper.CompareTo("""COMMENT""") = 0 Then
                    For j = i To m_iEndPos
                        If m_RTB.m_CharBytes(j) = 10 OrElse m_RTB.m_CharBytes(j) = 13 OrElse j = m_iEndPos Then Exit For
                    Next
                    iEOL = j
                    Return True
                Else
                    Return False
                End If
            End If
        End If

        ' Same test for an unquoted COMMENT of 7 bytes. Because the byte after the word must lie
        ' in the region, a COMMENT that ends exactly at m_iEndPos is not recognized.
        If i + 7 <= m_iEndPos Then
            If m_RTB.m_CharBytes(i + 7) < 33 OrElse m_RTB.m_CharBytes(i + 7) = 44 Then
                Dim ComBytes((6)) As Byte
                Buffer.BlockCopy(m_RTB.m_CharBytes, i, ComBytes, 0, 7)
                Dim sCom As String = New String(m_Enc.GetChars(ComBytes))
                If sCom.ToUpper.CompareTo("COMMENT") = 0 Then
                    For j = i To m_iEndPos
                        If m_RTB.m_CharBytes(j) = 10 OrElse m_RTB.m_CharBytes(j) = 13 OrElse j = m_iEndPos Then Exit For
                    Next
                    iEOL = j
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function
#End Region ' GetColorRangesCSV()

#Region "GetSelectionRanges()"
    ''' <summary>
    ''' Splits the region into SELECTED_TEXT ranges at tabs and line breaks. Each range ends at
    ''' m_iEndPos at most, so the byte at m_iEndPos is not covered. Example: bytes ab, tab, cd with
    ''' the region 0 to 4 give ranges 0 to 2 and 3 to 4.
    ''' </summary>
    Private Sub GetSelectionRanges()
        Dim bIsInsideRange As Boolean

        Dim iMaxId As Integer = 0
        Dim i As Integer

        If m_RTB.m_CharBytes(m_iStartPos) <> 9 Then
            ReDim Preserve m_ColorRanges(iMaxId)
            m_ColorRanges(iMaxId).ChRg.cpMin = m_iStartPos
            m_ColorRanges(iMaxId).ChRg.cpMax = m_iEndPos
            m_ColorRanges(iMaxId).Color = CSH_COLORS.COLOR_TYPES.SELECTED_TEXT
            bIsInsideRange = True
        End If

        For i = m_iStartPos To m_iEndPos
            Select Case m_RTB.m_CharBytes(i)
                ' Tabs and line breaks close the current range; every other byte, spaces included,
                ' opens or extends one.
                Case 9, 10, 13
                    If bIsInsideRange Then
                        m_ColorRanges(iMaxId).ChRg.cpMax = i
                        m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
                        bIsInsideRange = False
                    End If
                Case Else
                    If Not bIsInsideRange Then
                        iMaxId += 1
                        ReDim Preserve m_ColorRanges(iMaxId)
                        m_ColorRanges(iMaxId).ChRg.cpMin = i
                        m_ColorRanges(iMaxId).ChRg.cpMax = m_iEndPos
                        m_ColorRanges(iMaxId).Color = CSH_COLORS.COLOR_TYPES.SELECTED_TEXT
                        bIsInsideRange = True
                    End If
            End Select
        Next

        If bIsInsideRange Then
            i = m_iEndPos
            m_ColorRanges(iMaxId).ChRg.cpMax = i
            m_ColorRanges(iMaxId).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iMaxId).ChRg.cpMin, m_ColorRanges(iMaxId).ChRg.cpMax - m_ColorRanges(iMaxId).ChRg.cpMin)
            bIsInsideRange = False
        End If
    End Sub
#End Region ' GetSelectionRanges()

End Class
