Imports System.Text

Partial Friend Class CKeywordsCorrector
    Private m_RTB As RTB

    Private m_iUBound As Integer
    Private Enc As Encoding = Encoding.Default
    Friend Sub New(oRtb As RTB)
        m_RTB = oRtb
    End Sub

    ''' <summary>
    ''' Returns False without changes when there are no bytes, when casing is set to NEVER, or when
    ''' the document type has no rule. SQS uses the single-line pass. The other listed types use the
    ''' multi-line pass, which may start inside a comment.
    ''' </summary>
    Friend Function DoCorrect(ByRef nCharBytes() As Byte, Optional bFirstByteInMLComment As Boolean = False) As Boolean
        If nCharBytes Is Nothing OrElse m_RTB.m_bKwdCasing = KWD_CASING_TYPES.NEVER Then Return False
        m_iUBound = nCharBytes.GetUpperBound(0)
        Select Case m_RTB.m_DocType
            Case DOC_TYPES.SQS
                Return CorrectSL(nCharBytes)
            Case DOC_TYPES.SQF, DOC_TYPES.EXT, DOC_TYPES.SQM, DOC_TYPES.CPP
                Return CorrectML(nCharBytes, bFirstByteInMLComment)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' SQS: ';' as the first non-blank byte of a line starts a comment and '#' a label; both run to
    ''' the line break. '"' opens and closes a quote outside them, and a line break ends it.
    ''' </summary>
    Private Function CorrectSL(ByRef nCharBytes() As Byte) As Boolean
        Dim bLineStart As Boolean = True
        Dim bInComment, bInLabel, bInQuotes, bModified As Boolean
        Dim i, iEnd As Integer

        For i = 0 To m_iUBound
            Select Case nCharBytes(i)
                Case 10, 13
                    bLineStart = True
                    bInComment = False
                    bInLabel = False
                    bInQuotes = False
                Case 0 To 32
                    ' Blanks before the first character keep the line start.
                Case 34
                    bLineStart = False
                    If Not bInComment AndAlso Not bInLabel Then bInQuotes = Not bInQuotes
                Case 59
                    If bLineStart Then bInComment = True
                    bLineStart = False
                Case Else
                    If bLineStart AndAlso nCharBytes(i) = 35 Then bInLabel = True
                    bLineStart = False
                    If IsPosibleKwdByte(nCharBytes(i)) Then
                        iEnd = GetWordEnd(nCharBytes, i)
                        If IsCorrectable(bInQuotes, bInComment OrElse bInLabel) AndAlso _
                            CorrectWord(nCharBytes, i, iEnd) Then bModified = True
                        i = iEnd - 1
                    End If
            End Select
        Next
        Return bModified
    End Function

    ''' <summary>
    ''' SQF, EXT, SQM, CPP: '//' comments run to the line break, '/* */' comments across lines and
    ''' may have begun before the first byte. '"' quotes end at a line break.
    ''' </summary>
    Private Function CorrectML(ByRef nCharBytes() As Byte, ByVal bFirstByteInMLComment As Boolean) As Boolean
        Dim bInMComment As Boolean = bFirstByteInMLComment
        Dim bInLComment, bInQuotes, bModified As Boolean
        Dim i, iEnd As Integer

        For i = 0 To m_iUBound
            Select Case nCharBytes(i)
                Case 10, 13
                    bInLComment = False
                    bInQuotes = False
                Case 34
                    If Not bInLComment AndAlso Not bInMComment Then bInQuotes = Not bInQuotes
                Case 47
                    If Not bInQuotes AndAlso Not bInLComment AndAlso Not bInMComment AndAlso i < m_iUBound Then
                        If nCharBytes(i + 1) = 47 Then
                            bInLComment = True
                            i += 1
                        ElseIf nCharBytes(i + 1) = 42 Then
                            bInMComment = True
                            i += 1
                        End If
                    End If
                Case 42
                    If bInMComment AndAlso i < m_iUBound AndAlso nCharBytes(i + 1) = 47 Then
                        bInMComment = False
                        i += 1
                    End If
                Case Else
                    If IsPosibleKwdByte(nCharBytes(i)) Then
                        iEnd = GetWordEnd(nCharBytes, i)
                        If IsCorrectable(bInQuotes, bInLComment OrElse bInMComment) AndAlso _
                            CorrectWord(nCharBytes, i, iEnd) Then bModified = True
                        i = iEnd - 1
                    End If
            End Select
        Next
        Return bModified
    End Function

    ''' <summary>
    ''' NORMAL corrects code only; QUOTES everything but quoted text (comments and labels too);
    ''' ALWAYS everything.
    ''' </summary>
    Private Function IsCorrectable(ByVal bInQuotes As Boolean, ByVal bInComment As Boolean) As Boolean
        Select Case m_RTB.m_bKwdCasing
            Case KWD_CASING_TYPES.NORMAL
                Return Not bInQuotes AndAlso Not bInComment
            Case KWD_CASING_TYPES.QUOTES
                Return Not bInQuotes
            Case KWD_CASING_TYPES.ALWAYS
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the position after the word that starts at iStart.
    ''' </summary>
    Private Function GetWordEnd(ByRef nCharBytes() As Byte, ByVal iStart As Integer) As Integer
        Dim iEnd As Integer = iStart + 1
        While iEnd <= m_iUBound AndAlso IsPosibleKwdByte(nCharBytes(iEnd))
            iEnd += 1
        End While
        Return iEnd
    End Function

    ''' <summary>
    ''' Rewrites the word iStart to iEnd (exclusive) in place with the dictionary's spelling. The
    ''' significant keywords 'class' and '#define' are only read in lower case: CONVERT_TO_LOWER
    ''' writes them so, CHECK_LOWER leaves them as typed (the code check reports any other case),
    ''' IGNORE treats them as other keywords.
    ''' </summary>
    Private Function CorrectWord(ByRef nCharBytes() As Byte, ByVal iStart As Integer, ByVal iEnd As Integer) As Boolean
        Dim sWord As String = Enc.GetString(nCharBytes, iStart, iEnd - iStart)
        If Not m_RTB.m_KwdDict.Exists(sWord) Then Return False

        Dim sKwd As String = CStr(m_RTB.m_KwdDict.Item(sWord))
        If String.Compare(sWord, "class", True) = 0 OrElse String.Compare(sWord, "#define", True) = 0 Then
            Select Case m_RTB.m_KwdSignfHandling
                Case SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER
                    sKwd = sWord.ToLower()
                Case SIGNIFICANT_KWD_HANDLING.CHECK_LOWER
                    Return False
            End Select
        End If
        If String.CompareOrdinal(sKwd, sWord) = 0 Then Return False

        Dim KwdBytes() As Byte = Enc.GetBytes(sKwd)
        If KwdBytes.Length <> iEnd - iStart Then Return False
        Buffer.BlockCopy(KwdBytes, 0, nCharBytes, iStart, KwdBytes.Length)
        Return True
    End Function

    ''' <summary>
    ''' Accepts #, digits, ASCII letters, underscore and the upper ANSI bytes as possible keyword
    ''' bytes.
    ''' </summary>
    Private Function IsPosibleKwdByte(OneByte As Byte) As Boolean
        Select Case OneByte
            Case 35, 48 To 57, 65 To 90, 95, 97 To 122, 128 To 161, 192 To 255 'Native range starts with 128 (Default.GetBytes)
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
