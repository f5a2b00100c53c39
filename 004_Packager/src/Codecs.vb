Imports System.Collections.Specialized
Imports System.IO
Imports System.Globalization
Imports System.Text

Public Class Codecs

#Region " Global variables declaration "
  Public m_iMaxOffset As Integer
  Public m_nMaxLen, m_nMinMatch, m_nMaxMatch As Short

  'Used in compression/decompression procedures
  Private m_BytesIN(), m_BytesOUT() As Byte
  Private m_brIN As BinaryReader
  Private m_bwOUT As BinaryWriter
  Private m_SW As BYTES_RANGE
  Private m_iReadPos, m_iWritePos As Integer
  Private m_nBlockLen As Short = 9
  Private m_nFlagsBytePosIncrementor As Short
  Private m_iFlagsBytePos As Integer
  Private m_bvRmngBits As BitVector32
  Private m_iRmngBits As Integer
  Private m_bitSeps() As Long

  'Used in decoding bin file
  Private m_iIndent As Integer
  Private m_iDictID, m_iDictUbound As Integer
  Private m_Dict() As String
#End Region

#Region " Public compression/decompression functions "
  Public Function CompressionOFP(ByVal uncompressedBytes() As Byte, ByRef compressedBytes() As Byte) As Integer
    'Returns the number of bytes written in the compressedBytes()

    If uncompressedBytes Is Nothing OrElse uncompressedBytes.GetLength(0) = 0 Then Return -1
    ReDim m_BytesIN(17 + uncompressedBytes.GetLength(0))
    For Index As Integer = 0 To 17
      m_BytesIN(Index) = 32
    Next Index
    Buffer.BlockCopy(uncompressedBytes, 0, m_BytesIN, 18, uncompressedBytes.GetLength(0))
    ReDim m_BytesOUT(65534)
    m_iMaxOffset = (2 ^ 12) - 1
    m_nMaxLen = (2 ^ 4) - 1
    m_nMinMatch = 3
    m_nMaxMatch = 3 * 6
    m_nBlockLen = 9
    m_iWritePos = 1
    Dim CodeWordWritten() As Boolean = New Boolean(7) {}
    Dim lFlagsBytePos As Integer = m_BytesIN.GetUpperBound(0)
    Dim bFirstLoop As Boolean = True
    Dim bMatchVsNextMatch As Boolean
    Dim SlidingWindowFirstMatch, SlidingWindowSecondMatch As BYTES_RANGE
    Dim nCodeWordNo, nLenFirstMatch, nLenFirstMatchOffset As Short
    For m_iReadPos = 18 To lFlagsBytePos
      Dim nLenSecondMatch As Short
      Dim nLenFirstMatch_FB As Short
      If bMatchVsNextMatch Then 'If the best match that is previously found is incomplete, continue it
        bMatchVsNextMatch = False
        Me.WriteCodeWord(Me.CreateCodeWord(m_iReadPos - SlidingWindowFirstMatch.bpMin, nLenFirstMatch))
        m_iReadPos += nLenFirstMatch - 1
        CodeWordWritten(nCodeWordNo) = True
      Else  'If the best match is already written continue searching for a new best match
        If m_iReadPos < m_iMaxOffset Then
          m_SW.bpMin = 0
        Else
          m_SW.bpMin = m_iReadPos - m_iMaxOffset
        End If
        m_SW.bpMax = m_iReadPos - 1   'For better performance, don't check the current byte position (m_iReadPos) in the encoding phase
        nLenFirstMatch_FB = Me.FindRepeatingBytes(m_iReadPos, m_nMinMatch, nLenFirstMatchOffset)
        nLenFirstMatch = Me.FindMatchLZ77(m_SW, SlidingWindowFirstMatch, m_iReadPos, m_nMinMatch, True)
        If nLenFirstMatch_FB > nLenFirstMatch Then
          Me.WriteCodeWord(Me.CreateCodeWord(nLenFirstMatchOffset, nLenFirstMatch_FB))
          m_iReadPos += nLenFirstMatch_FB - 1
          CodeWordWritten(nCodeWordNo) = True
        ElseIf nLenFirstMatch > -1 Then
          nLenSecondMatch = Me.FindMatchLZ77(New BYTES_RANGE(m_SW.bpMin + 1, m_SW.bpMax + 1), SlidingWindowSecondMatch, m_iReadPos + 1, nLenFirstMatch + 2, True)
          If nLenSecondMatch > -1 Then
            Me.WriteByte(m_iReadPos)
            SlidingWindowFirstMatch = SlidingWindowSecondMatch
            nLenFirstMatch = nLenSecondMatch
            bMatchVsNextMatch = True
          Else
            Me.WriteCodeWord(Me.CreateCodeWord(m_iReadPos - SlidingWindowFirstMatch.bpMin, nLenFirstMatch))
            m_iReadPos += nLenFirstMatch - 1
            CodeWordWritten(nCodeWordNo) = True
          End If
        Else
          Me.WriteByte(m_iReadPos)
        End If
      End If
      If nCodeWordNo = 7 Then
        Me.WriteFlagsByte(Me.GetFlagsByte(CodeWordWritten))
        Array.Clear(CodeWordWritten, 0, CodeWordWritten.Length)
        nCodeWordNo = 0
      Else : nCodeWordNo += 1
      End If
    Next m_iReadPos
    If nCodeWordNo > 0 Then
      For Index As Integer = nCodeWordNo To 7
        CodeWordWritten(Index) = True
      Next Index
      Me.WriteFlagsByte(Me.GetFlagsByte(CodeWordWritten))
    End If
    m_iWritePos -= 1
    m_BytesIN = uncompressedBytes
    Me.WriteChecksum()
    ReDim Preserve m_BytesOUT(m_iWritePos - 1)
    compressedBytes = m_BytesOUT
    CompressionOFP = m_iWritePos
    Me.ResetVars()
  End Function

  Public Function DecompressionOFP(ByVal compressedBytes() As Byte, ByRef decompressedBytes() As Byte, ByRef ChecksumNumber As Integer) As Integer
    Me.ResetVars()
    'Validate the input data
    If compressedBytes Is Nothing Then Return -1
    If compressedBytes.GetLength(0) = 0 Then decompressedBytes = New Byte(-1) {} : ChecksumNumber = 0 : Return 0
    m_nBlockLen = 9
    m_nMinMatch = 3
    m_BytesIN = compressedBytes
    Dim lChecksumPos As Integer = m_BytesIN.GetUpperBound(0)
    ReDim m_BytesOUT(65534)
    Me.CreateBitSeparators()
    Dim blockFlags As BitVector32
    Dim nCodeWordPos As Integer
    For nPos As Integer = 0 To lChecksumPos - 4
      If nPos = m_iFlagsBytePos Then
        blockFlags = Me.GetBlockFlags() : nCodeWordPos = 0
      Else
        If blockFlags.Item(m_bitSeps(nCodeWordPos)) Then
          Try  'Write encoded unit
            Me.WriteDecodedWord(m_BytesIN(nPos), m_BytesIN(nPos + 1)) : nPos += 1
          Catch x As System.Exception
            decompressedBytes = Nothing : ChecksumNumber = 0 : DecompressionOFP = -1 : GoTo ResetAndExit
          End Try
        Else : Me.WriteByte(m_BytesIN(nPos))
        End If
        nCodeWordPos += 1
      End If
    Next nPos
    ReDim Preserve m_BytesOUT(m_iWritePos - 1)
    ChecksumNumber = Me.GetChecksumNumber()
    decompressedBytes = m_BytesOUT
    DecompressionOFP = m_iWritePos
ResetAndExit:
    Me.ResetVars()
  End Function

  Public Function CompressionLZ77(ByVal uncompressedBytes() As Byte, ByRef compressedBytes() As Byte) As Integer
    'Returns the number of bytes written in the compressedBytes()
    'It is possible to write/change the compression codecs as procedures and select them using ByVal arguments.
    'Compression settings 1
    If uncompressedBytes Is Nothing OrElse uncompressedBytes.GetLength(0) = 0 Then Return -1
    m_BytesIN = uncompressedBytes
    ReDim m_BytesOUT(65534)
    m_iMaxOffset = (2 ^ 13) - 1
    m_nMaxLen = (2 ^ 5) - 1
    m_nMinMatch = 3
    m_nMaxMatch = m_nMaxLen + 3
    m_iWritePos = 0
    Me.CreateBitSeparators()
    Dim bMatchVsNextMatch As Boolean
    Dim SlidingWindowFirstMatch, SlidingWindowSecondMatch As BYTES_RANGE
    Dim nLenSecondMatch, nLenFirstMatch, nLenFirstMatch_FB, nLenFirstMatchOffset As Short
    For m_iReadPos = 0 To m_BytesIN.GetUpperBound(0)
      If bMatchVsNextMatch Then 'If the best match that is previously found is incomplete, continue it
        bMatchVsNextMatch = False
        Me.WriteCodeWord(True, 0, m_iReadPos - SlidingWindowFirstMatch.bpMin, nLenFirstMatch)
        m_iReadPos += nLenFirstMatch - 1
      Else  'If the best match is already written continue searching for a new best match
        If m_iReadPos < m_iMaxOffset Then
          m_SW.bpMin = 0
        Else
          m_SW.bpMin = m_iReadPos - m_iMaxOffset
        End If
        m_SW.bpMax = m_iReadPos - 1   'For better performance, don't check the current byte position (m_iReadPos) in the encoding phase
        nLenFirstMatch_FB = Me.FindRepeatingBytes(m_iReadPos, m_nMinMatch, nLenFirstMatchOffset)
        nLenFirstMatch = Me.FindMatchLZ77(m_SW, SlidingWindowFirstMatch, m_iReadPos, m_nMinMatch, True)
        If nLenFirstMatch_FB > nLenFirstMatch Then
          Me.WriteCodeWord(True, 0, nLenFirstMatchOffset, nLenFirstMatch_FB) : m_iReadPos += nLenFirstMatch_FB - 1
        ElseIf nLenFirstMatch > -1 Then
          nLenSecondMatch = Me.FindMatchLZ77(New BYTES_RANGE(m_SW.bpMin + 1, m_SW.bpMax + 1), SlidingWindowSecondMatch, m_iReadPos + 1, nLenFirstMatch + 2)
          If nLenSecondMatch > nLenFirstMatch + 1 Then
            Me.WriteCodeWord(False, m_iReadPos, 0, 0)
            SlidingWindowFirstMatch = SlidingWindowSecondMatch
            nLenFirstMatch = nLenSecondMatch
            bMatchVsNextMatch = True
          Else
            Me.WriteCodeWord(True, 0, m_iReadPos - SlidingWindowFirstMatch.bpMin, nLenFirstMatch)
            m_iReadPos += nLenFirstMatch - 1
          End If
        Else : Me.WriteCodeWord(False, m_iReadPos, 0, 0)
        End If
      End If
    Next m_iReadPos
    If m_iRmngBits > 0 Then Me.DumpRemainingBits()
    Me.WriteChecksum()
    ReDim Preserve m_BytesOUT(m_iWritePos - 1)
    compressedBytes = m_BytesOUT
    CompressionLZ77 = m_iWritePos
    Me.ResetVars()
  End Function


  Public Function DecompressionLZ77(ByVal compressedBytes() As Byte, ByRef decompressedBytes() As Byte, ByRef ChecksumNumber As Integer) As Integer
    'Settings
    'Validate the input data
    If compressedBytes Is Nothing OrElse compressedBytes.GetLength(0) = 0 Then decompressedBytes = Nothing : Return -1
    m_BytesIN = compressedBytes
    ReDim m_BytesOUT(65534)
    Me.CreateBitSeparators()
    Try
      Me.DecompressBytes()
    Catch x As CompressedDataInvalidException
      decompressedBytes = Nothing : ChecksumNumber = 0 : Me.ResetVars() : Return -1
    End Try
    ReDim Preserve m_BytesOUT(m_iWritePos - 1)
    ChecksumNumber = Me.GetChecksumNumber()
    decompressedBytes = m_BytesOUT
    DecompressionLZ77 = m_iWritePos
    Me.ResetVars()
  End Function

  Public Function BinDecoder(ByVal encodedData As FileStream, ByRef decodedData As FileStream) As Boolean
    'Set the stream to have a length of 0 used to validate errors
    decodedData.SetLength(0)
    If encodedData Is Nothing OrElse encodedData.Length = 0 Then Return False
    m_iDictID = 0 : ReDim m_Dict(-1)
    m_brIN = New BinaryReader(encodedData)
    m_bwOUT = New BinaryWriter(decodedData)
    BinDecoder = DecodeClass(True)
    decodedData.Flush()
    Me.ResetVars()
  End Function
#End Region

#Region " Compression functions "
  Private Function FindRepeatingBytes(ByVal searchBytePos As Integer, ByVal nMinMatch As Short, ByRef nOffset As Short) As Short
    '(20.07.2005) - Function is debugged and provide the best compression when called from the CompressionOFP() function
    '(21.01.2008) - Changed in code by adapting the function in a new type of compression functions (proc codecs)
    '                    The "foundRange" form/implementation is changed to the "nLen" and the "nOffset"
    '                    The "nOffset" can have one of the values: 0 (meets the requirements of the compressIn -"no match" value),
    '                     1 (when writing presented values in the slidingWindow - like in the CompressionLZ77 procedure, and 2 (when writing presented values in the compressedBytes)
    'Returns the byte repeating sequence length.
    'Returns the byte repeating sequence (range) the nOffset argument:        
    'If the two byte repeating sequences are equal in length then the nOffset = 1 or search first for the next byte (searchBytePos + 1) repeating sequence. The second small sequence - that have the index pointed in b, if is a part of the second byte (searchBytePos + 1 byte) repeating sequence are omitted (otherwise both compression percent and decompression performance decrease). 
    Dim nCurPos As Integer
    Dim nOffsetMatch_1, nOffsetMatch_2 As Short
    Dim nBytesInFileCount As Integer = m_BytesIN.GetUpperBound(0)
    Try
      'Find the third byte repeating sequence span length
      For nCurPos = searchBytePos To searchBytePos + m_nMaxMatch - 1
        If m_BytesIN(nCurPos) <> m_BytesIN(nCurPos - 1) Then Exit For
        nOffsetMatch_1 += 1 : If nCurPos = nBytesInFileCount Then Exit For
      Next nCurPos
      'Find the second byte repeating sequence span length
      For nCurPos = searchBytePos To searchBytePos + m_nMaxMatch - 1
        If m_BytesIN(nCurPos) <> m_BytesIN(nCurPos - 2) Then Exit For
        nOffsetMatch_2 += 1 : If nCurPos = nBytesInFileCount Then Exit For
      Next nCurPos
      If nOffsetMatch_1 < nOffsetMatch_2 Then
        nOffset = 2 : FindRepeatingBytes = nOffsetMatch_2
      ElseIf nOffsetMatch_2 < nOffsetMatch_1 Then
        nOffset = 1 : FindRepeatingBytes = nOffsetMatch_1
      Else
        If nOffsetMatch_1 > 0 Then
          nOffset = 1 : FindRepeatingBytes = nOffsetMatch_1
        Else
          nOffset = 0 : FindRepeatingBytes = -1
        End If
      End If
      If FindRepeatingBytes < nMinMatch Then FindRepeatingBytes = -1
    Catch x As System.Exception
      nOffset = 0 : FindRepeatingBytes = -1
    End Try
  End Function

  Private Function FindMatchLZ77(ByVal slidingWindow As BYTES_RANGE, ByRef foundRange As BYTES_RANGE, ByVal searchBytePos As Integer, ByVal nMinMatch As Short, Optional ByVal bOptimize As Boolean = True) As Short
    'Returns the best match length or -1 if there is no such match
    '(26.11.2005) - Provides less speed when compressing (To use it, rerun (RunCodecs) the codecs without the optimize option)
    Dim foundRangeNext As BYTES_RANGE
    If nMinMatch > m_nMaxMatch Then GoTo errorHandler
    Dim nLastByteInSWPos As Integer = slidingWindow.bpMax - slidingWindow.bpMin
    Dim bMatch As Boolean
    'Returns the least negative returns value from the multiple found match ranges
    Dim nBestLen As Short = -1, nBestLenNext As Short = -1
    If slidingWindow.bpMax - slidingWindow.bpMin < nMinMatch OrElse searchBytePos > m_BytesIN.GetUpperBound(0) Then GoTo errorHandler
    foundRange.bpMin = Array.IndexOf(m_BytesIN, m_BytesIN(searchBytePos), slidingWindow.bpMin, nLastByteInSWPos)
    If foundRange.bpMin = -1 Then GoTo errorHandler
    foundRange.bpMax = foundRange.bpMin + 1                    'Remember the first byte is found (as always)
    If nMinMatch < m_nMinMatch Then nMinMatch = m_nMinMatch
    Dim nInBytesUbound As Integer = m_BytesIN.GetUpperBound(0)
    nBestLen = 1
    Dim nLookAheadPos As Integer = searchBytePos + 1
    For nSWPos As Integer = foundRange.bpMin + 1 To slidingWindow.bpMax
      If Not bMatch AndAlso nLookAheadPos <= nInBytesUbound AndAlso m_BytesIN(nSWPos) = m_BytesIN(nLookAheadPos) Then
        nBestLen += 1
        foundRange.bpMax = foundRange.bpMin + nBestLen                       'Record the last byte position of the found match
        If nBestLen = m_nMaxMatch Then Return nBestLen
        If nBestLen = nMinMatch Then bMatch = True
      ElseIf bMatch Then
        'The maximum returned length is a 'Dword'(the same as len2LSHBits in the written code word) - and can not return any greater value
        If nLookAheadPos <= nInBytesUbound AndAlso m_BytesIN(nSWPos) = m_BytesIN(nLookAheadPos) Then
          nBestLen += 1
          foundRange.bpMax = foundRange.bpMin + nBestLen
          If nBestLen = m_nMaxMatch Then Return nBestLen
        Else
          If bOptimize Then
            If nLookAheadPos >= nInBytesUbound Then Exit For
            nBestLenNext = Me.FindMatchLZ77(New BYTES_RANGE(nSWPos - nBestLen, slidingWindow.bpMax), foundRangeNext, searchBytePos, nBestLen + 1)
            If nBestLenNext > nBestLen Then nBestLen = nBestLenNext : foundRange = foundRangeNext
          End If
          Return nBestLen
        End If
      Else
        'Find first match byte position
        If nLookAheadPos >= nInBytesUbound Then Exit For
        foundRange.bpMin = Array.IndexOf(m_BytesIN, m_BytesIN(searchBytePos), nSWPos, slidingWindow.bpMax - nSWPos)
        If foundRange.bpMin <> -1 Then
          nBestLen = 1
          foundRange.bpMax = foundRange.bpMin + 1 'Remember the first two bytes are found (as always)
          nLookAheadPos = searchBytePos
          nSWPos = foundRange.bpMin
        Else : GoTo errorHandler
        End If
      End If
      nLookAheadPos += 1
    Next nSWPos
    If nBestLen >= nMinMatch Then Return nBestLen
errorHandler:
    foundRange.bpMin = 0
    foundRange.bpMax = 0
    Return -1
  End Function

  Protected Overridable Sub WriteByte(ByVal byteToWritePos As Integer)
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    m_BytesOUT(m_iWritePos) = m_BytesIN(byteToWritePos)
    m_iWritePos += 1
  End Sub

  Protected Overridable Sub WriteByte(ByVal byteToWrite As Byte)
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    m_BytesOUT(m_iWritePos) = byteToWrite
    m_iWritePos += 1
  End Sub

  Private Function GetFlagsByte(ByVal flags() As Boolean) As Byte
    'Requires: Imports System.Collections.Specialized
    Dim cwFlagsByte As Byte

    If flags.GetUpperBound(0) <> 7 Then ReDim Preserve flags(7)
    'Attach bits flags created from the given bool() values
    Dim nFullByte As Byte = 255
    Dim tmpFLAGSBits As New BitVector32(0)
    Dim bitSep(7) As Integer
    bitSep(0) = BitVector32.CreateMask()
    For Index As Integer = 1 To 7
      bitSep(Index) = BitVector32.CreateMask(bitSep(Index - 1))
    Next Index
    'Create the code word from int with LSB first
    For Index As Integer = 0 To 7
      tmpFLAGSBits.Item(bitSep(Index)) = flags(Index)
    Next Index
    'Create the flagsByte from bitVector
    cwFlagsByte = CType(tmpFLAGSBits.Data, Byte)
    GetFlagsByte = nFullByte - cwFlagsByte
  End Function

  Private Function CreateCodeWord(ByVal iOffset As Integer, ByVal iLength As Integer) As Byte()
    Dim bitSep() As Integer
    'Attach bits from the given values(codeword len's(3), code word offset)
    'OP codeword len's (len2MSHBits = 5, len2LSHBits = 3)
    Dim cwOFFSETBits As New BitVector32(iOffset)  '11 (2^11 = 2048) - OP Offset of max value 2^11 (2^12 = 4096)
    Dim cwLENBits As New BitVector32(iLength - 3) '3 (2^3 = 8) - OP Len of max value 2^3 + min offset (3) = 11
    ReDim bitSep(15)
    bitSep(0) = BitVector32.CreateMask()
    For Index As Integer = 1 To 15
      bitSep(Index) = BitVector32.CreateMask(bitSep(Index - 1))
    Next Index
    Dim nOnLsCodeWordHalf As Integer 'On (L)east (s)ignificant (C)ode (W)ord (Half)(H) - Represents the M/L Byte values
    Dim bLenBitID As Integer = 0
    For Index As Integer = 15 To 12 Step -1
      cwOFFSETBits.Item(bitSep(Index)) = cwLENBits.Item(bitSep(bLenBitID))
      bLenBitID += 1
    Next Index
    nOnLsCodeWordHalf = cwOFFSETBits.Data

    ReDim CreateCodeWord(1)
    Dim tmpOFFSETBits As New BitVector32(0)
    Dim tmpLENBits As New BitVector32(0)

    For Index As Integer = 0 To 7
      tmpOFFSETBits(bitSep(Index)) = cwOFFSETBits(bitSep(Index))
    Next Index
    CreateCodeWord.SetValue(CType(tmpOFFSETBits.Data, Byte), 0)

    For Index As Integer = 8 To 11
      tmpLENBits(bitSep(Index - 4)) = cwOFFSETBits(bitSep(Index))
    Next Index
    bLenBitID = 0
    For Index As Integer = 15 To 12 Step -1
      tmpLENBits(bitSep(bLenBitID)) = cwOFFSETBits(bitSep(Index))
      bLenBitID += 1
    Next Index
    CreateCodeWord.SetValue(CType(tmpLENBits.Data, Byte), 1)
  End Function

  Private Sub WriteCodeWord(ByVal flag As Boolean, ByVal byteToWritePos As Integer, ByVal iOffset As Integer, ByVal iLength As Integer)
    'Create the code word from blocks with the following notation 
    '   [f (flag = 1)] [65535 (offset/span-back-address)]    [255 (runLength = 3 (spanLen - minMatch))]
    '   [f (flag = 0)] [255 (byte value)]
    Dim cwAllBits, tmpFttbBitsTrgt As New BitVector32(0)
    'Write all remaining bits from the previous write
    Dim lCodeWordBitsCount As Int32 = 0
    For nRmngBitID As Integer = 0 To m_iRmngBits - 1
      cwAllBits.Item(m_bitSeps(nRmngBitID)) = m_bvRmngBits.Item(m_bitSeps(nRmngBitID))
    Next nRmngBitID
    'Write the flag bit (flag = 1 = code word, flag = 0 = byte value)
    lCodeWordBitsCount = m_iRmngBits
    cwAllBits.Item(m_bitSeps(lCodeWordBitsCount)) = flag
    lCodeWordBitsCount += 1
    'Write the OP - byte value or code word
    If flag = False Then
      'OP (byte value)
      'Write the the byte value in the cwBits
      Dim cwByteBits As New BitVector32(CType(m_BytesIN(byteToWritePos), Integer))
      For Index As Integer = 0 To 7
        cwAllBits.Item(m_bitSeps(lCodeWordBitsCount + Index)) = cwByteBits.Item(m_bitSeps(Index))
      Next Index
      lCodeWordBitsCount += 8
    Else
      'OP (code word)
      'Write the code word values in the cwBits
      Dim cwOFFSETBits As New BitVector32(iOffset)
      Dim cwLENBits As New BitVector32(iLength - 3)
      'Write the offset 2^13 (13 bits)
      For Index As Integer = 0 To 12
        cwAllBits.Item(m_bitSeps(lCodeWordBitsCount + Index)) = cwOFFSETBits.Item(m_bitSeps(Index))
      Next Index
      lCodeWordBitsCount += 13
      'Write the length 2^5 (5 bits)
      For Index As Integer = 0 To 4
        cwAllBits.Item(m_bitSeps(lCodeWordBitsCount + Index)) = cwLENBits.Item(m_bitSeps(Index))
      Next Index
      lCodeWordBitsCount += 5
    End If
    'Write the CW bits (Dword) found befor
    'If codeWordBitsCount (lBitsCount) are less then 8 the current codeword are not completed
    m_iRmngBits = lCodeWordBitsCount
    Dim lRightShift As Integer
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos + 3 Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    While m_iRmngBits > 7
      tmpFttbBitsTrgt = New BitVector32(0)
      For nBitID As Integer = 0 To 7
        tmpFttbBitsTrgt.Item(m_bitSeps(nBitID)) = cwAllBits.Item(m_bitSeps(nBitID))
      Next nBitID
      'Add to the Out byte array the ByteValues
      m_BytesOUT(m_iWritePos) = tmpFttbBitsTrgt.Data
      m_iWritePos += 1
      'Shift bits to right for the next bytes code word values write (the right positions of the cwBits hold bytes written before)
      lRightShift = cwAllBits.Data >> 8
      cwAllBits = New BitVector32(lRightShift)
      m_iRmngBits -= 8
    End While
    'Keep the remaining (not completed byte) bits for the next write
    m_bvRmngBits = New BitVector32(0)
    For nBitID As Integer = 0 To m_iRmngBits - 1
      m_bvRmngBits.Item(m_bitSeps(nBitID)) = cwAllBits.Item(m_bitSeps(nBitID))
    Next nBitID
  End Sub

  Private Sub WriteDecodedWord(ByVal cwLOB As Byte, ByVal cwHOB As Byte)
    Dim cwLOBytes As New BitVector32(CType(cwLOB, Integer))
    Dim cwHOBytes As New BitVector32(CType(cwHOB, Integer))
    Dim tmpCWBytes As New BitVector32(0)
    Dim bSpace As Byte
    For Index As Integer = 8 To 11
      cwLOBytes.Item(m_bitSeps(Index)) = cwHOBytes.Item(m_bitSeps(Index - 4))
    Next Index
    For Index As Integer = 12 To 15
      cwLOBytes.Item(m_bitSeps(Index)) = cwHOBytes.Item(m_bitSeps(Index - 12))
    Next Index
    For Index As Integer = 0 To 11
      tmpCWBytes.Item(m_bitSeps(Index)) = cwLOBytes.Item(m_bitSeps(Index))
    Next Index
    'CW Length and Offset
    Dim iCodeWordLen, nSpaceBytes As Integer
    Dim iCodeWordOffset As Integer = tmpCWBytes.Data
    iCodeWordLen = cwLOBytes.Data >> 12
    iCodeWordLen += 3
    'Should the m_iWritePos is less then the current size of m_BytesOUT (dest. array)
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos + iCodeWordLen Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    Try
      If iCodeWordOffset < iCodeWordLen Then
        For Index As Integer = 0 To iCodeWordLen - 1
          If m_iWritePos < iCodeWordOffset Then
            m_BytesOUT(m_iWritePos) = Asc(" ")
          Else
            m_BytesOUT(m_iWritePos) = m_BytesOUT(m_iWritePos - iCodeWordOffset)
          End If
          m_iWritePos += 1
        Next Index
      ElseIf iCodeWordOffset > m_iWritePos Then
        nSpaceBytes = iCodeWordOffset - m_iWritePos
        If nSpaceBytes >= iCodeWordLen Then
          bSpace = Asc(" ")
          For Index As Integer = 0 To iCodeWordLen - 1
            m_BytesOUT(m_iWritePos) = bSpace : m_iWritePos += 1
          Next Index
        Else
          bSpace = Asc(" ")
          For Index As Integer = 0 To nSpaceBytes - 1
            m_BytesOUT(m_iWritePos) = bSpace : m_iWritePos += 1
          Next Index
          Buffer.BlockCopy(m_BytesOUT, 0, m_BytesOUT, m_iWritePos, iCodeWordLen - nSpaceBytes)
          m_iWritePos += iCodeWordLen - nSpaceBytes
        End If
      Else
        'Normal writing from the previous bytes to current file position
        Buffer.BlockCopy(m_BytesOUT, m_iWritePos - iCodeWordOffset, m_BytesOUT, m_iWritePos, iCodeWordLen)
        m_iWritePos += iCodeWordLen
      End If
    Catch x As System.Exception
      Throw (New CompressedDataInvalidException("Data that should be decompressed are invalid."))
    End Try
  End Sub

  Private Sub WriteCodeWord(ByVal codeWord() As Byte)
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos + 1 Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    'Create array with byte values of the code word
    m_BytesOUT(m_iWritePos) = codeWord(0) : m_iWritePos += 1
    m_BytesOUT(m_iWritePos) = codeWord(1) : m_iWritePos += 1
    m_nFlagsBytePosIncrementor += 1
  End Sub

  Private Sub WriteFlagsByte(ByVal flagsByte As Byte)
    If m_BytesOUT.GetUpperBound(0) < m_iFlagsBytePos Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    m_BytesOUT(m_iFlagsBytePos) = flagsByte
    m_iFlagsBytePos += CShort(m_nBlockLen + m_nFlagsBytePosIncrementor)
    m_nFlagsBytePosIncrementor = 0
    m_iWritePos += 1
  End Sub

  Private Sub WriteChecksum()
    Dim nSumCalculated As Long
    For nBytePos As Integer = 0 To m_BytesIN.GetUpperBound(0)
      nSumCalculated += m_BytesIN(nBytePos)
    Next nBytePos
    Dim sHexChecksum As String = Hex(nSumCalculated And &HFFFFFFFFL).PadLeft(8, "0")
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos + 3 Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    m_BytesOUT(m_iWritePos) = CType("&H" + sHexChecksum.Substring(6, 2), Byte) : m_iWritePos += 1
    m_BytesOUT(m_iWritePos) = CType("&H" + sHexChecksum.Substring(4, 2), Byte) : m_iWritePos += 1
    m_BytesOUT(m_iWritePos) = CType("&H" + sHexChecksum.Substring(2, 2), Byte) : m_iWritePos += 1
    m_BytesOUT(m_iWritePos) = CType("&H" + sHexChecksum.Substring(0, 2), Byte) : m_iWritePos += 1
  End Sub

  Private Sub DumpRemainingBits()

    'Dump the remaining (not completed byte > 7 bits) bits
    Dim codeWordBits As New BitVector32(0)
    'Most performance efectiveness when writing in/from array
    If m_BytesOUT.GetUpperBound(0) < m_iWritePos + 3 Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
    Dim bytesToWrite As Integer = m_iRmngBits
    Dim bytesWrittenCount As Integer
    For nRmngBitID As Integer = 0 To m_iRmngBits - 1
      'Create a big endian from m_bvRemainningBits
      codeWordBits.Item(m_bitSeps(nRmngBitID - bytesWrittenCount)) = m_bvRmngBits.Item(m_bitSeps(nRmngBitID))
      'Add to the Out byte array the ByteValues
      Select Case nRmngBitID
        Case 7, 15, 23, 31
          m_BytesOUT(m_iWritePos) = codeWordBits.Data : m_iWritePos += 1
          codeWordBits = New BitVector32(0) : bytesWrittenCount = nRmngBitID + 1
          bytesToWrite = m_iRmngBits - bytesWrittenCount
      End Select
    Next nRmngBitID
    'Write the bits of the last, not completed byte
    If bytesToWrite > 0 Then
      m_BytesOUT(m_iWritePos) = codeWordBits.Data : m_iWritePos += 1
    End If
    m_iRmngBits = 0
  End Sub
#End Region

#Region " Decompression functions "
  Private Sub CreateBitSeparators()
    'Create an long array of bit separators, that can be used by all procedures with memory resident memory objects
    ReDim m_bitSeps(31)
    'Prepare bit separators from the bit-vector structure (used to access right values from the bit-vector structure)
    m_bitSeps(0) = BitVector32.CreateMask()
    For Index As Integer = 1 To 31
      m_bitSeps(Index) = BitVector32.CreateMask(m_bitSeps(Index - 1))
    Next Index
  End Sub

  Private Sub DecompressBytes()

    Dim nPos As Integer
    Dim nRmngBits As Short
    Dim n2MSHBytesTrgt As Integer
    Dim nInBytesUbound As Integer = m_BytesIN.GetUpperBound(0)
    Dim cwAllBits As New BitVector32(0)
    While nPos <= nInBytesUbound - 4 OrElse nRmngBits >= 9
      If nRmngBits < 19 AndAlso nPos <= nInBytesUbound - 4 Then
        'Always at least 3 bytes will write in the buffer array (cwBits) - 2 for the code word and 1 for the flags
        Dim cwByteBits As New BitVector32(CType(m_BytesIN(nPos), Integer))
        For Index As Integer = 0 To 7
          cwAllBits(m_bitSeps(nRmngBits + Index)) = cwByteBits(m_bitSeps(Index))
        Next Index
        nPos += 1 : nRmngBits += 8
        'If the nRmngBits var is less then 19 the code word is not completed - walk to the next byte
        If nRmngBits < 19 Then Continue While
      End If
      'Decompress in/from out
      If Not cwAllBits.Item(m_bitSeps(0)) Then        'Byte value
        'Write the byte value
        Dim cwFlagsBit As New BitVector32(0)  'Write the next byte value to the out byte
        For Index As Integer = 0 To 7
          cwFlagsBit(m_bitSeps(Index)) = cwAllBits(m_bitSeps(Index + 1))
        Next Index
        'Write the byte value
        If m_BytesOUT.GetUpperBound(0) < m_iWritePos Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
        m_BytesOUT(m_iWritePos) = cwFlagsBit.Data : m_iWritePos += 1
        'Remove first 9 bits (1 flags bit + 8 bytes bits) from the begining of cwBits and decompress the remaining bits
        n2MSHBytesTrgt = cwAllBits.Data >> 9
        cwAllBits = New BitVector32(n2MSHBytesTrgt)
        nRmngBits -= 9
      Else
        'Write the span - code word
        Dim cwOFFSETBits As New BitVector32(0)
        Dim cwLENBits As New BitVector32(0)
        'Read the code word offset (13 bits)
        For Index As Integer = 0 To 12
          cwOFFSETBits(m_bitSeps(Index)) = cwAllBits(m_bitSeps(Index + 1))
        Next Index
        Dim iCodeWordOffset As Integer = cwOFFSETBits.Data
        'Read the code word length (5 bits)
        For Index As Integer = 0 To 4
          cwLENBits(m_bitSeps(Index)) = cwAllBits(m_bitSeps(Index + 14))
        Next Index
        Dim iCodeWordLen As Integer = cwLENBits.Data + 3       '"cwLENBits.Data" + "m_iMinMatch" (3)
        'Should we have enough array space to write in the destination array
        If m_BytesOUT.GetUpperBound(0) < m_iWritePos + iCodeWordLen Then ReDim Preserve m_BytesOUT(m_BytesOUT.GetUpperBound(0) + 65535)
        'Write the span
        Try
          If iCodeWordOffset < iCodeWordLen Then
            For Index As Integer = 0 To iCodeWordLen - 1
              m_BytesOUT(m_iWritePos) = m_BytesOUT(m_iWritePos - iCodeWordOffset) : m_iWritePos += 1
            Next Index
          Else
            Buffer.BlockCopy(m_BytesOUT, m_iWritePos - iCodeWordOffset, m_BytesOUT, m_iWritePos, iCodeWordLen)
            m_iWritePos += iCodeWordLen
          End If
        Catch x As System.Exception
          Throw (New CompressedDataInvalidException("Data that should be decompressed are invalid."))
        End Try
        'Remove first 19 bits (1 flags bit + 13 offset bits + 5 length bits) from the begining of cwBits and decompress the remaining bits
        n2MSHBytesTrgt = cwAllBits.Data >> 19
        cwAllBits = New BitVector32(n2MSHBytesTrgt)
        nRmngBits -= 19
      End If
    End While
  End Sub

  Private Function GetChecksumNumber() As Integer
    'Extract the sequence as a string
    Dim lSequence As String
    For lID As Integer = m_BytesIN.GetUpperBound(0) To m_BytesIN.GetUpperBound(0) - 3 Step -1
      lSequence += (Hex(m_BytesIN(lID))).PadLeft(2, "0")
    Next lID
    GetChecksumNumber = BitConverter.ToInt32(BitConverter.GetBytes(CLng("&H" + lSequence)), 0)
  End Function

  Private Function GetBlockFlags() As BitVector32

    Dim btFlags As New BitVector32(CType(255 - CType(m_BytesIN(m_iFlagsBytePos), Integer), Byte))
    m_iFlagsBytePos += m_nBlockLen
    For nIndex As Integer = 0 To 7
      If btFlags.Item(m_bitSeps(nIndex)) Then m_iFlagsBytePos += 1
    Next nIndex
    Return btFlags
  End Function
#End Region

#Region " Bin decompression functions "
  Private Function DecodeClass(Optional ByVal bRoot As Boolean = False) As Boolean
    Const nClass As Byte = 0, nProperty As Byte = 1, nArray As Byte = 2
    Dim nVarBuffer As Byte()

    Dim sClassName() As Byte = {99, 108, 97, 115, 115, 32}
    Dim nClassElementName() As Byte
    Dim nnElces As Integer
    ReDim nVarBuffer(0)
    Try
      If bRoot Then
        Me.WriteWordFromDictionary(m_brIN.ReadByte(), True)
        m_brIN.ReadByte()
      Else
        m_bwOUT.Write(New String(vbTab, m_iIndent).ToCharArray)
        m_bwOUT.Write(sClassName)
        Me.WriteWordFromDictionary(m_brIN.ReadByte())
        nVarBuffer(0) = m_brIN.ReadByte()
        If nVarBuffer(0) <> 0 Then
          nClassElementName = Me.ReadWordToEnd
          ReDim Preserve nVarBuffer(nClassElementName.GetLength(0))
          Buffer.BlockCopy(nClassElementName, 0, nVarBuffer, 1, nClassElementName.GetLength(0))
          m_bwOUT.Write(CType(58, Byte)) : m_bwOUT.Write(CType(32, Byte)) : m_bwOUT.Write(nVarBuffer)
        End If
      End If
      nnElces = m_brIN.ReadByte
      If nnElces > 127 Then nnElces += (m_brIN.ReadByte - 1) * 128

      If Not bRoot Then
        If nnElces = 0 Then
          m_bwOUT.Write(New Byte() {123, 125, 59})
          m_bwOUT.Write(Environment.NewLine.ToCharArray)
          Return True
        Else
          m_bwOUT.Write((Environment.NewLine & New String(vbTab, m_iIndent) & "{" & Environment.NewLine).ToCharArray)
          m_iIndent = m_iIndent + 1
        End If
      End If
      For ID As Integer = 1 To nnElces
        Select Case m_brIN.ReadByte
          Case nClass
            If Not DecodeClass() Then Return False
          Case nProperty
            If Not DecodeProperty() Then Return False
          Case nArray
            If Not DecodeArray() Then Return False
        End Select
      Next ID
      If Not bRoot Then
        m_iIndent = m_iIndent - 1
        m_bwOUT.Write((New String(vbTab, m_iIndent) & "};" & Environment.NewLine).ToCharArray)
      End If
      Return True
    Catch x As System.Exception
      m_iIndent = m_iIndent - 1
      Return False
    End Try
  End Function

  Private Function DecodeProperty() As Boolean
    Dim nsi As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
    nsi.NumberDecimalDigits = 6
    Try
      Const nString As Byte = 0, nSingle As Byte = 1, nInteger As Byte = 2
      Dim nVT As Byte = m_brIN.ReadByte
      'Write "<name> = " as sample
      m_bwOUT.Write(New String(vbTab, m_iIndent).ToCharArray)
      WriteWordFromDictionary(m_brIN.ReadByte)
      m_bwOUT.Write(CType(61, Byte))  '=
      Select Case nVT
        Case nString
          m_bwOUT.Write(CType(34, Byte))  '"
          WriteWordFromDictionary(m_brIN.ReadByte)
          m_bwOUT.Write(CType(34, Byte))  '"
        Case nSingle
          m_bwOUT.Write((m_brIN.ReadSingle).ToString("F", nsi).ToCharArray)
        Case nInteger
          m_bwOUT.Write((m_brIN.ReadInt32).ToString.ToCharArray)
      End Select
      m_bwOUT.Write(CType(59, Byte))  ';
      m_bwOUT.Write(Environment.NewLine.ToCharArray)
      Return True
    Catch x As System.Exception
      Return False
    End Try
  End Function

  Private Function DecodeArray() As Boolean
    Try

      'Write "<name>[] = " as sample
      m_bwOUT.Write(New String(vbTab, m_iIndent).ToCharArray)
      WriteWordFromDictionary(m_brIN.ReadByte)
      m_bwOUT.Write(CType(91, Byte)) : m_bwOUT.Write(CType(93, Byte))
      m_bwOUT.Write(CType(61, Byte))  '=
      m_bwOUT.Write(CType(123, Byte))  '{
      Me.GetArrayElements()
      m_bwOUT.Write(CType(125, Byte))  '}
      m_bwOUT.Write(CType(59, Byte))  ';
      m_bwOUT.Write(Environment.NewLine.ToCharArray)
      Return True
    Catch x As System.Exception
      Return False
    End Try
  End Function

  Private Sub GetArrayElements()
    Dim nsi As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
    nsi.NumberDecimalDigits = 6
    Const nString As Byte = 0, nSingle As Byte = 1, nInteger As Byte = 2, nArray As Byte = 3
    Dim nnElces As Integer = m_brIN.ReadByte
    If nnElces > 127 Then nnElces += (m_brIN.ReadByte - 1) * 128
    For ID As Integer = 1 To nnElces
      Select Case m_brIN.ReadByte
        Case nString
          m_bwOUT.Write(CType(34, Byte))  '"
          WriteWordFromDictionary(m_brIN.ReadByte)
          m_bwOUT.Write(CType(34, Byte))  '"
        Case nSingle
          m_bwOUT.Write((m_brIN.ReadSingle).ToString("F", nsi).ToCharArray)
        Case nInteger
          m_bwOUT.Write((m_brIN.ReadInt32).ToString.ToCharArray)
        Case nArray
          m_bwOUT.Write(CType(123, Byte))
          GetArrayElements()
          m_bwOUT.Write(CType(125, Byte))
      End Select
      If ID < nnElces Then m_bwOUT.Write(CType(44, Byte))
    Next ID
  End Sub

  Private Sub WriteWordFromDictionary(ByVal iWordID As Integer, Optional ByVal bRoot As Boolean = False)
    Dim dEncoding As Encoding = System.Text.Encoding.Default
    If iWordID > 127 Then
      m_iDictID = CType(m_brIN.ReadByte, Integer)
      Dim nOffset As Integer = (m_iDictID - 1) * 128
      iWordID += nOffset
    End If
    If iWordID > m_Dict.GetUpperBound(0) Then ReDim Preserve m_Dict(m_Dict.GetUpperBound(0) + 128)
    Dim sWord() As Byte
    If m_Dict(iWordID) Is Nothing Then
      sWord = ReadWordToEnd()
      m_Dict(iWordID) = New String(dEncoding.GetChars(sWord))
    Else
      sWord = dEncoding.GetBytes(m_Dict(iWordID).ToCharArray)
    End If
    If Not bRoot Then m_bwOUT.Write(sWord)
  End Sub

  Private Function ReadWordToEnd() As Byte()
    Dim lByte As Byte
    Dim nd As Integer = -1
    Dim rbs As Byte()
    Do
      lByte = m_brIN.ReadByte
      If lByte = 0 Then
        If Not rbs Is Nothing Then
          Exit Do
        Else : ReDim rbs(-1) : Exit Do
        End If
      End If
      nd += 1 : ReDim Preserve rbs(nd) : rbs(nd) = lByte
    Loop While m_brIN.BaseStream.Position < m_brIN.BaseStream.Length
    Return rbs
  End Function
#End Region

#Region " Common support functions "
  Private Sub ResetVars()
    On Error Resume Next
    m_iMaxOffset = 0
    m_nMaxLen = 0
    m_nMinMatch = 0
    m_nMaxMatch = 0
    m_BytesIN = Nothing
    m_BytesOUT = Nothing
    m_SW.bpMin = 0
    m_SW.bpMax = 0
    m_iWritePos = 0
    m_iReadPos = 0
    m_iFlagsBytePos = 0
    m_nFlagsBytePosIncrementor = 0
    m_nBlockLen = 0
    m_bvRmngBits = Nothing
    m_iRmngBits = 0
    m_bitSeps = Nothing
    m_iIndent = 0
    m_iDictID = 0
    m_iDictUbound = 0
    m_Dict = Nothing
    If Not m_brIN Is Nothing Then m_brIN.Close() : m_brIN = Nothing
    If Not m_bwOUT Is Nothing Then m_bwOUT.Close() : m_bwOUT = Nothing

    Call GC.Collect()   'Call the garbage collector to collect free memory for to the memory pool
  End Sub

#End Region

End Class
