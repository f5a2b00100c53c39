' Reads the CSV header row from the editor's byte buffer and lists the first-column names of the
' data rows. GetCSVHeaderInfo splits the first non-blank line with ParseRow and requires its first
' field to be LANGUAGE. It then stores the header fields, their last index, the comment column,
' the header line number and any error on the editor. GetRowNames reads that header line number,
' so it returns Nothing unless the last header parse succeeded. Line numbers in both methods count
' CR bytes.
Imports System.Text

Friend Class CsvParser
    Private m_RTB As RTB

    Private m_Enc As Encoding = Encoding.Default
#Region "GetCSVHeaderInfo()"

    Friend Sub New(ByRef oRTB As RTB)
        m_RTB = oRTB
    End Sub

    Friend Function GetCSVHeaderInfo() As Boolean

        ' Reset first so a failed parse leaves no header line and no old error marks; the last
        ' field index and comment column keep their previous values until a header is accepted.
        m_RTB.m_iCSVHeaderLineID = -1
        m_RTB.m_CSVHeaderError = CSV_HEADER_ERRORS.NO_ERROR
        m_RTB.ClearErrorRanges()

        Dim iLineCntr As Integer
        Dim i As Integer
        Dim iEOL As Integer
        Dim j As Integer

        Try
            j = m_RTB.m_CharBytes.GetUpperBound(0)

        Catch err As Exception
            Return False

        End Try
        For i = 0 To j
            Select Case m_RTB.m_CharBytes(i)
                ' Control bytes and spaces before the header are skipped. Only CR counts a line, so
                ' with LF-only line ends the header line number stays 0.
                Case Is <= 32
                    If m_RTB.m_CharBytes(i) = 13 Then iLineCntr += 1
                Case Else
                    ' The header line ends at the first CR or LF; without one, iEOL ends at j + 1
                    ' and the line takes the rest of the buffer.
                    For iEOL = i To j
                        If m_RTB.m_CharBytes(iEOL) = 13 OrElse m_RTB.m_CharBytes(iEOL) = 10 Then Exit For
                    Next
                    m_RTB.m_sCSVHeader = ParseRow(New String(m_Enc.GetChars(m_RTB.m_CharBytes, i, iEOL - i)))
                    If m_RTB.m_sCSVHeader Is Nothing Then
                        m_RTB.m_CSVHeaderError = CSV_HEADER_ERRORS.MISSING_HEADER
                        Return False
                    End If
                    ' An empty first field, as when the line starts with a comma, is refused.
                    If m_RTB.m_sCSVHeader(0) Is Nothing OrElse m_RTB.m_sCSVHeader(0).Length = 0 Then
                        m_RTB.m_CSVHeaderError = CSV_HEADER_ERRORS.BAD_FIRST_FIELD
                        Return False
                    End If
                    ' Quotes and surrounding spaces are ignored and case does not matter, so
                    ' "Language" passes. A wrong name also adds an error range on the header line
                    ' that spans the first field's length from its first byte.
                    If m_RTB.m_sCSVHeader(0).Replace(Chr(34), String.Empty).ToUpper.Trim.CompareTo("LANGUAGE") <> 0 Then
                        m_RTB.m_CSVHeaderError = CSV_HEADER_ERRORS.BAD_FIRST_FIELD
                        m_RTB.AddErrorRange(iLineCntr, True, i, i + m_RTB.m_sCSVHeader(0).Length)
                        m_RTB.m_sCSVHeader = Nothing
                        Return False
                    End If
                    ' Last header field index; CColorRangesCollectorCSV colors row fields past it
                    ' as comments.
                    m_RTB.m_nCSVHeaderFieldUBound = CShort(m_RTB.m_sCSVHeader.GetUpperBound(0))
                    ' The first field equal to COMMENT, ignoring quotes and case but not spaces,
                    ' becomes the comment column.
                    For iEOL = 0 To m_RTB.m_nCSVHeaderFieldUBound
                        If m_RTB.m_sCSVHeader(iEOL) IsNot Nothing AndAlso m_RTB.m_sCSVHeader(iEOL).Replace(Chr(34), String.Empty).ToUpper.CompareTo("COMMENT") = 0 Then
                            m_RTB.m_nCSVCommentFieldID = CShort(iEOL)
                            m_RTB.m_iCSVHeaderLineID = iLineCntr
                            Return True
                        End If
                    Next
                    m_RTB.m_iCSVHeaderLineID = iLineCntr
                    m_RTB.m_nCSVCommentFieldID = -1
                    Return True
            End Select
        Next

        ' Reached only when every byte in the buffer is 32 or below.
        m_RTB.m_CSVHeaderError = CSV_HEADER_ERRORS.UNSPECIFIED
        m_RTB.m_sCSVHeader = Nothing
        Return False

    End Function

#End Region ' GetCSVHeaderInfo()

#Region "GetRowNames()"
    Friend Function GetRowNames() As ListViewItem()

        If m_RTB.m_iCSVHeaderLineID = -1 Then Return Nothing

        Dim i As Integer
        Dim j As Integer
        Dim iRowCntr As Integer
        Dim bIsComment As Boolean
        Dim bInQuotes As Boolean
        Dim bFieldEnd As Boolean
        Dim iMax As Integer = m_RTB.m_CharBytes.GetUpperBound(0)
        Dim iRowNbr As Integer = -1
        Dim iStartPos As Integer

        Dim oLstItm As ListViewItem

        Dim oLstViewItems() As ListViewItem

        ' Counts CRs up to the first printable byte past the header line. If there is none,
        ' including when lines end in LF only so the count never passes the header line, the
        ' result is Nothing.
        For i = 0 To iMax
            If m_RTB.m_CharBytes(i) = 13 Then
                iRowCntr += 1
            ElseIf m_RTB.m_CharBytes(i) > 32 AndAlso iRowCntr > m_RTB.m_iCSVHeaderLineID Then
                Exit For
            End If
        Next

        ' One pass per row: j stops on the row's CR, i takes it and the loop step moves past it.
        For i = i To iMax
            bInQuotes = False
            bIsComment = False
            bFieldEnd = False
            For j = i To iMax
                Select Case m_RTB.m_CharBytes(j)
                    Case 13
                        iRowCntr += 1
                        Exit For
                    Case Is > 32
                        If Not bFieldEnd Then
                            If bIsComment Then
                                ' Quoted first field: the item keeps its quotes, and a doubled
                                ' quote is skipped as an escaped one.
                                If bInQuotes AndAlso m_RTB.m_CharBytes(j) = 34 Then
                                    If j < iMax Then
                                        If m_RTB.m_CharBytes(j + 1) <> 34 Then
                                            oLstItm = New ListViewItem
                                            oLstItm.SubItems(0).Text = New String(m_Enc.GetChars(m_RTB.m_CharBytes, iStartPos, j - iStartPos + 1))
                                            oLstItm.Tag = iRowCntr
                                            iRowNbr += 1
                                            ReDim Preserve oLstViewItems(iRowNbr)
                                            oLstViewItems(iRowNbr) = oLstItm
                                            bFieldEnd = True
                                        Else
                                            j += 1
                                        End If
                                    ElseIf m_RTB.m_CharBytes(j) = 34 Then
                                        oLstItm = New ListViewItem
                                        oLstItm.SubItems(0).Text = New String(m_Enc.GetChars(m_RTB.m_CharBytes, iStartPos, j - iStartPos + 1))
                                        oLstItm.Tag = iRowCntr
                                        iRowNbr += 1
                                        ReDim Preserve oLstViewItems(iRowNbr)
                                        oLstViewItems(iRowNbr) = oLstItm
                                        bFieldEnd = True
                                    End If
                                    ' A first field reading COMMENT (any case, quotes and spaces
                                    ' ignored) is taken back off the list; if it was the only
                                    ' item, the array becomes empty rather than Nothing.
                                    If bFieldEnd Then
                                        If oLstViewItems(iRowNbr).SubItems(0).Text.Trim.ToUpper.Replace(Chr(34), String.Empty).CompareTo("COMMENT") = 0 Then
                                            iRowNbr -= 1
                                            ReDim Preserve oLstViewItems(iRowNbr)
                                        End If
                                    End If
                                ElseIf Not bInQuotes Then
                                    ' An unquoted first field ends only at a comma, so one that
                                    ' runs to the line break yields no item.
                                    If m_RTB.m_CharBytes(j) = 44 Then
                                        oLstItm = New ListViewItem
                                        oLstItm.SubItems(0).Text = New String(m_Enc.GetChars(m_RTB.m_CharBytes, iStartPos, j - iStartPos))
                                        oLstItm.Tag = iRowCntr
                                        iRowNbr += 1
                                        ReDim Preserve oLstViewItems(iRowNbr)
                                        oLstViewItems(iRowNbr) = oLstItm
                                        bFieldEnd = True
                                        If oLstViewItems(iRowNbr).SubItems(0).Text.Trim.ToUpper.Replace(Chr(34), String.Empty).CompareTo("COMMENT") = 0 Then
                                            iRowNbr -= 1
                                            ReDim Preserve oLstViewItems(iRowNbr)
                                        End If
                                    End If
                                End If
                            Else
                                ' A leading comma means an empty first field, so the row gets no
                                ' item.
                                If m_RTB.m_CharBytes(j) = 44 Then
                                    bFieldEnd = True
                                Else
                                    bIsComment = True
                                    iStartPos = j
                                    If m_RTB.m_CharBytes(j) = 34 Then bInQuotes = True
                                End If
                            End If
                        End If
                End Select
            Next
            i = j
        Next
        Return oLstViewItems
    End Function
#End Region ' GetRowNames()

#Region "ParseRow()"

    ''' <summary>
    ''' Splits one line into fields at commas outside quotes. Quoted fields keep their quotes and
    ''' inner doubled quotes. An unquoted field drops leading blanks but keeps trailing ones. An
    ''' empty field between two commas is left Nothing, and a trailing comma adds no field. Example:
    ''' LANGUAGE,"Eng, US",,Comment gives LANGUAGE, "Eng, US", Nothing and Comment. Returns Nothing
    ''' for a line that is empty or holds only blanks.
    ''' </summary>
    Private Function ParseRow(sRow As String) As String()
        If sRow Is Nothing OrElse sRow.Length = 0 Then Return Nothing
        Dim bInQuotes As Boolean

        Dim nCharBytes() As Byte = Encoding.Default.GetBytes(sRow.ToCharArray)

        Dim iMax As Integer = nCharBytes.GetUpperBound(0)
        Dim i As Integer
        Dim j As Integer
        Dim iFieldIdx As Integer = -1
        Dim iFieldStartPos As Integer
        Dim FieldBytes() As Byte
        Dim sFields() As String

        For i = 0 To iMax
            Select Case nCharBytes(i)
                ' Opening quote: scan for the closing quote, skipping doubled ones; a field with
                ' no closing quote runs to the end of the line.
                Case 34
                    If Not bInQuotes Then
                        iFieldStartPos = i
                        For j = (i + 1) To iMax
                            If j = iMax Then
                                Dim FieldBytes1((j - iFieldStartPos)) As Byte
                                Buffer.BlockCopy(nCharBytes, iFieldStartPos, FieldBytes1, 0, (j - iFieldStartPos + 1))
                                iFieldIdx += 1
                                ReDim Preserve sFields(iFieldIdx)
                                sFields(iFieldIdx) = New String(System.Text.Encoding.Default.GetChars(FieldBytes1))
                                Exit For
                            End If
                            If nCharBytes(j) = 34 Then
                                If nCharBytes((j + 1)) = 34 Then
                                    j += 1
                                Else
                                    Dim FieldBytes1((j - iFieldStartPos)) As Byte
                                    Buffer.BlockCopy(nCharBytes, iFieldStartPos, FieldBytes1, 0, (j - iFieldStartPos + 1))
                                    iFieldIdx += 1
                                    ReDim Preserve sFields(iFieldIdx)
                                    sFields(iFieldIdx) = New String(System.Text.Encoding.Default.GetChars(FieldBytes1))
                                    Exit For
                                End If
                            End If
                        Next
                        ' bInQuotes now means the quoted field has ended and its comma is still
                        ' due; that comma is swallowed without starting a new field.
                        bInQuotes = True
                        i = j
                    End If
                    Continue For
                Case 44
                    If bInQuotes Then
                        bInQuotes = False
                    Else
                        iFieldIdx += 1
                        ReDim Preserve sFields(iFieldIdx)
                    End If
                    Continue For
                ' Unquoted field: runs to the next comma (excluded) or to the last byte; i is left
                ' on the comma so it is not counted again.
                Case Is > 32
                    If Not bInQuotes Then
                        iFieldStartPos = i
                        For j = i To iMax
                            If j = iMax AndAlso nCharBytes(j) <> 44 Then
                                Dim FieldBytes1((j - iFieldStartPos)) As Byte
                                Buffer.BlockCopy(nCharBytes, iFieldStartPos, FieldBytes1, 0, (j - iFieldStartPos + 1))
                                iFieldIdx += 1
                                ReDim Preserve sFields(iFieldIdx)
                                sFields(iFieldIdx) = New String(System.Text.Encoding.Default.GetChars(FieldBytes1))
                                Exit For
                            End If
                            If nCharBytes(j) = 44 Then
                                Dim FieldBytes1((j - iFieldStartPos - 1)) As Byte
                                Buffer.BlockCopy(nCharBytes, iFieldStartPos, FieldBytes1, 0, (j - iFieldStartPos))
                                iFieldIdx += 1
                                ReDim Preserve sFields(iFieldIdx)
                                sFields(iFieldIdx) = New String(System.Text.Encoding.Default.GetChars(FieldBytes1))
                                Exit For
                            End If
                        Next
                        i = j
                    End If
            End Select
        Next

        Return sFields

    End Function
#End Region ' ParseRow()

#Region "GetCommentFieldID()"
    ''' <summary>
    ''' Returns the index of the first header field that reads COMMENT once quotes are removed,
    ''' ignoring case, or -1 when there is none.
    ''' </summary>
    Private Function GetCommentFieldID(header() As String) As Short
        Dim s As String
        For i As Short = 0 To CShort(header.GetUpperBound(0))
            s = header(i).Replace(Chr(34), String.Empty)
            If s IsNot Nothing Then
                If s.ToUpper.CompareTo("COMMENT") = 0 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
#End Region ' GetCommentFieldID()
End Class
