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
        ElseIf m_BytesIN.GetLength(0) <> 0 Then
            Return True
        End If

        m_Root = New ClassNode

        m_Root.Name = "mycpp.cpp"


        ' This is the last valid index, so 10 input bytes give 9. Every scanning loop stops here.
        m_iUBoundIN = m_BytesIN.GetUpperBound(0)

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

    Private Sub ParseClass()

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

        If nValueType = ITEM_SUBTYPES.SIGNED_INT Then

        End If

    End Sub

    Private Sub ParseProperty()

    End Sub


    Private Function ParseValue(ByRef oValue As Object) As ITEM_SUBTYPES
        Dim nValueType As ITEM_SUBTYPES
        Dim ValueEndPos As Integer
        Dim Range As CHARRANGE

        nValueType = ITEM_SUBTYPES.NOT_SET

        Range.cpMin = m_iPosition

        ' The kind of value is chosen by its first byte: a quote gives STRING, "{" gives ARRAY, a
        ' letter gives SIGNED_INT and a digit is checked by RangeIsIntOrFloat.
        If m_BytesIN(m_iPosition) = Convert.ToByte(""""c) Then
            nValueType = ITEM_SUBTYPES.STRING
        ElseIf m_BytesIN(m_iPosition) = Convert.ToByte("{"c) Then
            nValueType = ITEM_SUBTYPES.ARRAY
        Else
            Select Case m_BytesIN(m_iPosition)
                Case Convert.ToByte("A"c) To Convert.ToByte("Z"c), _
                     Convert.ToByte("a"c) To Convert.ToByte("z"c)

                    nValueType = ITEM_SUBTYPES.SIGNED_INT

                Case Convert.ToByte("0"c) To Convert.ToByte("9"c)

                    ' A numeric literal ends at the next separator, which becomes the inclusive
                    ' end of Range.
                    GoToNextNotSignificantByte()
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
                ValueEndPos = Array.IndexOf(m_BytesIN, Convert.ToByte(""""c), m_iPosition)

            Case ITEM_SUBTYPES.SINGLE, ITEM_SUBTYPES.SIGNED_INT

            Case ITEM_SUBTYPES.ARRAY


        End Select

        Return nValueType
    End Function

    Private Sub ParseArray()

    End Sub

    Private Sub ParseArrayElement()

    End Sub

    Private Function GetWordBytes() As Byte()

    End Function

    ''' <summary>
    ''' Returns True at the first forbidden byte and False at the first separator or colon, so bytes
    ''' after the terminator never count. Letters, "_" and "!" to "/" pass. For example "MAX_LEN "
    ''' passes, while "A1 " fails at "1".
    ''' </summary>
    Private Function RangeContainsRestrictedChar(ByVal Rng As CHARRANGE) As Boolean
        Dim i As Integer

        For i = Rng.cpMin To Rng.cpMax
            ' Cases are tested in order. ":" lies between "9" and ";", so it reaches only the
            ' terminator case.
            Select Case m_BytesIN(i)
                Case Convert.ToByte("0"c) To Convert.ToByte("9"c), _
                    Convert.ToByte(";"c) To Convert.ToByte("@"c), _
                    Convert.ToByte("["c) To Convert.ToByte("^"c), _
                    Convert.ToByte("`"c), _
                    Convert.ToByte("{"c) To Convert.ToByte(255)

                    'contains digit or other forbiden char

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
    ''' The result comes from the last digit or dot read before a terminator: each digit sets
    ''' SIGNED_INT and the first dot sets SINGLE. A second dot, or any other byte, gives NOT_SET. A
    ''' range that starts on a terminator stays NOT_SET.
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

                    nResult = ITEM_SUBTYPES.SIGNED_INT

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
