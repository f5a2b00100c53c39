''' <summary>
''' Scans the editor's byte buffer once, at construction, to check that double quotes and round,
''' square and curly brackets are balanced across the whole text. Quotes switch an in-string flag,
''' and brackets inside a string are ignored. At each slash outside a string, Collect hands the
''' position to SkipComments, which returns the last index to pass over. If a count is left
''' unbalanced, one error item is added to m_ErrorInfoCol, and no position is recorded with it.
''' </summary>
Friend Class CodeInfoCollectorSQF
    Inherits OFPMDE.CodeInfoCollector

    ''' <summary>
    ''' The scan runs only here, right after the base constructor, so new text needs a new instance
    ''' to be checked.
    ''' </summary>
    Friend Sub New(ByRef oRtb As SHEditBox.RTB)
        MyBase.New(oRtb)
        Collect()
    End Sub

    Private Sub Collect()

        Dim bInString As Boolean 'If we going through a string
        Dim i As Integer
        Dim iParanDepth As Integer
        Dim iSbracketDepth As Integer
        Dim iCbracketDepth As Integer
        Dim lvi As New ListViewItem

        ' Depths are counted over the whole buffer, not per line, so a "(" on one line and a ")"
        ' on a later line balance; only the final values matter.
        For i = 0 To m_iUBound

            Select Case m_BufText(i)
                Case &H22 'Double Quote
                    ' A doubled quote toggles the flag twice, so it leaves the string state as it
                    ' was.
                    bInString = Not bInString
                Case &H28 ' Left Paran
                    If bInString = False Then
                        iParanDepth = iParanDepth + 1
                    End If
                Case &H29 ' Right Paran
                    If bInString = False Then
                        iParanDepth = iParanDepth - 1
                    End If
                Case &H5B 'Left Square Bracket
                    If bInString = False Then
                        iSbracketDepth = iSbracketDepth + 1
                    End If
                Case &H5D 'Right Square Bracket
                    If bInString = False Then
                        iSbracketDepth = iSbracketDepth - 1
                    End If
                Case &H7B 'Left Curly Bracket
                    If bInString = False Then
                        iCbracketDepth = iCbracketDepth + 1
                    End If
                Case &H7D 'Right Curly Bracket
                    If bInString = False Then
                        iCbracketDepth = iCbracketDepth - 1
                    End If
                Case &H2F 'Possible comment
                    If bInString = False Then
                        ' A slash in the final position cannot begin a two-byte comment, and it is
                        ' the last byte anyway.
                        If i = m_iUBound Then Exit For
                        ' Next then moves one past the returned index, so the returned byte itself
                        ' is never examined; an ordinary slash comes back unchanged and scanning
                        ' simply goes on.
                        i = SkipComments(i)
                    End If
            End Select

        Next

        ' Only the first imbalance is reported, tested in the order quote, round, square, curly. A
        ' negative depth means extra closers, e.g. "a))" gives -1 and names "(", while +2 names
        ' ")".
        If bInString Then
            lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H22))
            m_ErrorInfoCol.Add(lvi)
        ElseIf iParanDepth Then
            If iParanDepth < 0 Then
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H28))
            Else
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H29))
            End If
            m_ErrorInfoCol.Add(lvi)
        ElseIf iSbracketDepth Then
            If iSbracketDepth < 0 Then
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H5B))
            Else
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H5D))
            End If
            m_ErrorInfoCol.Add(lvi)
        ElseIf iCbracketDepth Then
            If iCbracketDepth < 0 Then
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H7B))
            Else
                lvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), Chr(&H7D))
            End If
            m_ErrorInfoCol.Add(lvi)
        End If

        iParanDepth = 0
        iSbracketDepth = 0
        iCbracketDepth = 0
        bInString = False
        lvi = Nothing

    End Sub

    ''' <summary>
    ''' Returns the index of the last byte of a comment that starts at iPos, or iPos itself when no
    ''' comment starts there.
    ''' </summary>
    Private Function SkipComments(ByVal iPos As Integer) As Integer

        Const DTR = 13

        Dim crComment As SHEditBox.CHARRANGE
        Dim bOpenComment As Boolean
        Dim DotR As Byte = DTR
        Dim x As Integer

        ' Block comments are recognised by the editor, and the end of the range it reports is
        ' used.
        bOpenComment = m_RTB.IsPosInComment(iPos, crComment)

        If bOpenComment Then
            'We have an open comment.
            Return crComment.cpMax
        Else
            If iPos < m_iUBound Then
                ' For a line comment, the search starts at iPos and returns the next byte 13; with
                ' none, m_iUBound makes the caller's loop finish.
                If m_BufText(iPos + 1) = &H2F Then
                    x = Array.IndexOf(m_BufText, DotR, iPos)
                    If x > -1 Then
                        Return x
                    Else
                        Return m_iUBound
                    End If
                Else
                    Return iPos
                End If
            Else
                Return iPos
            End If
        End If

    End Function


End Class
