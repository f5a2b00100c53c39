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
