Option Strict On
Option Explicit On 

Imports SHEditBox.CSH_COLORS.COLOR_TYPES
Imports Scripting
Imports System.Text

Friend Class CColorRangesCollector
    Inherits CColorRangesCollectorBase

    ''' <summary>
    ''' Editor supplying the byte buffer, document type, keyword dictionary and comments-only flag.
    ''' </summary>
    Private m_RTB As RTB
    ''' <summary>
    ''' Reset to Nothing on each call and grown one slot per range with ReDim Preserve, so it stays
    ''' Nothing when no range is found.
    ''' </summary>
    Private m_ColorRanges() As COLOR_RANGE
    Private m_iStartPos As Integer
    ''' <summary>
    ''' Inclusive last byte offset; ranges opened mid-scan take it as a provisional cpMax until a
    ''' closing byte sets the real end.
    ''' </summary>
    Private m_iEndPos As Integer
    ''' <summary>
    ''' Upper bound of m_CharBytes, refreshed per call; two-byte marker lookahead stops here instead
    ''' of reading past the buffer.
    ''' </summary>
    Private m_iUBound As Integer
    ''' <summary>
    ''' Offsets and lengths are in bytes; this decodes each closed span into its Chars.
    ''' </summary>
    Private m_Enc As Encoding = Encoding.Default

    Friend Sub New(ByRef oRTB As RTB)
        m_RTB = oRTB
    End Sub

    ''' <summary>
    ''' Selection mode takes priority over the document type; the returned array is Nothing when the
    ''' chosen scanner produced no range.
    ''' </summary>
    Friend Overrides Sub GetRanges(ByVal iStartPos As Integer, ByVal iEndPos As Integer, ByRef ColorRngs() As COLOR_RANGE, Optional ByVal bForSelection As Boolean = False)
        m_iStartPos = iStartPos
        m_iUBound = m_RTB.m_CharBytes.GetUpperBound(0)
        m_iEndPos = iEndPos
        m_ColorRanges = Nothing
        If bForSelection Then
            GetSelectionRanges()
        ElseIf m_RTB.m_DocType = DOC_TYPES.SQS Then
            GetColorRangesSL()
        Else
            GetColorRangesML()
        End If
        ColorRngs = m_ColorRanges
    End Sub

    Private Sub GetColorRangesML()
        Dim bInLineComment, bInBlockComment, bInQuote, bRangeOpen As Boolean
        Dim KwdChars() As Char
        Dim iPos, iLen As Integer
        Dim iIdx As Integer = -1
        Dim iScan As Integer = m_iStartPos

        ' A start inside a comment, as the editor's IsPosInComment reports, begins in
        ' block-comment state with a COMMENT range from the first byte above 32; when no such byte
        ' comes before m_iEndPos, nothing is returned.
        If m_RTB.IsPosInComment(m_iStartPos, Nothing) Then
            For iScan = m_iStartPos To m_iEndPos
                If m_RTB.m_CharBytes(iScan) > 32 Then Exit For
            Next
            If iScan >= m_iEndPos Then Exit Sub
            iIdx += 1
            ReDim Preserve m_ColorRanges(iIdx)
            m_ColorRanges(iIdx).ChRg.cpMin = iScan
            m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.COMMENT
            bInBlockComment = True
            bRangeOpen = True
        End If

        For iPos = iScan To m_iEndPos
            Select Case m_RTB.m_CharBytes(iPos)
                Case 10, 13
                    ' The double negation means a line comment, block comment or quote is active;
                    ' its range ends before the break byte.
                    If Not (Not bInLineComment And Not bInBlockComment And Not bInQuote) Then
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos
                        m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                        bRangeOpen = False
                        ' Skips whitespace, further breaks included, and sets iPos one before the
                        ' next visible byte so the loop's Next lands on the reopened comment.
                        If bInBlockComment AndAlso iPos < m_iEndPos Then
                            For iScan = iPos + 1 To m_iEndPos
                                If m_RTB.m_CharBytes(iScan) > 32 Then Exit For
                            Next
                            If iScan >= m_iEndPos Then Exit Sub
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iScan
                            m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.COMMENT
                            iPos = iScan - 1
                            bRangeOpen = True
                        End If
                        bInQuote = False
                        bInLineComment = False
                    End If

                Case 34
                    ' The opening quote starts a one-byte QUOTE range and the closing one extends
                    ' it to include itself, e.g. "ab" at offsets 5 to 8 gives cpMin 5, cpMax 9.
                    If Not bInLineComment AndAlso Not bInBlockComment AndAlso Not m_RTB.m_bSHCommentsOnly Then
                        bInQuote = Not bInQuote
                        If bInQuote Then
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iPos
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.QUOTE
                            bRangeOpen = True
                        Else
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                            bRangeOpen = False
                        End If
                    End If

                ' A slash starts a comment only before another slash or a star, and iPos += 1
                ' consumes that second byte; a slash on the buffer's last byte ends the scan,
                ' leaving the final block to close any open range.
                Case 47
                    If Not bInQuote AndAlso Not bInLineComment AndAlso Not bInBlockComment Then
                        If iPos = m_iUBound Then Exit For
                        If m_RTB.m_CharBytes(iPos + 1) = 47 OrElse m_RTB.m_CharBytes(iPos + 1) = 42 Then
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iPos
                            m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.COMMENT
                            If m_RTB.m_CharBytes(iPos + 1) = 47 Then
                                bInLineComment = True
                            ElseIf m_RTB.m_CharBytes(iPos + 1) = 42 Then
                                bInBlockComment = True
                            End If
                            bRangeOpen = True
                            iPos += 1
                        End If
                    End If

                Case 42
                    If bInBlockComment Then
                        If iPos = m_iUBound Then Exit For
                        If m_RTB.m_CharBytes(iPos + 1) = 47 Then
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 2
                            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                            bInBlockComment = False
                            bRangeOpen = False
                            iPos += 1
                        End If
                    End If

                Case 9
                    ' With a range open, a tab closes it and the scan looks ahead; for a quote or
                    ' line comment, a line break found first ends it instead, and GoTo NextChar
                    ' resumes after that break without rerunning the newline case. A tab between
                    ' ranges is ignored.
                    If bRangeOpen Then
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos
                        m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                        bRangeOpen = False
                        For iScan = iPos + 1 To m_iEndPos
                            If bInQuote OrElse bInLineComment Then
                                If m_RTB.m_CharBytes(iScan) = 13 OrElse m_RTB.m_CharBytes(iScan) = 10 Then
                                    bInQuote = False
                                    bInLineComment = False
                                    iPos = iScan
                                    GoTo NextChar
                                End If
                            End If
                            If m_RTB.m_CharBytes(iScan) > 32 Then
                                iIdx += 1
                                ReDim Preserve m_ColorRanges(iIdx)
                                m_ColorRanges(iIdx).ChRg.cpMin = iScan
                                m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
                                ' The copied color keeps a quote or comment colored after the tab.
                                m_ColorRanges(iIdx).Color = m_ColorRanges(iIdx - 1).Color
                                bRangeOpen = True
                                Exit For
                            End If
                        Next
                        ' Resumes on the reopened range's first byte; with nothing visible left,
                        ' iScan is m_iEndPos + 1 and the loop ends.
                        iPos = iScan - 1
                    End If

                Case Else
                    ' Collects the run of word bytes starting here and looks it up; iPos = iScan -
                    ' 1 below then skips the whole word, matched or not.
                    If Not bRangeOpen AndAlso Not m_RTB.m_bSHCommentsOnly AndAlso IsPosibleKwdByte(m_RTB.m_CharBytes(iPos)) Then
                        For iScan = iPos + 1 To m_iEndPos
                            If Not IsPosibleKwdByte(m_RTB.m_CharBytes(iScan)) Then Exit For
                        Next
                        ' The run stopped on the buffer's last byte while it is still a word byte,
                        ' so that byte is pulled in: bytes "abc" with m_iEndPos 1 and iPos 0 end
                        ' the loop at iScan 2 = m_iUBound, giving "abc".
                        If iScan = m_iUBound AndAlso IsPosibleKwdByte(m_RTB.m_CharBytes(iScan)) Then
                            iScan += 1
                        End If
                        iLen = iScan - iPos
                        ReDim KwdChars(iLen - 1)
                        m_Enc.GetChars(m_RTB.m_CharBytes, iPos, iLen, KwdChars, 0)
                        If m_RTB.m_KwdDict.Exists(New String(KwdChars)) Then
                            ' A hit equal to "class" or "#define" ignoring case is colored only
                            ' when spelled exactly in lowercase, so "Class" stays plain; other
                            ' hits are colored as written.
                            If String.Compare(New String(KwdChars), "class", True) = 0 OrElse String.Compare(New String(KwdChars), "#define", True) = 0 Then
                                If (New String(KwdChars)).CompareTo("class") = 0 OrElse (New String(KwdChars)).CompareTo("#define") = 0 Then
                                    iIdx += 1
                                    ReDim Preserve m_ColorRanges(iIdx)
                                    m_ColorRanges(iIdx).ChRg.cpMin = iPos
                                    m_ColorRanges(iIdx).ChRg.cpMax = iScan
                                    m_ColorRanges(iIdx).Chars = KwdChars
                                    m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.KEYWORD
                                End If
                            Else
                                iIdx += 1
                                ReDim Preserve m_ColorRanges(iIdx)
                                m_ColorRanges(iIdx).ChRg.cpMin = iPos
                                m_ColorRanges(iIdx).ChRg.cpMax = iScan
                                m_ColorRanges(iIdx).Chars = KwdChars
                                m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.KEYWORD
                            End If
                        End If
                        iPos = iScan - 1
                    End If
            End Select
NextChar:
        Next

        ' A normal loop exit leaves iPos at m_iEndPos + 1, while the Exit For at the buffer's last
        ' byte leaves it at m_iUBound, so it moves one past to keep that byte in the range.
        If bRangeOpen Then
            If m_iEndPos = m_iUBound Then
                iPos = m_iUBound + 1
            End If
            m_ColorRanges(iIdx).ChRg.cpMax = iPos
            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
            bRangeOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Line-oriented scanner for SQS documents: a ';' or '#' as a line's first visible byte opens a
    ''' COMMENT or LABEL range lasting to the line break, quotes are colored outside those, and
    ''' nothing carries across a break. The span's first visible byte counts as a line start, which
    ''' is why leading whitespace is skipped first.
    ''' </summary>
    Private Sub GetColorRangesSL()
        Dim bInComment, bInLabel, bInQuote, bRangeOpen As Boolean
        Dim bLineStart As Boolean
        Dim KwdChars() As Char
        Dim iPos, iLen As Integer
        Dim iIdx As Integer = -1
        bLineStart = True
        Dim iScan As Integer

        For iScan = m_iStartPos To m_iEndPos
            If m_RTB.m_CharBytes(iScan) > 32 Then Exit For
        Next

        For iPos = iScan To m_iEndPos
            Select Case m_RTB.m_CharBytes(iPos)
                Case 9
                    If bRangeOpen Then
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos
                        m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                        bRangeOpen = False
                        ' Rescans from the tab: further tabs are passed over, a line break resets
                        ' the line state and is left for the newline case, and any other byte, a
                        ' space included, opens a one-byte range of the previous color whose end
                        ' is set when it closes.
                        For iScan = iPos To m_iEndPos
                            Select Case m_RTB.m_CharBytes(iScan)
                                Case 9
                                Case 10, 13
                                    bLineStart = True
                                    bInQuote = False
                                    bInComment = False
                                    bInLabel = False
                                    Exit For
                                Case Else
                                    iIdx += 1
                                    ReDim Preserve m_ColorRanges(iIdx)
                                    m_ColorRanges(iIdx).ChRg.cpMin = iScan
                                    m_ColorRanges(iIdx).ChRg.cpMax = iScan + 1
                                    m_ColorRanges(iIdx).Color = m_ColorRanges(iIdx - 1).Color
                                    bRangeOpen = True
                                    Exit For
                            End Select
                        Next
                        ' The loop resumes on the byte at iScan, so a closing quote there is still handled.
                        iPos = iScan - 1
                    End If

                ' Whitespace after the break is skipped with iPos one before the next visible
                ' byte, so indentation does not clear bLineStart.
                Case 10, 13
                    bLineStart = True
                    bInQuote = False
                    bInComment = False
                    bInLabel = False
                    If bRangeOpen Then
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos
                        m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                        bRangeOpen = False
                    End If
                    For iScan = iPos To m_iEndPos
                        If m_RTB.m_CharBytes(iScan) > 32 Then Exit For
                    Next
                    iPos = iScan - 1

                Case 34
                    bLineStart = False
                    ' Quotes are ignored inside ';' comments and '#' labels; the closing quote
                    ' extends the latest range to include itself.
                    If Not m_RTB.m_bSHCommentsOnly AndAlso Not bInComment AndAlso Not bInLabel Then
                        bInQuote = Not bInQuote
                        If bInQuote Then
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iPos
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.QUOTE
                            bRangeOpen = True
                        Else
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                            bRangeOpen = False
                        End If
                    End If

                Case 35
                    ' In comments-only mode '#' never opens a label; otherwise only a line's first
                    ' visible byte with no range open does.
                    If m_RTB.m_bSHCommentsOnly Then
                        bLineStart = False
                    Else
                        If bLineStart AndAlso Not bRangeOpen Then
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iPos
                            m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.LABEL
                            bInLabel = True
                            bRangeOpen = True
                        End If
                        bLineStart = False
                    End If

                Case 59
                    ' This case does not test the comments-only flag, so ';' comments are colored
                    ' in that mode too.
                    If bLineStart AndAlso Not bRangeOpen Then
                        iIdx += 1
                        ReDim Preserve m_ColorRanges(iIdx)
                        m_ColorRanges(iIdx).ChRg.cpMin = iPos
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos + 1
                        m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.COMMENT
                        bInComment = True
                        bRangeOpen = True
                    End If
                    bLineStart = False

                Case Else
                    ' Any other byte, a space included, ends the line-start window. Keyword lookup
                    ' matches GetColorRangesML without its class and #define rule, and since '#'
                    ' has its own case, a word here never starts with it.
                    bLineStart = False
                    If Not bRangeOpen AndAlso Not m_RTB.m_bSHCommentsOnly AndAlso IsPosibleKwdByte(m_RTB.m_CharBytes(iPos)) Then
                        For iScan = iPos + 1 To m_iEndPos
                            If Not IsPosibleKwdByte(m_RTB.m_CharBytes(iScan)) Then Exit For
                        Next
                        If iScan = m_iUBound AndAlso IsPosibleKwdByte(m_RTB.m_CharBytes(iScan)) Then
                            iScan += 1
                        End If
                        iLen = iScan - iPos
                        ReDim KwdChars(iLen - 1)
                        m_Enc.GetChars(m_RTB.m_CharBytes, iPos, iLen, KwdChars, 0)
                        If m_RTB.m_KwdDict.Exists(New String(KwdChars)) Then
                            iIdx += 1
                            ReDim Preserve m_ColorRanges(iIdx)
                            m_ColorRanges(iIdx).ChRg.cpMin = iPos
                            m_ColorRanges(iIdx).ChRg.cpMax = iScan
                            m_ColorRanges(iIdx).Chars = KwdChars
                            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.KEYWORD
                        End If
                        iPos = iScan - 1
                    End If
            End Select
        Next

        ' This loop has no Exit For, so iPos is m_iEndPos + 1 and the open range keeps the last
        ' scanned byte.
        If bRangeOpen Then
            If m_iEndPos = m_iUBound Then
                iPos = m_iUBound + 1
            End If
            m_ColorRanges(iIdx).ChRg.cpMax = iPos
            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
            bRangeOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Tabs and line breaks each close the open SELECTED_TEXT range, and the next other byte opens
    ''' a new one, so they stay unhighlighted. Bytes past the buffer are not scanned, and the last
    ''' range ends at m_iEndPos rather than one past it.
    ''' </summary>
    Private Sub GetSelectionRanges()
        Dim bRangeOpen As Boolean
        Dim iPos As Integer
        Dim iIdx As Integer = 0

        ' A range opens at index 0 before the loop unless the start byte is a tab; a start past
        ' the buffer gets one range from m_iStartPos to m_iEndPos.
        If m_iStartPos > m_iUBound OrElse m_RTB.m_CharBytes(m_iStartPos) <> 9 Then
            ReDim Preserve m_ColorRanges(iIdx)
            m_ColorRanges(iIdx).ChRg.cpMin = m_iStartPos
            m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
            m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.SELECTED_TEXT
            bRangeOpen = True
        End If

        For iPos = m_iStartPos To m_iEndPos
            If iPos > m_iUBound Then Exit For
            Select Case m_RTB.m_CharBytes(iPos)
                Case 9, 10, 13
                    If bRangeOpen Then
                        m_ColorRanges(iIdx).ChRg.cpMax = iPos
                        m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
                        bRangeOpen = False
                    End If
                Case Else
                    If Not bRangeOpen Then
                        iIdx += 1
                        ReDim Preserve m_ColorRanges(iIdx)
                        m_ColorRanges(iIdx).ChRg.cpMin = iPos
                        m_ColorRanges(iIdx).ChRg.cpMax = m_iEndPos
                        m_ColorRanges(iIdx).Color = CSH_COLORS.COLOR_TYPES.SELECTED_TEXT
                        bRangeOpen = True
                    End If
            End Select
        Next

        If bRangeOpen Then
            iPos = m_iEndPos
            m_ColorRanges(iIdx).ChRg.cpMax = iPos
            m_ColorRanges(iIdx).Chars = m_Enc.GetChars(m_RTB.m_CharBytes, m_ColorRanges(iIdx).ChRg.cpMin, m_ColorRanges(iIdx).ChRg.cpMax - m_ColorRanges(iIdx).ChRg.cpMin)
            bRangeOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Word bytes are '#', digits, ASCII letters, underscore and the high ranges 128 to 161 and 192
    ''' to 255; any other byte, such as space, quote or slash, ends a word.
    ''' </summary>
    Private Function IsPosibleKwdByte(ByVal OneByte As Byte) As Boolean
        Select Case OneByte
            Case 35, 48 To 57, 65 To 90, 95, 97 To 122, 128 To 161, 192 To 255
                Return True
        End Select
        Return False
    End Function
End Class
