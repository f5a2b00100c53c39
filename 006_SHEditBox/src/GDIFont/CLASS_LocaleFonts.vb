'   Class to find a font installed for the current locale
Imports SHEditBox.GDIFont

Namespace GDIFont
''' <summary>
''' Sorted list of installed fonts keyed by full face name, one LOGFONT per name. ReEnumLocaleFonts
''' fills it through EnumLoacaleFontFamCallback.
''' </summary>
Public Class LocaleFonts
    Inherits SortedList

    Private Declare Function GetDeviceCaps Lib "gdi32.dll" (ByVal hdc As Int32, _
      ByVal nIndex As Int32) As Int32
    Private Declare Function MulDiv Lib "kernel32.dll" ( _
      ByVal nNumber As Int32, ByVal nNumerator As Int32, _
      ByVal nDenominator As Int32) As Int32

    ''' <summary>
    ''' m_bitSeps(i) is the single-bit mask 1 &lt;&lt; i, used for BitVector32 lookups. It must be
    ''' built before any lookup.
    ''' </summary>
    Private m_bitSeps() As Int32
    Private m_CP As Int32
    Private m_LCID As Int32
    Private m_nCharSet As Byte
    Private Const LOGPIXELSY As Int32 = 90
    Private m_CPIDs As New CodePages

    Sub New()
        'Using this constructor auto-detects the locale char set.
        'This version suitable for working out the first value and edit fonts only.
        'It gets them for the system character set in use - useful for
        'RTB1.Font
        'CB1.Font
        'Do not use this for multiline "Font". See the other New() below.
        m_nCharSet = GetLocaleCharSet()
        ' Must run before ReEnumLocaleFonts, because the callback indexes m_bitSeps.
        CreateBitSeparators()
        'Enumerate the installed fonts on the system.
        'Empty the list and re-fill with the current set of fonts for 
        'the CURRENT code page/locale
        ReEnumLocaleFonts()
    End Sub

    Sub New(ByVal nCharSet As Byte)
        'This version suitable for working out the multi line rtfText fonts.
        'It gets them for the multi byte language the user
        'nominates through the nCharSet parameter.
        'This is useful for setting the in the
        'Set RTB1.SelectionFont
        m_nCharSet = nCharSet
        CreateBitSeparators()
        'Enumerate the installed fonts on the system or
        'which support the specified charset.
        'Empty the list and re-fill with the current set of fonts for 
        'the CURRENT code page/locale
        ReEnumLocaleFonts()
    End Sub

    ReadOnly Property CodePage() As Int32
        Get
            CodePage = m_CP
        End Get
    End Property

    ReadOnly Property LCID() As Int32
        Get
            LCID = m_LCID
        End Get
    End Property

    ReadOnly Property CharSet() As Int32
        Get
            CharSet = m_nCharSet
        End Get
    End Property

    ''' <summary>
    ''' When hDc is 0, the desktop DC is taken and then released in Finally. A DC passed in by the
    ''' caller is used but not released. lWndHwnd is nonzero only when this method took the DC.
    ''' </summary>
    Public Sub ReEnumLocaleFonts(Optional ByVal hDc As Int32 = 0)
        Dim x As Int32

        'Update the current C/P and LCID
        m_CP = m_CPIDs.CurrentCP()
        m_LCID = m_CPIDs.CurrentLCID()

        Dim enumProc As New API.EnumFontFamExProcCallback( _
          AddressOf EnumLoacaleFontFamCallback)
        Dim lStructPtr As IntPtr = IntPtr.Zero
        Dim lWndHwnd As Int32
        Dim lLF As New Structures.LOGFONT

        ' lParam carries the index of the code page in CodePages.IDs, not a pointer. The callback
        ' uses it as a bit number in fsCsb(0): code page 1252 gives index 0 and bit 0. If the code
        ' page is not listed, lParam stays zero and bit 0 is tested.
        If m_CPIDs.CPExists(m_CP) = True Then
            Dim hLParam As New IntPtr(m_CPIDs.GetCPID(m_CP))
            lStructPtr = hLParam
        End If

        If hDc = 0 Then
            lWndHwnd = API.GetDesktopWindow
            hDc = API.GetDC(lWndHwnd)
        End If

        'Just set the lfCharSet to the current CP value. This should
        'retrieve all the fonts supporting the current CODE PAGE
        'We are interested in the scripts which the font supports
        'not specific character mappings.
        lLF.lfPitchAndFamily = API.DEFAULT_PITCH
        lLF.lfCharSet = m_nCharSet

        ' The list is cleared before enumerating, so a call that adds nothing leaves it empty.
        Me.Clear()

        ' Any exception ends enumeration quietly. The list keeps whatever entries were added
        ' before it.
        Try
            x = API.EnumFontFamiliesEx(hDc, lLF, enumProc, lStructPtr, 0)
        Catch
        Finally
            If lWndHwnd Then
                API.ReleaseDC(lWndHwnd, hDc)
            End If
        End Try
    End Sub

    Function AllKeys() As String()
        'Enumerate all the installed fonts on the system
        Dim sCopy() As String
        Dim i As Int32
        Dim myEnum As IDictionaryEnumerator

        ' An empty list gives Count - 1 = -1, which yields a zero-length array. Keys come out in
        ' the list's sorted order.
        ReDim sCopy(Count - 1)
        myEnum = GetEnumerator()
        myEnum.Reset()
        Do While myEnum.MoveNext
            sCopy(i) = myEnum.Key
            i += 1
        Loop

        AllKeys = sCopy
    End Function

    Function AllFonts() As Structures.LOGFONT()
        Dim fCopy() As Structures.LOGFONT
        Dim i As Int32
        Dim myEnum As IDictionaryEnumerator

        ReDim fCopy(Count - 1)
        myEnum = GetEnumerator()
        myEnum.Reset()
        Do While myEnum.MoveNext
            fCopy(i) = CType(myEnum.Value, Structures.LOGFONT)
            i += 1
        Loop

        AllFonts = fCopy
    End Function

    ''' <summary>
    ''' Bit 0 of lfPitchAndFamily is FIXED_PITCH (1). For example, the value 49 has bit 0 set and
    ''' counts as fixed. Returns Nothing when no entry has that bit.
    ''' </summary>
    Function GetFirstFixedPitchLogFont() As Structures.LOGFONT
        'Returns a FIXED PITCH LogFont from the installed fonts
        ' supporting the Locale's codepage.
        Dim mVec As Specialized.BitVector32
        Dim zVec As Specialized.BitVector32
        Dim myEnum As IDictionaryEnumerator

        GetFirstFixedPitchLogFont = Nothing
        'Return the first fixed pitch font
        myEnum = GetEnumerator()
        myEnum.Reset()
        Dim i As Int32
        Do While myEnum.MoveNext
            zVec = New Specialized.BitVector32(CType(myEnum.Value, Structures.LOGFONT).lfPitchAndFamily)
            mVec = zVec
            If mVec.Item(m_bitSeps(0)) = True Then
                Return CType(myEnum.Value, Structures.LOGFONT)
            End If
            i += 1
        Loop
        Return Nothing
    End Function

    Function GetFirstFixedPitchFont(Optional ByVal iPointHeight As Int32 = 0) As Drawing.Font
        Dim hFont As IntPtr
        Dim LogFont As Structures.LOGFONT

        LogFont = GetFirstFixedPitchLogFont()
        'Cancel if doesn't exist or was zeroed out
        If LogFont Is Nothing Then
            Return Nothing
        Else
            ' A point size of 0 keeps the enumerated height. Otherwise lfWidth is set to 0 so GDI
            ' picks a width that matches the font's aspect ratio.
            If iPointHeight <> 0 Then
                LogFont.lfHeight = GetEMHeight(iPointHeight)
                LogFont.lfWidth = 0
            End If
            hFont = New IntPtr(API.CreateFontIndirect(LogFont))
            Return New Drawing.Font(LogFont.lfFaceName, Math.Abs(LogFont.lfHeight), GraphicsUnit.Pixel) ' Mono's FromHfont fails
        End If
    End Function

    Function GetFirstFont(Optional ByVal iPointHeight As Int32 = 0) As Drawing.Font
        Dim hFont As IntPtr
        Dim LogFont As Structures.LOGFONT

        ' Guards GetByIndex(0), which would throw on an empty list.
        If Me.Count = 0 Then Return Nothing
        LogFont = CType(Me.GetByIndex(0), Structures.LOGFONT)
        'Cancel if doesn't exist or was zeroed out
        If LogFont Is Nothing Then
            Return Nothing
        Else
            If iPointHeight <> 0 Then
                LogFont.lfHeight = GetEMHeight(iPointHeight)
                LogFont.lfWidth = 0
            End If
            hFont = New IntPtr(API.CreateFontIndirect(LogFont))
            Return New Drawing.Font(LogFont.lfFaceName, Math.Abs(LogFont.lfHeight), GraphicsUnit.Pixel) ' Mono's FromHfont fails
        End If
    End Function

    Function GetFontByName(ByVal sFontFullFaceName As String, _
      Optional ByVal iPointHeight As Int32 = 0) As Drawing.Font
        Dim hFont As IntPtr
        Dim LogFont As Structures.LOGFONT
        Dim indx As Int32

        'returns an installed by the face name in Lfhead()
        indx = Me.IndexOfKey(sFontFullFaceName)
        ' IndexOfKey returns -1 when the name is absent. The match is against the full face name,
        ' not the family name.
        If indx > -1 Then
            LogFont = CType(Me.GetByIndex(indx), Structures.LOGFONT)
            'Cancel if doesn't exist or was zeroed out
            If LogFont Is Nothing Then
                Return Nothing
            Else
                If iPointHeight <> 0 Then
                    LogFont.lfHeight = GetEMHeight(iPointHeight)
                    LogFont.lfWidth = 0
                End If
                hFont = New IntPtr(API.CreateFontIndirect(LogFont))
                Return New Drawing.Font(LogFont.lfFaceName, Math.Abs(LogFont.lfHeight), GraphicsUnit.Pixel) ' Mono's FromHfont fails
            End If
        End If
        Return Nothing
    End Function

    Function GetLogFontByName(ByVal sFontFullFaceName As String) As Structures.LOGFONT
        Dim LogFont As Structures.LOGFONT
        Dim indx As Int32

        'returns an installed by the face name in Lfhead()
        indx = Me.IndexOfKey(sFontFullFaceName)
        If indx > -1 Then
            LogFont = CType(Me.GetByIndex(indx), Structures.LOGFONT)
            Return LogFont
        End If
        Return Nothing
    End Function

    Function FontExists(ByVal sFontFullFaceName As String) As Boolean
        Dim indx As Int32
        indx = Me.IndexOfKey(sFontFullFaceName)
        If indx > -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Function IsFixedPitchFont(ByVal sFontFullFaceName As String) As Boolean
        Dim LogFont As Structures.LOGFONT
        Dim zVec As Specialized.BitVector32

        LogFont = GetLogFontByName(sFontFullFaceName)
        If LogFont Is Nothing Then
            Return False
        Else
            zVec = New Specialized.BitVector32(LogFont.lfPitchAndFamily)
            Return zVec.Item(m_bitSeps(0))
        End If
    End Function

    ''' <summary>
    ''' Takes the GdiCharSet of a new Form's default font as the user's character set.
    ''' </summary>
    Function GetLocaleCharSet() As Byte
        'Get the charset based on the user's locale
        Dim hForm As New Form
        'The default font will be the current locale's font
        'Control by the CP ID set in Regional and Language options.
        GetLocaleCharSet = hForm.Font.GdiCharSet
        hForm.Close()
        hForm.Dispose()
        hForm = Nothing
        GC.Collect()
    End Function

    Private Sub CreateBitSeparators()
        Dim i As Int32
        ReDim m_bitSeps(31)
        m_bitSeps(0) = System.Collections.Specialized.BitVector32.CreateMask()
        For i = 1 To 31
            m_bitSeps(i) = Specialized.BitVector32.CreateMask(m_bitSeps(i - 1))
        Next
    End Sub

    ''' <summary>
    ''' A negative lfHeight asks GDI to match the character (em) height, not the cell height. For
    ''' example, 10 pt at 96 dpi gives MulDiv(10, 96, 72) = 13, so the result is -13.
    ''' </summary>
    Private Function GetEMHeight(ByVal iPointSize As Int32) As Int32
        Dim lWndHwnd As Int32
        Dim hDc As Int32

        lWndHwnd = API.GetDesktopWindow
        hDc = API.GetDC(lWndHwnd)
        GetEMHeight = -MulDiv(iPointSize, GetDeviceCaps(hDc, LOGPIXELSY), 72)
        API.ReleaseDC(lWndHwnd, hDc)
    End Function


    ''' <summary>
    ''' Fcntr is a per-instance static that is never reset, so the return value is always at least
    ''' 1. A nonzero return tells GDI to keep enumerating.
    ''' </summary>
    Private Function EnumLoacaleFontFamCallback(ByVal lpelfe As Structures.ENUMLOGFONTEX, _
          ByVal lpntme As Structures.ENUMTEXTMETRIC, _
          ByVal FontType As UInt32, _
          ByVal lParam As IntPtr _
          ) As Int32
        'Enumerate the installed fonts on the system for the current
        'system character set or language and locale.
        Dim idx As Int32 = lParam.ToInt32
        Dim [eNum] As Int32
        Static Fcntr As Int32
        [eNum] = Fcntr
        Fcntr = 0

        Dim enc As System.Text.Encoding = System.Text.Encoding.Default
        Dim fsig1 As System.Collections.Specialized.BitVector32 = New System.Collections.Specialized.BitVector32(lpntme.etmNewTextMetricEx.ntmFontSig.fsCsb(0))
        Dim fsig2 As System.Collections.Specialized.BitVector32 = New System.Collections.Specialized.BitVector32(lpntme.etmNewTextMetricEx.ntmFontSig.fsCsb(1))

        Dim sFullMame As String = New String(m_CPIDs.Encoding.GetChars(lpelfe.elfFullName))
        sFullMame = sFullMame.Substring(0, sFullMame.IndexOf(Chr(0)))

        ' A family is added only when fsCsb(0) marks support for the code page whose bit is
        ' carried in lParam.
        If fsig1.Item(m_bitSeps(lParam.ToInt32())) = True Then
            ' Adding a face name that is already present throws. The error is skipped, so the
            ' first entry with that name is kept.
            On Error Resume Next
            Add(sFullMame, lpelfe.elfLogFont)
        End If

        Fcntr = [eNum] + 1
        EnumLoacaleFontFamCallback = Fcntr
    End Function

End Class

''' <summary>
''' Order matters: each index equals the fsCsb(0) code-page bit tested by the callback. Index 0 is
''' 1252 and index 8 is 1258.
''' </summary>
Public Class CodePages
    'A class just to simplify keeping track of the CPs.

    Public IDs(8) As Int32
    Sub New()
        IDs(0) = 1252
        IDs(1) = 1250
        IDs(2) = 1251
        IDs(3) = 1253
        IDs(4) = 1254
        IDs(5) = 1255
        IDs(6) = 1256
        IDs(7) = 1257
        IDs(8) = 1258
    End Sub

    ''' <summary>
    ''' Falls through to the default False when no entry matches.
    ''' </summary>
    Function CPExists(ByVal cp As Int32) As Boolean
        Dim i As Int32, v As Int32
        For Each v In IDs
            If v = cp Then
                Return True
            End If
        Next
    End Function

    Function GetCPID(ByVal cp As Int32) As Int32
        Dim i As Int32, maxID As Int32
        maxID = IDs.GetUpperBound(0)
        For i = 0 To maxID
            If IDs(i) = cp Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Encoding.Default is the system ANSI code page. It is also used to decode elfFullName.
    ''' </summary>
    Function Encoding() As System.Text.Encoding
        Encoding = System.Text.Encoding.Default
    End Function

    Function CurrentCP() As Int32
        'Get the CP based on the user's locale
        CurrentCP = Me.Encoding.CodePage
    End Function

    Function WinOSCP() As Int32
        WinOSCP = Me.Encoding.WindowsCodePage
    End Function

    Function CurrentLCID() As Int32
        'Get the current LCID.
        CurrentLCID = System.Threading.Thread.CurrentThread.CurrentCulture.LCID
    End Function
End Class

Friend Class APIErrors
    'Format Message api constant values
    Const FORMAT_MESSAGE_FROM_SYSTEM As Int32 = &H1000
    Const FORMAT_MESSAGE_IGNORE_INSERTS As Int32 = &H200

    'How to handle api errors.
    Dim m_bOutputErrorMsg As Boolean

    Private Declare Function GetLastError Lib "kernel32.dll" () As Int32
    Private Declare Function FormatMessage Lib "kernel32" _
       Alias "FormatMessageA" _
       (ByVal dwFlags As Int32, _
        ByVal lpSource As Int32, _
        ByVal dwMessageId As Int32, _
        ByVal dwLanguageId As Int32, _
        ByVal lpBuffer As String, _
        ByVal nSize As Int32, _
        ByVal Arguments As Int32) _
    As Int32

    Sub New()

    End Sub

    Sub New(ByVal bOutputErrorMsg As Boolean)
        m_bOutputErrorMsg = bOutputErrorMsg
    End Sub

    Property OutputErrorMsg() As Boolean
        Get
            OutputErrorMsg = m_bOutputErrorMsg
        End Get
        Set(ByVal bVal As Boolean)
            m_bOutputErrorMsg = bVal
        End Set
    End Property

    Function GetLastApiError() As Int32
        GetLastApiError = GetLastError()
    End Function

    Sub ApiRaiseIf(ByVal e As Int64)
        If e Then
            Dim strError As String = ApiError(e)
            If m_bOutputErrorMsg = True Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts are ignored, so messages containing %1 come back verbatim. retVal is the number of
    ''' characters written, and 0 means failure, which yields an empty string. The buffer holds 256
    ''' characters.
    ''' </summary>
    Private Function ApiError(ByVal e As Int64) As String
        Dim retVal As Int32, errStr As String
        Dim msgHandle As Int32
        errStr = New String(Chr(0), 256)
        retVal = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM + FORMAT_MESSAGE_IGNORE_INSERTS, _
                               msgHandle, e, 0, errStr, Len(errStr), msgHandle)
        If retVal Then
            ApiError = Left$(errStr, retVal)
        Else
            ApiError = ""
        End If
    End Function

End Class
End Namespace
