Option Explicit On 
Option Strict On

Namespace CPPReader
''' <summary>
''' Scans m_BytesIN one byte at a time, with m_iPosition as the shared cursor. Bytes below "!"
''' (space and control bytes) act as separators, and every other byte is significant.
''' </summary>
Public Class CPPParser
    Public m_BytesIN As Byte()
    Public m_Root As ClassNode


    Private m_PredefinedConstants As Hashtable
    Private m_Constants As Hashtable
    ' The class whose body is being read: m_Root at the top level.
    Private m_CurrNode As ClassNode


    Private m_iUBoundIN As Integer
    Private m_iPosition As Integer
    Private m_iCurrLine As Integer
    Private m_BOF As Boolean

    ''' <summary>
    ''' The keyword bytes are compared one to one with the input, so the match is case-sensitive and
    ''' "Class" is not recognised.
    ''' </summary>
    Private m_nClassDeclarator() As Byte = New Byte(4) { _
        Convert.ToByte("c"c), _
        Convert.ToByte("l"c), _
        Convert.ToByte("a"c), _
        Convert.ToByte("s"c), _
        Convert.ToByte("s"c) _
    }
    Private m_nConstDeclarator() As Byte = New Byte(6) { _
        Convert.ToByte("#"c), _
        Convert.ToByte("d"c), _
        Convert.ToByte("e"c), _
        Convert.ToByte("f"c), _
        Convert.ToByte("i"c), _
        Convert.ToByte("n"c), _
        Convert.ToByte("e"c) _
    }


    Public Function Parse() As Boolean
        If m_BytesIN Is Nothing Then
            Return True
        ElseIf m_BytesIN.GetLength(0) = 0 Then
            Return True
        End If

        m_Root = New ClassNode

        m_Root.Name = "mycpp.cpp"


        ' This is the last valid index, so 10 input bytes give 9. Every scanning loop stops here.
        m_iUBoundIN = m_BytesIN.GetUpperBound(0)
        m_Constants = New Hashtable
        m_CurrNode = m_Root

        DoParse()
        Return True
    End Function

    Private Sub DoParse()
        ' The loop variable is the shared cursor, so every helper that moves m_iPosition also
        ' moves this loop. Next then steps one byte past wherever they stopped.
        For m_iPosition = 0 To m_iUBoundIN
            GoToNextSignificantByte()
            If IsClassDeclarator() Then
                ' "class" is 5 bytes long, so the cursor lands on the separator that
                ' IsClassDeclarator required after the word.
                m_iPosition += m_nClassDeclarator.GetLength(0)
                GoToNextSignificantByte()
                ParseClass()
            ElseIf IsConstantDeclarator() Then
                ' "#define" is 7 bytes long, so the cursor lands on the separator after the
                ' keyword.
                m_iPosition += m_nConstDeclarator.GetLength(0)
                GoToNextSignificantByte()
                ParseConstant()
            End If

        Next

    End Sub

    ''' <summary>
    ''' Starts on the class name and stops on the "}" that closes the body. Only then is the class
    ''' added to m_CurrNode, with ClassRange holding the name's first byte, the "{" and the "}". A
    ''' forbidden name, a declaration without a body or a body that never closes adds nothing.
    ''' </summary>
    Private Sub ParseClass()
        Dim oNode As ClassNode
        Dim oScope As ClassNode
        Dim Range As CHARRANGE
        Dim sBaseName As String

        ' The name ends at a separator, ":" or "{", and only its own bytes are checked.
        Range.cpMin = m_iPosition
        oNode = New ClassNode(m_CurrNode, System.Text.Encoding.Default.GetString(GetWordBytes()))
        Range.cpMax = m_iPosition - 1
        GoToNextSignificantByte()
        If m_BOF OrElse RangeContainsRestrictedChar(Range) Then Exit Sub

        ' ":" names the base class, looked up among the classes already read in this body or in
        ' the bodies around it.
        If m_BytesIN(m_iPosition) = Convert.ToByte(":"c) Then
            m_iPosition += 1
            GoToNextSignificantByte()
            sBaseName = System.Text.Encoding.Default.GetString(GetWordBytes())
            GoToNextSignificantByte()
            oScope = m_CurrNode
            Do Until oScope Is Nothing OrElse oScope.Nodes.NameExists(sBaseName)
                oScope = oScope.ParentNode
            Loop
            If Not oScope Is Nothing Then oNode.BaseClassNode = oScope.Nodes(sBaseName)
        End If
        If m_BOF OrElse m_BytesIN(m_iPosition) <> Convert.ToByte("{"c) Then Exit Sub
        oNode.ClassRange = New CLASSRANGE(Range.cpMin, m_iPosition, 0)

        ' The body is read like DoParse reads the input, with "}" ending it.
        m_CurrNode = oNode
        For m_iPosition = m_iPosition + 1 To m_iUBoundIN
            GoToNextSignificantByte()
            If m_BOF Then Exit For
            If m_BytesIN(m_iPosition) = Convert.ToByte("}"c) Then
                oNode.ClassRange.cpLast = m_iPosition
                oNode.ParentNode.Nodes.Add(oNode)
                Exit For
            ElseIf IsClassDeclarator() Then
                m_iPosition += m_nClassDeclarator.GetLength(0)
                GoToNextSignificantByte()
                ParseClass()
            Else
                ParseProperty()
            End If
        Next
        m_CurrNode = oNode.ParentNode

    End Sub

    Private Sub ParseConstant()
        Dim Range As CHARRANGE
        Dim vValue As Object
        Dim nValueType As ITEM_SUBTYPES


        ' The name runs from its first byte to the first separator. cpMax is the separator itself,
        ' so inclusive loops over the range also see the terminator.
        Range.cpMin = m_iPosition
        GoToNextNotSignificantByte()
        ' m_BOF means no separator followed the name, so there is no value to read.
        If m_BOF Then
            Exit Sub
        End If
        Range.cpMax = m_iPosition

        If RangeContainsRestrictedChar(Range) Then
            Exit Sub
        End If

        GoToNextSignificantByte()
        nValueType = ParseValue(vValue)

        ' Only integer constants are kept, under the name as written.
        If nValueType = ITEM_SUBTYPES.SIGNED_INT Then
            m_Constants(System.Text.Encoding.Default.GetString(m_BytesIN, Range.cpMin, Range.cpMax - Range.cpMin)) = vValue
        End If

    End Sub

    ''' <summary>
    ''' Reads "name = value" or "name[] = {...}" into a CLASSITEM of m_CurrNode and stops on the
    ''' value's last byte; the ";" after it is skipped as an empty name.
    ''' </summary>
    Private Sub ParseProperty()
        Dim oItem As New CLASSITEM
        Dim Range As CHARRANGE

        ' The name ends at a separator, "=" or "[", and only its own bytes are checked.
        Range.cpMin = m_iPosition
        oItem.Name = System.Text.Encoding.Default.GetString(GetWordBytes())
        Range.cpMax = m_iPosition - 1
        If oItem.Name.Length = 0 OrElse RangeContainsRestrictedChar(Range) Then Exit Sub

        GoToNextSignificantByte()
        oItem.Type = CLASS_ITEM_TYPES.PROPERTY
        If Not m_BOF AndAlso m_BytesIN(m_iPosition) = Convert.ToByte("["c) Then
            oItem.Type = CLASS_ITEM_TYPES.ARRAY
            m_iPosition += 2
            GoToNextSignificantByte()
        End If
        If m_BOF OrElse m_BytesIN(m_iPosition) <> Convert.ToByte("="c) Then Exit Sub
        m_iPosition += 1
        GoToNextSignificantByte()
        If m_BOF Then Exit Sub

        If oItem.Type = CLASS_ITEM_TYPES.PROPERTY Then
            ParseArrayElement(oItem.Value)
        ElseIf m_BytesIN(m_iPosition) = Convert.ToByte("{"c) Then
            ParseArray(oItem.Elements)
        Else
            Exit Sub
        End If
        m_CurrNode.Items.Add(oItem)
    End Sub


    Private Function ParseValue(ByRef oValue As Object) As ITEM_SUBTYPES
        Dim nValueType As ITEM_SUBTYPES
        Dim ValueEndPos As Integer
        Dim Range As CHARRANGE

        nValueType = ITEM_SUBTYPES.NOT_SET

        ' The cursor ends on the value's last byte. An array is left on its "{" for ParseArray.
        Range.cpMin = m_iPosition

        ' The kind of value is chosen by its first byte: a quote gives STRING, "{" gives ARRAY, a
        ' letter gives SIGNED_INT and a digit or a leading minus is checked by RangeIsIntOrFloat.
        If m_BytesIN(m_iPosition) = Convert.ToByte(""""c) Then
            nValueType = ITEM_SUBTYPES.STRING
        ElseIf m_BytesIN(m_iPosition) = Convert.ToByte("{"c) Then
            nValueType = ITEM_SUBTYPES.ARRAY
        Else
            Select Case m_BytesIN(m_iPosition)
                Case Convert.ToByte("A"c) To Convert.ToByte("Z"c), _
                     Convert.ToByte("a"c) To Convert.ToByte("z"c)

                    nValueType = ITEM_SUBTYPES.SIGNED_INT

                Case Convert.ToByte("0"c) To Convert.ToByte("9"c), Convert.ToByte("-"c)

                    ' A numeric literal is the word at the cursor, and its last byte becomes the
                    ' inclusive end of Range; a leading minus stays out of Range.
                    If m_BytesIN(m_iPosition) = Convert.ToByte("-"c) Then Range.cpMin += 1
                    oValue = Val(System.Text.Encoding.Default.GetString(GetWordBytes()))
                    m_iPosition -= 1
                    Range.cpMax = m_iPosition

                    nValueType = RangeIsIntOrFloat(Range)

                    'if not int, nor float, then it could be ObgId
                    If nValueType = ITEM_SUBTYPES.NOT_SET Then

                    End If

                    Return nValueType

                Case Else

                    'error

            End Select

        End If

        Select Case nValueType
            Case ITEM_SUBTYPES.STRING
                ValueEndPos = Array.IndexOf(m_BytesIN, Convert.ToByte(""""c), m_iPosition + 1)
                ' An unclosed string runs to the end of the input.
                If ValueEndPos = -1 Then ValueEndPos = m_iUBoundIN + 1
                oValue = System.Text.Encoding.Default.GetString(m_BytesIN, m_iPosition + 1, ValueEndPos - m_iPosition - 1)
                m_iPosition = ValueEndPos

            Case ITEM_SUBTYPES.SINGLE, ITEM_SUBTYPES.SIGNED_INT
                ' A word names a #define constant; an unknown one has no value.
                oValue = m_Constants(System.Text.Encoding.Default.GetString(GetWordBytes()))
                m_iPosition -= 1
                If oValue Is Nothing Then nValueType = ITEM_SUBTYPES.NOT_SET

            Case ITEM_SUBTYPES.ARRAY


        End Select

        Return nValueType
    End Function

    ''' <summary>
    ''' Starts on "{" and stops on the "}" that closes it, or past the end of the input. Each
    ''' element is read where it starts, and Next steps over the "," after it.
    ''' </summary>
    Private Sub ParseArray(ByRef oElements() As ARRAYELEMENT)
        oElements = New ARRAYELEMENT() {}

        For m_iPosition = m_iPosition + 1 To m_iUBoundIN
            GoToNextSignificantByte()
            If m_BOF OrElse m_BytesIN(m_iPosition) = Convert.ToByte("}"c) Then Exit For
            If m_BytesIN(m_iPosition) <> Convert.ToByte(","c) Then
                ReDim Preserve oElements(oElements.Length)
                ParseArrayElement(oElements(oElements.GetUpperBound(0)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the value at the cursor into oElement. A nested array is assigned one element at a
    ''' time, which appends each to oElement.
    ''' </summary>
    Private Sub ParseArrayElement(ByRef oElement As ARRAYELEMENT)
        Dim vValue As Object = Nothing
        Dim oElements() As ARRAYELEMENT = Nothing

        oElement.Type = ParseValue(vValue)
        If oElement.Type <> ITEM_SUBTYPES.ARRAY Then
            oElement.Value = vValue
            Exit Sub
        End If

        ParseArray(oElements)
        For Each oNested As ARRAYELEMENT In oElements
            oElement.Value = oNested
        Next
    End Sub

    ''' <summary>
    ''' Returns the bytes from the cursor up to the first separator or one of , : ; = [ ] { }, and
    ''' leaves the cursor on that byte, or at m_iUBoundIN + 1 when the input ends first.
    ''' </summary>
    Private Function GetWordBytes() As Byte()
        Dim iFirst As Integer = m_iPosition
        Dim nResult() As Byte

        For m_iPosition = m_iPosition To m_iUBoundIN
            Select Case m_BytesIN(m_iPosition)
                Case Is < Convert.ToByte("!"c), Convert.ToByte(","c), Convert.ToByte(":"c), Convert.ToByte(";"c), _
                    Convert.ToByte("="c), Convert.ToByte("["c), Convert.ToByte("]"c), Convert.ToByte("{"c), Convert.ToByte("}"c)

                    Exit For
            End Select
        Next

        ReDim nResult(m_iPosition - iFirst - 1)
        Array.Copy(m_BytesIN, iFirst, nResult, 0, nResult.Length)
        Return nResult
    End Function

    ''' <summary>
    ''' Returns True at the first forbidden byte and False at the first separator or colon, so bytes
    ''' after the terminator never count. Letters, "_", "!" to "/" and digits after the first byte
    ''' pass. For example "MAX_LEN " and "A1 " pass, while "1A " fails at "1".
    ''' </summary>
    Private Function RangeContainsRestrictedChar(ByVal Rng As CHARRANGE) As Boolean
        Dim i As Integer

        For i = Rng.cpMin To Rng.cpMax
            ' Cases are tested in order. ":" lies between "9" and ";", so it reaches only the
            ' terminator case.
            Select Case m_BytesIN(i)
                Case Convert.ToByte("0"c) To Convert.ToByte("9"c)
                    If i = Rng.cpMin Then Return True
                Case Convert.ToByte(";"c) To Convert.ToByte("@"c), _
                    Convert.ToByte("["c) To Convert.ToByte("^"c), _
                    Convert.ToByte("`"c), _
                    Convert.ToByte("{"c) To Convert.ToByte(255)

                    'contains a forbiden char

                    Return True
                Case Is < Convert.ToByte("!"c), _
                    Convert.ToByte(":"c)

                    'contains space or other nonsignificant char, or colon / terminates 

                    Return False

            End Select

        Next i

        Return False
    End Function

    ''' <summary>
    ''' Reads up to a terminator: digits give SIGNED_INT, and one dot among them gives SINGLE. A
    ''' second dot, or any other byte, gives NOT_SET. A range that starts on a terminator stays
    ''' NOT_SET.
    ''' </summary>
    Private Function RangeIsIntOrFloat(ByVal Rng As CHARRANGE) As ITEM_SUBTYPES
        'ITEM_SUBTYPES.NOT_SET  - if range is invalid
        'ITEM_SUBTYPES.SIGNED_INT - if range is not a float number - means only digits
        'ITEM_SUBTYPES.SINGLE - if range contains a dot only once

        Dim SinglePointFound As Boolean
        Dim nResult As ITEM_SUBTYPES
        Dim i As Integer

        nResult = ITEM_SUBTYPES.NOT_SET

        For i = Rng.cpMin To Rng.cpMax
            Select Case m_BytesIN(i)

                Case Convert.ToByte("."c)

                    If SinglePointFound = False Then
                        nResult = ITEM_SUBTYPES.SINGLE
                        SinglePointFound = True
                    Else
                        'if two points, then it's invalid
                        Return ITEM_SUBTYPES.NOT_SET
                    End If

                Case Convert.ToByte("0"c) To Convert.ToByte("9"c)

                    If Not SinglePointFound Then nResult = ITEM_SUBTYPES.SIGNED_INT

                ' Separators, "(" to "+", "-" and "/" end the number, so "12+3" is read only up to
                ' "12".
                Case Is < Convert.ToByte("!"c), _
                        Convert.ToByte("("c) To Convert.ToByte("+"c), _
                        Convert.ToByte("-"c), _
                        Convert.ToByte("/"c)

                    'if nonsignificant chars or terminators, then the result found so far is kept
                    Exit For

                Case Else

                    'if other characters - then it is not signed int
                    'it can be anything - as abc, qwt, "SampleString", etc.
                    'so, not set yet
                    Return ITEM_SUBTYPES.NOT_SET
            End Select

        Next

        Return nResult

    End Function

    ''' <summary>
    ''' Matches "class" at iWordFirstBytePos, where -1 means the cursor. A separator must follow, so
    ''' "classes" does not match. m_BOF is set when the input ends inside the word or right after
    ''' it.
    ''' </summary>
    Private Function IsClassDeclarator(Optional ByVal iWordFirstBytePos As Integer = -1) As Boolean
        'returns true, if C++ keyword "class"

        Dim ii As Integer

        If iWordFirstBytePos = -1 Then
            iWordFirstBytePos = m_iPosition
        End If

        For ii = iWordFirstBytePos To iWordFirstBytePos + m_nClassDeclarator.GetUpperBound(0)
            If ii > m_iUBoundIN Then
                m_BOF = True
                Return False
            End If
            If m_BytesIN(ii) <> m_nClassDeclarator(ii - iWordFirstBytePos) Then
                'Function exits if current word is not keyword "class"
                Return False
            End If
        Next ii

        'check the next byte - if it is the last byte (reached BOF), then exit function:
        If ii > m_iUBoundIN Then
            m_BOF = True
            Return False
        End If

        'check if The next byte is "nonsignificant" - if so, then for sure the word "class"
        If m_BytesIN(ii) < Convert.ToByte("!"c) Then
            Return True
        End If

        'the next byte is significant - so it is not the keyword
        Return False
    End Function

    ''' <summary>
    ''' Same test for "#define". Exit Function returns the default, False.
    ''' </summary>
    Private Function IsConstantDeclarator(Optional ByVal iWordFirstBytePos As Integer = -1) As Boolean
        'returns true, if C++ keyword "#define"

        Dim ii As Integer

        If iWordFirstBytePos = -1 Then
            iWordFirstBytePos = m_iPosition
        End If

        For ii = iWordFirstBytePos To iWordFirstBytePos + m_nConstDeclarator.GetUpperBound(0)
            If ii > m_iUBoundIN Then
                m_BOF = True
                Return False
            End If
            If m_BytesIN(ii) <> m_nConstDeclarator(ii - iWordFirstBytePos) Then
                'Function exits if current word is not keyword "#define"
                Exit Function
            End If
        Next ii

        'check the next byte - if it is the last byte (reached BOF), then exit function:
        If ii > m_iUBoundIN Then
            m_BOF = True
            Exit Function
        End If

        'check if The next byte is "nonsignificant" - if so, then for sure the word "#define"
        If m_BytesIN(ii) < Convert.ToByte("!"c) Then
            Return True
        End If

        'the next byte is significant - so it is not the keyword
        Return False
    End Function


    ''' <summary>
    ''' A CR LF pair or an LF CR pair counts as one line, and a lone CR or LF also counts as one.
    ''' The cursor stops on the first byte above space. If there is none, it ends at m_iUBoundIN + 1
    ''' and m_BOF is set.
    ''' </summary>
    Private Sub GoToNextSignificantByte()

        For m_iPosition = m_iPosition To m_iUBoundIN
            Select Case m_BytesIN(m_iPosition)

                Case 13 'vbCr
                    'if m_iPosition < m_iUBoundIN then test the next byte
                    If m_iPosition < m_iUBoundIN Then
                        If m_BytesIN(m_iPosition + 1) = 10 Then
                            'The next character is vbLf - increasin iCurrPos so the cursor will point to "vbLf", not "vbCr"
                            m_iPosition += 1
                        End If
                    End If
                    m_iCurrLine += 1

                Case 10 'vbLf
                    'if m_iPosition < m_iUBoundIN then test the next byte
                    If m_iPosition < m_iUBoundIN Then
                        If m_BytesIN(m_iPosition + 1) = 13 Then
                            'The next character is vbCr - increasin iCurrPos so the cursor will point to "vbCr", not "vbLf"
                            m_iPosition += 1
                        End If
                    End If
                    m_iCurrLine += 1

                Case Is > Convert.ToByte(" "c)
                    Exit Sub
            End Select
        Next m_iPosition

        m_BOF = True
    End Sub

    ''' <summary>
    ''' Stops on the first separator. If there is none, the cursor ends at m_iUBoundIN + 1 and m_BOF
    ''' is set, so callers must check m_BOF before indexing m_BytesIN.
    ''' </summary>
    Private Sub GoToNextNotSignificantByte()
        For m_iPosition = m_iPosition To m_iUBoundIN
            Select Case m_BytesIN(m_iPosition)
                Case Is < Convert.ToByte("!"c)

                    Exit Sub

            End Select
        Next

        m_BOF = True
    End Sub


    ''' <summary>
    ''' Both bounds are inclusive byte indexes into m_BytesIN.
    ''' </summary>
    Friend Structure CHARRANGE
        Dim cpMin As Integer
        Dim cpMax As Integer
    End Structure


End Class
End Namespace
