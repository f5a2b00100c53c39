''' <summary>
''' Scans a script buffer line by line, collecting label lines and checking that quotes and brackets
''' balance within each line. Labels go into m_CodeInfoCol, which is the item list of a hidden
''' ListView, and the constructor copies them into the caller's array before discarding that
''' ListView. Errors (duplicate labels and unbalanced quotes or brackets) go into m_ErrorInfoCol,
''' tagged with a zero-based line number, and that line is marked in the editor through
''' AddErrorRange. LabelExists searches the labels already collected, so duplicates are detected in
''' text order.
''' </summary>
Friend Class CodeInfoCollectorSQS
    Inherits OFPMDE.CodeInfoCollector

    ''' <summary>
    ''' A ListViewItemCollection is only reachable through a ListView, which is why the temporary
    ''' m_lvwTemp exists.
    ''' </summary>
    Private m_CodeInfoCol As ListView.ListViewItemCollection
    Private m_lvwTemp As New ListView

    ''' <summary>
    ''' arrNewItems is replaced, not filled: it comes back holding one item per label line, each
    ''' with the label text and its line number in Tag.
    ''' </summary>
    Friend Sub New(ByRef oRtb As SHEditBox.RTB, ByRef arrNewItems() As ListViewItem)
        MyBase.New(oRtb)

        'Set ListViewItemCollection object pointer to ListView object
        m_CodeInfoCol = m_lvwTemp.Items

        ' Collect and LabelExists both use m_CodeInfoCol, so it must be assigned before this call.
        Collect()

        'Dimension the array to the size of the collectiion
        ReDim arrNewItems(m_CodeInfoCol.Count - 1)

        'Copy the objects in the collection to the array
        m_CodeInfoCol.CopyTo(arrNewItems, 0)

        'Clear Local Collection
        m_CodeInfoCol.Clear()

        'Destroy the TEMP ListView
        m_lvwTemp.Dispose()
        ' Clearing before Dispose detaches the items from the temporary ListView, so the caller
        ' can add them to its own list. With no labels, the ReDim gives an empty array.
        m_lvwTemp = Nothing
    End Sub

    Private Sub Collect()

        Dim bFoundDeclaration As Boolean
        Dim bInString As Boolean
        Dim bClosing As Boolean
        Dim i As Integer
        Dim iParanDepth As Integer
        Dim iSbracketDepth As Integer
        Dim iCbracketDepth As Integer
        Dim iNextEndOfLine As Integer
        Dim oLvi As ListViewItem
        Dim sLabel As String
        Dim iLineNum As Integer

        Const DTR = 13

        Dim lUBound As Integer = m_BufText.GetUpperBound(0)
        Dim Dotr As Byte = DTR

        oLvi = New ListViewItem
        oLvi.Tag = iLineNum
        oLvi.SubItems(0).Text = CStr(iLineNum)

        For i = 0 To lUBound
            ' Bytes at or below &H20 are skipped, and the first other byte starts the scan of a
            ' line.
            If m_BufText(i) > &H20 Then
                ' NextChar clears this flag after every byte, so it holds only for the first byte
                ' scanned. As a result, the &H23 and &H3B markers count only as the line's first
                ' non-blank byte.
                bFoundDeclaration = True
                ' The scan stops at &HA or &HD. If it runs off the end, VB leaves iNextEndOfLine
                ' at lUBound + 1, which the test below uses to stop.
                For iNextEndOfLine = i To lUBound
                    Select Case m_BufText(iNextEndOfLine)
                        Case &H22
                            bInString = Not bInString
                        Case &H28
                            If bInString = False Then
                                iParanDepth = iParanDepth + 1
                            End If
                        Case &H29
                            If bInString = False Then
                                iParanDepth = iParanDepth - 1
                            End If
                        Case &H5B
                            If bInString = False Then
                                iSbracketDepth = iSbracketDepth + 1
                            End If
                        Case &H5D
                            If bInString = False Then
                                iSbracketDepth = iSbracketDepth - 1
                            End If
                        Case &H7B
                            If bInString = False Then
                                iCbracketDepth = iCbracketDepth + 1
                            End If
                        Case &H7D
                            If bInString = False Then
                                iCbracketDepth = iCbracketDepth - 1
                            End If
                        Case &HA, &HD
                            Exit For
                        Case &H23, &H3B
                            ' A marker found later in the line is treated as an ordinary byte.
                            If bFoundDeclaration = False Then GoTo NextChar
                            If m_BufText(iNextEndOfLine) = &H23 Then
                                bClosing = True
                            End If
                            ' A marked line is jumped to its next byte 13 without bracket checks.
                            ' With no such byte, lUBound + 1 stands for the end of the buffer.
                            iNextEndOfLine = Array.IndexOf(m_BufText, Dotr, iNextEndOfLine)
                            If iNextEndOfLine < 0 Then iNextEndOfLine = lUBound + 1
                            bFoundDeclaration = False
                            Exit For
                    End Select
NextChar:
                    bFoundDeclaration = False
                Next
                If bClosing Then
                    bClosing = False
                    ' The label keeps its marker byte. For example, if byte 13 sits at i + 5, five
                    ' bytes from i are decoded and trimmed. On the last line, the count runs to
                    ' the end of the buffer.
                    sLabel = New String(m_Enc.GetChars(m_BufText, i, iNextEndOfLine - i)).Trim
                    ' oLvi is Nothing here when no byte 13 has been passed since the previous line
                    ' was handled.
                    If oLvi Is Nothing Then
                        oLvi = New ListViewItem
                        oLvi.Tag = iLineNum
                    End If
                    ' The comparison ignores case. A duplicate is reported, yet still added below,
                    ' so the list can hold the same label twice.
                    If LabelExists(sLabel) Then
                        '==================================================
                        'Notify Duplicate Label
                        '--------------------------------------------------
                        oLvi.Tag = iLineNum
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_DUPLICATE_LABEL"), sLabel)

                        ' If Add throws, for instance because the item already belongs to a list,
                        ' a clone is added instead.
                        Try
                            m_ErrorInfoCol.Add(oLvi)
                        Catch ex As Exception
                            m_ErrorInfoCol.Add(oLvi.Clone())
                        End Try
                        ' Marks the label's line in the editor as an error.
                        m_RTB.AddErrorRange(iLineNum, False)
                        oLvi = Nothing
                        oLvi = New ListViewItem
                        oLvi.Tag = iLineNum
                    End If
                    oLvi.SubItems(0).Text = sLabel
                    Try
                        m_CodeInfoCol.Add(oLvi)
                    Catch ex As Exception
                        m_CodeInfoCol.Add(oLvi.Clone())
                    End Try
                    oLvi = Nothing
                End If
                ' Each imbalance kind is reported separately, unlike the single report of the SQF
                ' collector.
                If bInString Then
                    '==================================================
                    'Notify Quote Couple
                    '--------------------------------------------------
                    oLvi = New ListViewItem
                    oLvi.Tag = iLineNum
                    oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(34))
                    m_RTB.AddErrorRange(iLineNum, False)
                    m_ErrorInfoCol.Add(oLvi)
                    oLvi = Nothing
                End If
                If iParanDepth Then
                    '==================================================
                    'Notify Paran Couple
                    '--------------------------------------------------
                    oLvi = New ListViewItem
                    oLvi.Tag = iLineNum
                    ' A negative depth means more closers than openers, so the message names the
                    ' opener.
                    If iParanDepth < 0 Then
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H28))
                    Else
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H29))
                    End If
                    m_RTB.AddErrorRange(iLineNum, False)
                    m_ErrorInfoCol.Add(oLvi)
                    oLvi = Nothing
                End If
                If iSbracketDepth Then
                    '==================================================
                    'Notify Square Bracket Couple
                    '--------------------------------------------------
                    oLvi = New ListViewItem
                    oLvi.Tag = iLineNum
                    If iSbracketDepth < 0 Then
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H5B))
                    Else
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H5D))
                    End If
                    m_RTB.AddErrorRange(iLineNum, False)
                    m_ErrorInfoCol.Add(oLvi)
                    oLvi = Nothing
                End If
                If iCbracketDepth Then
                    '==================================================
                    'Notify Curly Bracket Couple
                    '--------------------------------------------------
                    oLvi = New ListViewItem
                    oLvi.Tag = iLineNum
                    If iCbracketDepth < 0 Then
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H7B))
                    Else
                        oLvi.SubItems(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLE"), Chr(&H7D))
                    End If
                    m_RTB.AddErrorRange(iLineNum, False)
                    m_ErrorInfoCol.Add(oLvi)
                    oLvi = Nothing
                End If
                'End of line. Reset flags
                iParanDepth = 0
                ' The depths are reset for every line, so a bracket opened on one line and closed
                ' on the next is reported on both lines.
                iSbracketDepth = 0
                iCbracketDepth = 0
                bInString = False
                oLvi = Nothing

                If iNextEndOfLine > lUBound Then Exit For
                ' Moving i to the line end lets the test below count that byte before Next moves
                ' past it.
                i = iNextEndOfLine
            End If
            ' Only byte 13 advances the counter. In a CR LF pair, the LF is then skipped by the
            ' blank test.
            If m_BufText(i) = &HD Then
                iLineNum = iLineNum + 1
                '************** NEW LVW ************************
                oLvi = New ListViewItem
                oLvi.Tag = iLineNum
                '***********************************************
            End If
        Next

    End Sub

    ''' <summary>
    ''' Scans the collected labels one by one. It returns True on the first case-insensitive match;
    ''' otherwise the function falls through to False.
    ''' </summary>
    Private Function LabelExists(ByVal sLabel As String) As Boolean

        Dim oLvi As ListViewItem

        If m_CodeInfoCol Is Nothing Then
            Return False
        Else
            For Each oLvi In m_CodeInfoCol
                If (StrComp(oLvi.SubItems(0).Text, sLabel, CompareMethod.Text) = 0) Then
                    Return True
                End If
            Next
        End If

    End Function

End Class
