' Scans the editor's byte buffer to build a tree of class declarations (with nested classes and
' base-class names) and #define macros, and records diagnostics along the way. The constructor
' gives the nodes a temporary TreeView to live in, runs Collect, copies the root nodes into the
' caller's array, then detaches them and disposes the tree. Collect first checks quote and bracket
' balance, then CollectClasses walks the top level and hands each class body to GetClass, which
' recurses for nested classes and returns at the closing brace so the outer scan resumes there.
' Every scanner reads m_BufText up to m_iUBound, skips comments through SkipCommentsA, keeps its
' own quote flag that flips on each '"', and reports into m_ErrorInfoCol and, mostly,
' m_RTB.AddErrorRange.
Option Explicit On
Imports SHEditBox


Friend Class CodeInfoCollectorEXT
    Inherits CodeInfoCollector


#Region " Constructor "
    ''' <summary>
    ''' Whatever arrNewNodes held is discarded: ReDim sizes it to the number of root nodes, so a
    ''' buffer with no classes or macros yields an empty array with upper bound -1.
    ''' </summary>
    Friend Sub New(ByRef oRtb As RTB, ByRef arrNewNodes As TreeNode())
        MyBase.New(oRtb)

        m_tvwTemp = New TreeView
        ' m_CodeInfoCol must point at a live collection before Collect runs, because every
        ' root-level node is added there.
        m_CodeInfoCol = m_tvwTemp.Nodes

        Collect()
        ReDim arrNewNodes(m_CodeInfoCol.Count - 1)
        m_CodeInfoCol.CopyTo(arrNewNodes, 0)
        ' Clearing detaches the copied nodes from the temporary tree, so the caller can add them
        ' to another TreeView, which would reject nodes still owned by this one.
        m_CodeInfoCol.Clear()
        m_tvwTemp.Dispose()
        m_tvwTemp = Nothing
    End Sub
#End Region

#Region " Private Methods "


    ''' <summary>
    ''' At most one balance message is added, for the first unbalanced kind in the order quotes,
    ''' parentheses, brackets, braces; the counters are plain sums, so ")(" nets to zero and is not
    ''' reported.
    ''' </summary>
    Private Sub Collect()
        Dim lngB, lngRP, lngRB, lngCB As Integer
        Dim bQuotes As Boolean

        Debug.WriteLine("#######################################")
        Debug.WriteLine("CodeInfoCollector: Collecting...")
        Dim li As New ListViewItem
        For lngB = 0 To m_iUBound

            Select Case m_BufText(lngB)
                Case 47 '#/
                    If Not bQuotes Then
                        ' SkipCommentsA returns the position where the comment ends, or lngB
                        ' itself for a lone '/'; the Next then steps past it, so brackets inside
                        ' comments are not counted.
                        lngB = SkipCommentsA(lngB)
                    End If

                Case 34 '#"
                    bQuotes = Not bQuotes
                Case 40 '#(
                    If Not bQuotes Then lngRP += 1
                Case 41 ' #)
                    If Not bQuotes Then lngRP -= 1
                Case 91 '#[
                    If Not bQuotes Then lngRB += 1
                Case 93 ' #]
                    If Not bQuotes Then lngRB -= 1
                Case 123 ' #{
                    If Not bQuotes Then lngCB += 1
                Case 125 ' #}
                    If Not bQuotes Then lngCB -= 1
                    Dim lngX As Integer = lngB
                Case Else
            End Select

        Next

        ' A nonzero counter converts to True in the ElseIf tests below. Example: "(a))" leaves
        ' lngRP at -1, so the message is formatted with "(".
        If bQuotes Then
            li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), """")
            m_ErrorInfoCol.Add(li)
        ElseIf lngRP Then
            If lngRP < 0 Then
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), "(")
            Else
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), ")")
            End If

            m_ErrorInfoCol.Add(li)
        ElseIf lngRB Then
            If lngRB < 0 Then
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), "[")

            Else
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), "]")
            End If

            m_ErrorInfoCol.Add(li)
        ElseIf lngCB Then
            If lngCB < 0 Then
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), "{")

            Else
                li.SubItems.Item(0).Text = FormatMsg(GetRsc("ERR_BAD_COUPLES"), "}")
            End If

            m_ErrorInfoCol.Add(li)
        End If

        lngRP = 0 : lngRB = 0 : lngCB = 0 : bQuotes = False
        li = Nothing

        ' Class collection runs even when an imbalance was reported, so a tree is still built from
        ' unbalanced text.
        CollectClasses()

    End Sub

#Region " Classes "

    '**************************************************************************
    '        CLASSES
    '**************************************************************************
    Private m_CodeInfoCol As TreeNodeCollection
    ''' <summary>
    ''' m_tvwTemp exists only during the constructor; m_CodeInfoCol is its Nodes collection and
    ''' receives every root-level class and every macro node, including macros found inside class
    ''' bodies.
    ''' </summary>
    Private m_tvwTemp As TreeView

    ''' <summary>
    ''' Top-level scan: a '#' may start "#define", a 'c' may start "class", and quotes and comments
    ''' are tracked so keywords inside them are ignored. Each class body is handed to GetClass,
    ''' whose return index becomes lngP, so bytes already scanned inside the body are not rescanned
    ''' here.
    ''' </summary>
    Private Sub CollectClasses(Optional ByVal StackID As Integer = 0)

        Dim lngP, i, I2, iX As Integer
        Dim bQuotes As Boolean
        Dim bCharStarter() As Byte = {35, 100, 101, 102, 105, 110, 101} '#define
        ' bTemp holds exactly seven bytes (upper bound 6), the length of "#define", for the
        ' comparison below.
        Dim bTemp(6) As Byte
        Dim Starter() As Byte 'class
        Dim newkey As Byte
        Dim ParentCU, ChildCU As TreeNode
        Dim ClassName As String
        Dim BaseClassName As String

        Dim li As ListViewItem ' ListItem for Error Panel
        Dim strDefine As String
        Dim MakroName As String

        Dim bClassTemp(4) As Byte
        Starter = New Byte() {99, 108, 97, 115, 115}
        For lngP = 0 To m_iUBound

            newkey = m_BufText(lngP)
            If newkey = 47 Then '#/
                If Not bQuotes Then
                    lngP = SkipCommentsA(lngP)
                End If

            ElseIf newkey = 34 Then
                bQuotes = Not bQuotes
            ElseIf newkey = 35 Then
                ' BytePosCheck requires the '#' to start a token and the byte seven places on to
                ' be a space or control byte; if that byte lies past the end it returns False, so
                ' a "#define" ending the buffer is never taken as a macro.
                If Not bQuotes AndAlso BytePosCheck(lngP, False) Then
                    If lngP = m_iUBound Then Exit Sub
                    ' iX stops at the first byte that cannot be part of a keyword, or at m_iUBound
                    ' + 1 when the word runs to the end.
                    For iX = lngP + 1 To m_iUBound

                        If Not IsPosibleKwdByte(m_BufText(iX)) Then
                            Exit For
                        End If
                    Next

                    ' Only a seven-byte word can be "#define"; for any other length lngP moves to
                    ' the word's last byte so the Next resumes right after it. Example: "#if" at 0
                    ' gives iX = 3, and lngP becomes 2.
                    If iX - lngP <> bCharStarter.GetLength(0) Then
                        lngP = iX - 1
                    Else
                        Buffer.BlockCopy(m_BufText, lngP, bTemp, 0, bTemp.GetLength(0))

                        ' GetMakroName records its own errors and returns False when no name
                        ' follows, in which case no node is added; either way scanning resumes
                        ' after the keyword.
                        If CompareArrays(bTemp, bCharStarter) Then
                            If GetMakroName(iX, MakroName) Then
                                ChildCU = New TreeNode(MakroName)
                                ' The Tag holds the buffer index of the '#', so the node can be
                                ' mapped back to its source position.
                                ChildCU.Tag = lngP
                                ChildCU.ImageIndex = 17
                                ChildCU.SelectedImageIndex = 17
                                m_CodeInfoCol.Add(ChildCU)
                                ChildCU = Nothing
                            End If
                            lngP = iX - 1
                        Else
                            ' A word that matches "#define" only when case is ignored, such as
                            ' "#Define", gets ERR_PREPROCESSOR_THREAT over its seven bytes;
                            ' StrComp in Binary mode returns nonzero when the cases differ, which
                            ' converts to True.
                            strDefine = New String(m_Enc.GetChars(bTemp))

                            If StrComp(strDefine, "#define", CompareMethod.Text) = 0 AndAlso _
                                StrComp(strDefine, "#define", CompareMethod.Binary) Then

                                li = New ListViewItem
                                li.Tag = lngP
                                li.SubItems(0).Text = FormatMsg( _
                                                    GetRsc("ERR_PREPROCESSOR_THREAT"), strDefine)

                                m_ErrorInfoCol.Add(li)
                                m_RTB.AddErrorRange(lngP, True, lngP, lngP + 6)
                                li = Nothing
                            End If
                        End If
                    End If
                End If


            ElseIf newkey = 99 Then                             '#c=99 bAuto = class
                ' With bClass True, BytePosCheck tests the byte five places on, the one right
                ' after "class", so words such as "classes" are not taken.
                If bQuotes Or Not BytePosCheck(lngP, True) Then
                Else
                    Buffer.BlockCopy(m_BufText, lngP, bClassTemp, 0, bClassTemp.GetLength(0))
                    If CompareArrays(bClassTemp, Starter) Then

                        ' i keeps the keyword's start for the node Tag and for the no-name error,
                        ' which marks the five keyword bytes i to i + 4.
                        i = lngP
                        lngP = GetClassName(lngP + 5, ClassName)
                        If ClassName IsNot Nothing Then
                            ParentCU = New TreeNode
                            ParentCU.Text = ClassName
                            ParentCU.Tag = i

                            i = lngP

                            ' Finds the first byte above a space after the name, stepping over
                            ' comments.
                            For I2 = i To m_iUBound
                                If m_BufText(I2) = 47 Then '#/
                                    I2 = SkipCommentsA(I2)
                                ElseIf m_BufText(I2) > AscW(" "c) Then
                                    Exit For
                                End If
                            Next

                            ' When that byte is the last one or none is found, the scan ends
                            ' without adding the node, so a class header at the very end of the
                            ' buffer gets no entry.
                            If I2 >= m_iUBound Then Exit Sub

                            '#{, #: or #\
                            If m_BufText(I2) = AscW(";") Then
                                ' A ';' after the name ends a declaration without a body.
                                ParentCU.ImageIndex = 16 : ParentCU.SelectedImageIndex = 16
                                m_CodeInfoCol.Add(ParentCU)
                                ' Continue For lets the Next step past the ';', so a forward
                                ' declaration becomes a leaf node and no body is scanned.
                                lngP = I2 : Continue For
                            ElseIf m_BufText(I2) <> AscW("{") And _
                                m_BufText(I2) <> AscW(":") And _
                                 m_BufText(I2) <> AscW("\") Then

                                ' Anything else is marked as a one-byte error range.
                                li = New ListViewItem
                                li.Tag = I2
                                li.SubItems(0).Text = GetRsc("ERR_CLASS_BAD_BODY_START")
                                m_ErrorInfoCol.Add(li)
                                ' After this one-byte error, execution still falls through to the
                                ' base-name scan and body search below.
                                m_RTB.AddErrorRange(I2, True, I2, I2)
                                li = Nothing
                            End If

                        Else
                            li = New ListViewItem
                            li.Tag = i
                            li.SubItems(0).Text = GetRsc("ERR_CLASS_NO_NAME")
                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(i, True, i, i + 4)
                            ParentCU = Nothing : li = Nothing
                            Continue For
                        End If

                        ' The base-name search starts at the end of the class name, not at I2, so
                        ' a ':' and the identifier after it are picked up. Example: "class B : A
                        ' {" gives the text "B : A".
                        lngP = GetBaseClassName(lngP, BaseClassName)
                        If BaseClassName IsNot Nothing Then
                            ParentCU.Text = ClassName & " : " & BaseClassName
                        End If

                        ParentCU.ImageIndex = 16
                        ParentCU.SelectedImageIndex = 16

                        Try
                            m_CodeInfoCol.Add(ParentCU)
                        Catch ex As Exception
                            m_CodeInfoCol.Add(ParentCU.Clone)
                        End Try

                        i = lngP
                        ' Unlike the first skip, this loop also passes over backslashes (92), so a
                        ' header continued onto the next line with '\' before its '{' is accepted.
                        For I2 = i To m_iUBound
                            If m_BufText(I2) = 47 Then '#/
                                I2 = SkipCommentsA(I2)
                            ElseIf (m_BufText(I2) > 32 And m_BufText(I2) <> 92) Then  'space backslash
                                Exit For
                            End If
                        Next
                        ' Nothing but whitespace or comments after the header: the body is not typed yet.
                        If I2 > m_iUBound Then Exit Sub

                        ' The body must open with '{'; otherwise the span from just after the
                        ' header to the byte found is marked, and GetClass still scans from there.
                        If m_BufText(I2) <> 123 Then  '#{
                            li = New ListViewItem
                            li.Tag = i + 1
                            li.SubItems(0).Text = GetRsc("ERR_CLASS_BAD_BODY_START")
                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(i + 1, True, i + 1, I2)
                            li = Nothing
                        End If
                        ' GetClass returns the index of the closing '}' (or m_iUBound), and the
                        ' Next continues after it, so nested "class" words are handled only inside
                        ' GetClass.
                        lngP = GetClass(I2, ParentCU)

                        ParentCU = Nothing
                    Else
                        ' A case-only match such as "Class" is flagged with
                        ' ERR_PREPROCESSOR_THREAT over its five bytes.
                        strDefine = New String(m_Enc.GetChars(bClassTemp))

                        If StrComp(strDefine, "class", CompareMethod.Text) = 0 AndAlso _
                            StrComp(strDefine, "class", CompareMethod.Binary) Then
                            li = New ListViewItem
                            li.Tag = lngP
                            li.SubItems(0).Text = FormatMsg( _
                                                GetRsc("ERR_PREPROCESSOR_THREAT"), strDefine)

                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(lngP, True, lngP, lngP + 4)
                            li = Nothing
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    'Find and store all the "Classes" info
    Private Function GetClass(ByVal iStartPos As Integer, ByRef ParentNode As TreeNode) As Integer
        ' Scans one class body from iStartPos (normally its '{') by the same rules as
        ' CollectClasses, but counts braces outside quotes and returns the index of the '}' that
        ' brings the count back to zero, or m_iUBound when the buffer ends first. Nested classes
        ' become children of ParentNode and recurse; macros still go to the root m_CodeInfoCol.
        ' Example: for "{ class C { } }" the inner call consumes the nested body and returns 12,
        ' and this call returns 14.
        Dim lngP, I2, iX As Integer
        Dim bQuotes As Boolean
        Dim bCharStarter() As Byte = {35, 100, 101, 102, 105, 110, 101} '#define
        Dim bTemp(6) As Byte 'Temporary phrase array
        Dim Starter() As Byte 'class
        Dim newkey As Byte
        Dim ChildCU As TreeNode
        Dim ClassName As String
        Dim BaseClassName As String
        Dim CurlyBraceCount As Integer = 00
        Dim CompMark As Byte = 13
        Dim li As ListViewItem ' ListItem for Error Panel
        Dim strDefine As String
        Dim MakroName As String

        Dim bClassTemp(4) As Byte
        Starter = New Byte() {99, 108, 97, 115, 115}
        For lngP = iStartPos To m_iUBound
            newkey = m_BufText(lngP)
            If newkey = 47 Then '#/
                If Not bQuotes Then
                    lngP = SkipCommentsA(lngP)
                End If

            ElseIf newkey = 34 Then
                bQuotes = Not bQuotes
            ElseIf newkey = 35 Then
                If Not bQuotes AndAlso BytePosCheck(lngP, False) Then
                    ' Here the early exits use Exit For, so they fall through to Return m_iUBound
                    ' instead of leaving a Sub.
                    If lngP = m_iUBound Then Exit For
                    For iX = lngP + 1 To m_iUBound

                        If Not IsPosibleKwdByte(m_BufText(iX)) Then
                            Exit For
                        End If
                    Next

                    If iX - lngP <> bCharStarter.GetLength(0) Then
                        lngP = iX - 1
                    Else
                        Buffer.BlockCopy(m_BufText, lngP, bTemp, 0, bTemp.GetLength(0))

                        If CompareArrays(bTemp, bCharStarter) Then
                            If GetMakroName(iX, MakroName) Then
                                ChildCU = New TreeNode(MakroName)
                                ChildCU.Tag = lngP
                                ChildCU.ImageIndex = 17
                                ChildCU.SelectedImageIndex = 17
                                ' Macros inside a class body are still added to the root
                                ' collection, not under ParentNode.
                                m_CodeInfoCol.Add(ChildCU)
                                ChildCU = Nothing
                            End If
                            lngP = iX - 1
                        Else
                            strDefine = New String(m_Enc.GetChars(bTemp))

                            If StrComp(strDefine, "#define", CompareMethod.Text) = 0 AndAlso _
                                StrComp(strDefine, "#define", CompareMethod.Binary) Then

                                li = New ListViewItem
                                li.Tag = lngP
                                li.SubItems(0).Text = FormatMsg( _
                                                    GetRsc("ERR_PREPROCESSOR_THREAT"), strDefine)

                                m_ErrorInfoCol.Add(li)
                                m_RTB.AddErrorRange(lngP, True, lngP, lngP + 6)
                                li = Nothing

                            End If
                        End If
                    End If
                End If


            ElseIf newkey = 123 Then  '#{ otvarq figurna skoba
                If Not bQuotes Then
                    CurlyBraceCount += 1
                End If

            ElseIf newkey = 125 Then '#} zatvarq figurna skoba
                If Not bQuotes Then
                    CurlyBraceCount -= 1
                End If
                ' The zero test runs for every '}' byte; a quoted '}' leaves the count unchanged,
                ' so it ends the body only when the count is already zero.
                If CurlyBraceCount = 0 Then
                    Return lngP
                End If

            ElseIf newkey = 99 Then
                '#c=99 bAuto = class
                If bQuotes Or Not BytePosCheck(lngP, True) Then
                Else

                    Buffer.BlockCopy(m_BufText, lngP, bClassTemp, 0, bClassTemp.GetLength(0))

                    If CompareArrays(bClassTemp, Starter) Then

                        I2 = lngP

                        lngP = GetClassName(lngP + 5, ClassName)

                        If ClassName IsNot Nothing Then
                            ChildCU = New TreeNode
                            ChildCU.Text = ClassName
                            ChildCU.Tag = I2

                            I2 = lngP

                            For iX = I2 To m_iUBound
                                If m_BufText(iX) = 47 Then '#/
                                    iX = SkipCommentsA(iX)
                                ElseIf m_BufText(iX) > AscW(" "c) Then
                                    Exit For
                                End If
                            Next

                            ' Running out of buffer after the name ends the body scan, and the
                            ' child node is never attached.
                            If iX >= m_iUBound Then Exit For

                            '#{, #: or #\
                            If m_BufText(iX) = AscW(";") Then
                                ' A ';' after the name ends a declaration without a body.
                                ChildCU.ImageIndex = 16 : ChildCU.SelectedImageIndex = 16
                                ' A ';' after the name makes a forward declaration a leaf child,
                                ' and no body is scanned.
                                ParentNode.Nodes.Add(ChildCU)
                                lngP = iX : Continue For
                            ElseIf m_BufText(iX) <> AscW("{") And _
                                m_BufText(iX) <> AscW(":") And _
                                 m_BufText(iX) <> AscW("\") Then

                                li = New ListViewItem
                                li.Tag = iX
                                li.SubItems(0).Text = GetRsc("ERR_CLASS_BAD_BODY_START")
                                m_ErrorInfoCol.Add(li)
                                m_RTB.AddErrorRange(iX, True, iX, iX)
                                li = Nothing
                            End If

                        Else
                            li = New ListViewItem
                            li.Tag = I2
                            li.SubItems(0).Text = GetRsc("ERR_CLASS_NO_NAME")
                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(I2, True, I2, I2 + 4)
                            ChildCU = Nothing : li = Nothing
                            Continue For
                        End If
                        ' As at top level, the base-name search starts at the end of the name, so
                        ' "class B : A" under ParentNode shows as "B : A".
                        lngP = GetBaseClassName(lngP, BaseClassName)
                        If BaseClassName IsNot Nothing Then
                            ChildCU.Text = ClassName & " : " & BaseClassName
                        End If


                        ChildCU.ImageIndex = 16
                        ChildCU.SelectedImageIndex = 16
                        Try
                            ParentNode.Nodes.Add(ChildCU)
                        Catch ex As Exception
                            ParentNode.Nodes.Add(ChildCU.Clone)
                        End Try

                        I2 = lngP
                        For iX = I2 To m_iUBound
                            If m_BufText(iX) = 47 Then '#/
                                iX = SkipCommentsA(iX)
                            ElseIf (m_BufText(iX) > 32 And m_BufText(iX) <> 92) Then 'space backslash
                                Exit For
                            End If
                        Next
                        ' Only whitespace, backslashes or comments remain, so the body has not
                        ' started and the scan ends with m_iUBound.
                        If iX > m_iUBound Then Exit For

                        ' Unlike CollectClasses, only the single offending byte is marked here.
                        If m_BufText(iX) <> 123 Then  '#{

                            li = New ListViewItem
                            li.Tag = iX
                            li.SubItems(0).Text = GetRsc("ERR_CLASS_BAD_BODY_START")
                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(iX, True, iX, iX)
                            li = Nothing
                        End If

                        ' Recursion depth follows class nesting depth; the returned '}' index lets
                        ' this loop continue after the nested body.
                        lngP = GetClass(iX, ChildCU)
                        ChildCU = Nothing
                    Else

                        strDefine = New String(m_Enc.GetChars(bClassTemp))

                        If StrComp(strDefine, "class", CompareMethod.Text) = 0 AndAlso _
                            StrComp(strDefine, "class", CompareMethod.Binary) Then

                            li = New ListViewItem
                            li.Tag = lngP
                            li.SubItems(0).Text = FormatMsg( _
                                                    GetRsc("ERR_PREPROCESSOR_THREAT"), strDefine)

                            m_ErrorInfoCol.Add(li)
                            m_RTB.AddErrorRange(lngP, True, lngP, lngP + 4)
                            li = Nothing

                        End If
                    End If
                End If
            End If
        Next
        Return m_iUBound
    End Function

    ''' <summary>
    ''' Returns the index just past the first identifier found from iStartPos and sets ClassName to
    ''' it, stepping over comments; ClassName stays Nothing when a byte marked CM_CR or
    ''' CM_LCURLYBRACE comes first, which callers report as ERR_CLASS_NO_NAME. Bytes of any other
    ''' class, such as CM_UNPRINTABLE, are passed over.
    ''' </summary>
    Private Function GetClassName(ByVal iStartPos As Integer, ByRef ClassName As String) As Integer '   int endOfClassName
        ClassName = Nothing
        Dim cm As CHARMARKS
        Dim i, i2 As Integer
        For i = iStartPos To m_iUBound
            cm = AnalyzeByte(m_BufText(i))
            Select Case cm
                Case CHARMARKS.CM_SLASH 'sepwam vuzmojnite komentari
                    i = SkipCommentsA(i)
                Case CHARMARKS.CM_LETTER, CHARMARKS.CM_NUMBER, CHARMARKS.CM_CROSS, CHARMARKS.CM_UNDERSCORE
                    For i2 = i + 1 To m_iUBound
                        If Not IsPosibleKwdByte(m_BufText(i2)) Then
                            Exit For
                        End If

                    Next
                    ' Example: with 'F' at 6 and "Foo" ending where byte 9 is not a keyword byte,
                    ' ClassName becomes "Foo" and 9 is returned.
                    ClassName = New String(m_Enc.GetChars(m_BufText, i, i2 - i))
                    Return i2
                Case CHARMARKS.CM_CR, CHARMARKS.CM_LCURLYBRACE
                    Return i 'value needs to be increased
                Case CHARMARKS.CM_UNPRINTABLE 'do nothing
            End Select
        Next
        ' The buffer ended before a name or a line end.
        Return m_iUBound
    End Function

    ''' <summary>
    ''' Looks for ": Base" after a class name: a byte marked CM_DOUBLEDOT sets the colon flag, and
    ''' the next identifier becomes BaseClassName only if that flag is set. The return value is the
    ''' index just past that identifier, or the CR or '{' position that stopped the search.
    ''' </summary>
    Private Function GetBaseClassName(ByVal iStartPos As Integer, ByRef BaseClassName As String) As Integer
        BaseClassName = Nothing
        Dim cm As CHARMARKS
        Dim bColumnFound As Boolean 'Colon found?
        Dim li As ListViewItem
        Dim i, i2 As Integer
        For i = iStartPos To m_iUBound
            cm = AnalyzeByte(m_BufText(i))
            Select Case cm
                Case CHARMARKS.CM_SLASH 'sepwam vuzmojnite komentari
                    i = SkipCommentsA(i)
                Case CHARMARKS.CM_DOUBLEDOT
                    bColumnFound = True

                ' The first identifier ends the search whether or not a colon was seen; without a
                ' colon it is skipped over but not returned. Its end is found by AnalyzeByte
                ' classes rather than IsPosibleKwdByte.
                Case CHARMARKS.CM_LETTER, CHARMARKS.CM_NUMBER, CHARMARKS.CM_CROSS, CHARMARKS.CM_UNDERSCORE
                    For i2 = i + 1 To m_iUBound
                        cm = AnalyzeByte(m_BufText(i2))
                        If cm <> CHARMARKS.CM_LETTER And cm <> CHARMARKS.CM_NUMBER And _
                        cm <> CHARMARKS.CM_UNDERSCORE And cm <> CHARMARKS.CM_CROSS Then
                            Exit For
                        End If

                    Next
                    If bColumnFound Then
                        BaseClassName = New String(m_Enc.GetChars(m_BufText, i, i2 - i))
                    End If
                    i = i2 - 1
                    Return i2
                Case CHARMARKS.CM_CR, CHARMARKS.CM_LCURLYBRACE
                    ' A colon followed by a line end or '{' without a name, as in "class B : {",
                    ' marks from iStartPos to that byte with ERR_CLASS_NO_BASE_NAME.
                    If bColumnFound Then 'ako imame dvoetochie, no nqma base class
                        li = New ListViewItem
                        li.Tag = iStartPos
                        li.SubItems(0).Text = GetRsc("ERR_CLASS_NO_BASE_NAME")
                        m_ErrorInfoCol.Add(li)
                        m_RTB.AddErrorRange(iStartPos, True, iStartPos, i)
                    End If
                    Return i 'value needs to be increased
                Case CHARMARKS.CM_UNPRINTABLE 'do nothing
            End Select
        Next
        Return m_iUBound
    End Function


#End Region


    ''' <summary>
    ''' Reads the macro name on the same line after "#define", with iStartPos the index right after
    ''' the keyword. Returns True with MakroName set when a name is found, also when it has no
    ''' value; returns False otherwise, usually after recording ERR_MACRO_NO_NAME over the keyword.
    ''' </summary>
    Private Function GetMakroName(ByVal iStartPos As Integer, ByRef MakroName As String) As Boolean
        Dim CompMark As Byte = 13  'Carriage return
        Dim cm As CHARMARKS
        Dim detectedMark As Byte, bQuotes As Boolean
        Dim lngp, i2 As Integer
        Dim star As Byte = AscW("*")
        'find the next enter
        Dim endOfLine As Integer = Array.IndexOf(m_BufText, CompMark, iStartPos) - 1
        ' One ListViewItem serves every path; each path adds it at most once because it returns
        ' right after.
        Dim li As New ListViewItem


        If endOfLine < 0 Then
            endOfLine = m_BufText.GetUpperBound(0)
        End If
        For lngp = iStartPos To endOfLine
            cm = AnalyzeByte(m_BufText(lngp))
            Select Case cm
                Case CHARMARKS.CM_SLASH 'sepwam vuzmojnite komentari /

                    If Not bQuotes Then
                        ' A '/' on the line's last byte returns False without recording an error.
                        If lngp = endOfLine Then Return False
                        detectedMark = m_BufText(lngp + 1)
                        Select Case detectedMark
                            Case AscW("/") ' #/ := //
                                ' iStartPos - 7 is the '#' of "#define", so the Tag and the marked
                                ' range cover the seven keyword bytes.
                                li.Tag = iStartPos - 7
                                li.SubItems(0).Text = GetRsc("ERR_MACRO_NO_NAME")
                                m_RTB.AddErrorRange(iStartPos - 7, True, iStartPos - 7, iStartPos - 1)
                                m_ErrorInfoCol.Add(li)

                                iStartPos = lngp + 1
                                Return False
                            Case AscW("*") ' #* := /*
                                ' A block comment too short to close before the line end returns
                                ' False without an error.
                                If lngp + 2 >= endOfLine Then
                                    Return False
                                End If

                                For i2 = lngp + 2 To endOfLine
                                    ' Array.IndexOf searches the rest of the whole buffer, not
                                    ' just the line, so a '*' found past endOfLine falls into the
                                    ' error branch below.
                                    i2 = Array.IndexOf(m_BufText, star, i2)
                                    If i2 < 0 Then
                                        li.Tag = iStartPos - 7
                                        li.SubItems(0).Text = GetRsc("ERR_MACRO_NO_NAME")
                                        m_RTB.AddErrorRange(iStartPos - 7, True, iStartPos - 7, iStartPos - 1)
                                        m_ErrorInfoCol.Add(li)

                                        iStartPos = endOfLine
                                        Return False
                                    End If
                                    If i2 < endOfLine Then
                                        If m_BufText(i2 + 1) = 47 Then
                                            lngp = i2 + 1
                                            GoTo lngPcontinue
                                        End If
                                    Else
                                        'namerihme *
                                        li.Tag = iStartPos - 7
                                        li.SubItems(0).Text = GetRsc("ERR_MACRO_NO_NAME")
                                        m_RTB.AddErrorRange(iStartPos - 7, True, iStartPos - 7, iStartPos - 1)
                                        m_ErrorInfoCol.Add(li)

                                        iStartPos = endOfLine
                                        Return False
                                    End If
                                Next
                            Case Else

                        End Select
                    End If
                Case CHARMARKS.CM_LETTER, CHARMARKS.CM_NUMBER, CHARMARKS.CM_CROSS, CHARMARKS.CM_UNDERSCORE
                    For i2 = lngp + 1 To endOfLine
                        cm = AnalyzeByte(m_BufText(i2))
                        If cm <> CHARMARKS.CM_LETTER And cm <> CHARMARKS.CM_NUMBER And _
                        cm <> CHARMARKS.CM_UNDERSCORE And cm <> CHARMARKS.CM_CROSS Then
                            ' The name ends before the first byte that is not a letter, digit,
                            ' underscore or CM_CROSS; the rest of the line is the macro's value
                            ' and is not read.
                            MakroName = New String(m_Enc.GetChars(m_BufText, lngp, i2 - lngp))
                            iStartPos = i2 - 1
                            Return True
                        End If

                    Next
                    ' The name runs to the end of the line, so the macro has no value. Example:
                    ' "#define DEBUG" followed by a CR at 13 gives endOfLine 12, name bytes 8 to
                    ' 12, an ERR_MACRO_NO_VALUE range of 0 to 12, and still returns True so the
                    ' caller adds the node.
                    MakroName = New String(m_Enc.GetChars(m_BufText, lngp, i2 - lngp))

                    li.Tag = iStartPos - 7
                    li.SubItems(0).Text = FormatMsg(GetRsc("ERR_MACRO_NO_VALUE"), MakroName)

                    m_RTB.AddErrorRange(CInt(iStartPos - 7), True, iStartPos - 7, i2 - 1)
                    m_ErrorInfoCol.Add(li)

                    iStartPos = i2 - 1
                    Return True
                Case CHARMARKS.CM_UNPRINTABLE
                    'do nothing
                Case Else
                    ' Any other kind of byte before a name ends the search, leading to
                    ' ERR_MACRO_NO_NAME.
                    Exit For
            End Select
lngPcontinue:
        Next
        ' Reached after Exit For, or when the line holds only bytes that were passed over.
        li.Tag = iStartPos - 7
        li.SubItems(0).Text = GetRsc("ERR_MACRO_NO_NAME")
        m_RTB.AddErrorRange(CInt(iStartPos - 7), True, iStartPos - 7, iStartPos - 1)
        m_ErrorInfoCol.Add(li)

        iStartPos = lngp - 1
        Return False
    End Function

    ''' <summary>
    ''' Returns the position where the comment starting at iPos ends, so callers can assign it to
    ''' their loop index and let Next step past it. The RTB's comment range is used first; otherwise
    ''' a "//" runs to the next CR (or m_iUBound if none), and a lone '/' returns iPos unchanged.
    ''' </summary>
    Private Function SkipCommentsA(ByVal iPos As Integer) As Integer

        Dim cr1 As SHEditBox.CHARRANGE
        Dim bCR As Byte = AscW(vbCr)

        If m_RTB.IsPosInComment(iPos, cr1) Then
            Return cr1.cpMax
        Else
            If iPos < m_iUBound Then
                If m_BufText(iPos + 1) = 47 Then
                    Dim idx As Integer = Array.IndexOf(m_BufText, bCR, iPos)
                    If idx > -1 Then
                        Return idx
                    Else
                        Return m_iUBound
                    End If
                End If
            End If
        End If

        Return iPos
    End Function

    ''' <summary>
    ''' Checks that a keyword at iPos stands alone: it must be at index 0 or follow a byte of 32 or
    ''' less or a ';' (59), and the byte CHECK places on (7 for "#define", 5 for "class") must be 32
    ''' or less. Indexing past the buffer throws and yields False. Example: in "x;class A", 'c' at 2
    ''' follows ';' and byte 7 is a space, so it passes.
    ''' </summary>
    Private Function BytePosCheck(ByVal iPos As Integer, ByVal bClass As Boolean) As Boolean
        Dim CHECK As Short = 7
        If bClass Then CHECK = 5

        Try
            If iPos = 0 AndAlso m_BufText(iPos + CHECK) <= 32 Then
                Return True
            ElseIf iPos > 0 AndAlso ((m_BufText(iPos - 1) <= 32 Or m_BufText(iPos - 1) = 59) And m_BufText(iPos + CHECK) <= 32) Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Accepts '#', digits, A to Z, '_', a to z, and the byte ranges 128 to 161 and 192 to 255;
    ''' IsPosibleKwdByte is used for keyword and class-name extents.
    ''' </summary>
    Private Function IsPosibleKwdByte(ByVal OneByte As Byte) As Boolean
        Select Case OneByte
            Case Is = 35, 48 To 57, 65 To 90, _
                95, 97 To 122, 128 To 161, 192 To 255
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Compares only as many elements as arr1 holds, so a longer arr2 with a matching prefix also
    ''' returns True; an index past arr2's end, or any other exception, returns False.
    ''' </summary>
    Private Function CompareArrays(ByRef arr1() As Byte, ByRef arr2() As Byte) As Boolean
        Try
            For i = 0 To arr1.GetUpperBound(0)
                If arr1(i) <> arr2(i) Then Return False
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
