Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports SHEditBox.GDIFont

Public NotInheritable Class RTB

    Structure CHARFORMAT
        Dim cbSize As Integer
        Dim dwMask As Integer
        Dim dwEffects As Integer
        Dim yHeight As Integer
        Dim yOffset As Integer
        Dim crTextColor As Integer
        Dim bCharSet As Byte
        Dim bPitchAndFamily As Byte
        <VBFixedString(32), MarshalAs(UnmanagedType.ByValTStr, _
        SizeConst:=32)> _
        Dim szFaceName As String
        Dim wFiller As Short
    End Structure
    Structure CHARFORMAT2
        Dim cbSize As Integer
        Dim dwMask As Integer
        Dim dwEffects As Integer
        Dim yHeight As Integer
        Dim yOffset As Integer
        Dim crTextColor As Integer
        Dim bCharSet As Byte
        Dim bPitchAndFamily As Byte
        <VBFixedString(32), MarshalAs(UnmanagedType.ByValTStr, _
        SizeConst:=32)> _
        Dim szFaceName As String
        Dim wWeight As Short
        Dim sSpacing As Short
        Dim crBackColor As Integer
        Dim lcid As Integer
        Dim dwReserved As Integer
        Dim sStyle As Short
        Dim wKerning As Short
        Dim bUnderlineType As Byte
        Dim bAnimation As Byte
        Dim bRevAuthor As Byte
        Dim bReserved1 As Byte
    End Structure
    Friend Structure GETTEXTLENGTHEX
        Dim flags As Integer
        Dim codePage As Short
    End Structure
    Friend Structure GETTEXTEX
        Dim cb As Integer
        Dim flags As Integer
        Dim codepage As Short
        Dim lpDefaultChar As String
        Dim lpUsedDefChar As Boolean
    End Structure
    Friend Structure RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure
    Friend Structure POINTL
        Dim x As Integer
        Dim y As Integer
    End Structure
    Friend Structure SETTEXTEX
        Dim flags As Integer
        Dim codePage As Short
    End Structure

    'Сообщения:
    Private Const WM_USER = 1024
    Private Const WM_LBUTTONDBLCLK = 515
    Private Const WM_KILLFOCUS = &H8
    Private Const WM_PAINT = &HF
    Private Const WM_SETFOCUS = &H7
    Private Const WM_SETTEXT = &HC
    Private Const EM_GETFIRSTVISIBLELINE = &HCE
    Private Const EM_GETCHARFORMAT = 1082  '(WM_USER + 58)
    Private Const EM_GETLINECOUNT = 186
    Private Const EM_GETSELTEXT = 1086 '(WM_USER + 62)
    Private Const EM_GETTEXTEX = 1118  '(WM_USER + 94)
    Private Const EM_GETTEXTLENGTHEX = 1119  '(WM_USER + 95)
    Private Const EM_EXSETSEL = 1079  '(WM_USER + 55)
    Private Const EM_EXGETSEL = 1076  '(WM_USER + 52)
    Private Const EM_HIDESELECTION = 1087  '(WM_USER + 63)
    Private Const EM_CHARFROMPOS = 215
    Private Const EM_LINEINDEX = 187
    Private Const EM_LINELENGTH = 193
    Private Const EM_LINEFROMCHAR = 201
    Private Const EM_SETMODIFY = 185
    Private Const EM_SETTEXTMODE = 1113  '(WM_USER + 89)
    Private Const EM_GETTEXTMODE = 1114 '(WM_USER + 90)
    Private Const EM_POSFROMCHAR = 1062  '(WM_USER + 38)
    Private Const EM_REPLACESEL = 194
    Private Const EM_SETCHARFORMAT = 1092  '(WM_USER + 68)
    Private Const EM_SETTEXTEX = 1121  '(WM_USER + 97)
    Private Const EM_STOPGROUPTYPING = 1112  '(WM_USER + 88)
    Private Const WM_ERASEBKGND = &H14
    Private Const DT_CALCRECT = &H400
    Private Const TRANSPARENT = 1
    Private Const CFM_COLOR = &H40000000
    Private Const CP_ACP = 0
    Private Const GT_DEFAULT = 0
    Private Const GT_USECRLF = 1
    Private Const GTL_DEFAULT = 0
    Private Const GTL_USECRLF = 1
    Private Const SCF_DEFAULT = 0
    Private Const SCF_SELECTION = 1
    Private Const ST_DEFAULT = 0

    Public m_CharBytes() As Byte
    Public m_KwdDict As New Scripting.DictionaryClass
    Public m_DocColors As New CSH_COLORS
    Public m_DocType As DOC_TYPES = DOC_TYPES.UNKNOWN
    Public m_bKwdCasing As KWD_CASING_TYPES = KWD_CASING_TYPES.NEVER
    Public m_KwdSignfHandling As SIGNIFICANT_KWD_HANDLING = SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER
    Public m_ErrorRngs() As ERROR_RANGE
    Public m_QKMInView As Boolean
    Public m_bSHCommentsOnly As Boolean
    Public m_sCSVHeader() As String
    Public m_iCSVHeaderLineID As Integer = -1
    Public m_nCSVCommentFieldID As Short = -1
    Public m_nCSVHeaderFieldUBound As Short = 2
    Public m_CSVHeaderError As CSV_HEADER_ERRORS

    Private m_bPainting As Boolean
    Private m_iTextLen As Integer
    Private m_Comments() As CHARRANGE
    Private m_iEditedLine As Object = -1
    Private m_bDoNotEvents As Boolean
    Private m_bModified As Boolean
    Private m_bMadeBeforeParent As Boolean
    Private m_InsertTabs As Integer
    Private Enc As System.Text.Encoding = System.Text.Encoding.Default

    Public Event WordEncountered(ByVal Word As String, ByVal ChRg As CHARRANGE)

    Public Event CodeChanged()

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As CHARFORMAT2) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByRef wParam As RTB.GETTEXTLENGTHEX, ByVal lParam As Int32) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As CHARRANGE) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByRef wParam As POINTL, ByVal lParam As Int32) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByRef wParam As GETTEXTEX, ByVal lParam() As Byte) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByRef wParam As SETTEXTEX, ByVal lParam As String) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByRef lParam As POINTL) As Integer
    Private Declare Function GetFocus Lib "user32.dll" () As IntPtr

    Private Declare Function DeleteObject Lib "gdi32.dll" _
       (ByVal hObject As Int32) As Integer
    Private Declare Function DrawText Lib "user32.dll" Alias "DrawTextA" _
       (ByVal hdc As Integer, ByVal lpStr As String, ByVal nCount As Integer, _
        ByRef lpRect As System.Drawing.Rectangle, ByVal wFormat As Integer) _
        As Integer
    Private Declare Function GetDC Lib "user32" _
        (ByVal hWnd As IntPtr) As Integer
    Private Declare Function HideCaret Lib "user32.dll" _
       (ByVal hwnd As IntPtr) As Integer
    Private Declare Function ReleaseDC Lib "user32.dll" _
       (ByVal hwnd As IntPtr, ByVal hdc As Integer) As Integer
    Private Declare Function SelectObject Lib "gdi32.dll" _
       (ByVal hdc As Integer, ByVal hObject As Integer) As Integer
    Private Declare Function SetBkMode Lib "gdi32.dll" _
       (ByVal hdc As Integer, ByVal nBkMode As Integer) As Integer
    Private Declare Function SetTextColor Lib "gdi32.dll" _
       (ByVal hdc As Integer, ByVal crColor As Integer) As Integer
    Private Declare Function ShowCaret Lib "user32.dll" _
       (ByVal hwnd As IntPtr) As Integer
    Private Declare Function TextOut Lib "gdi32.dll" Alias "TextOutA" _
       (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, _
        ByVal lpString As String, ByVal nLen As Integer) As Integer

    Friend Structure LINERANGE
        Dim iFirst As Integer
        Dim iLast As Integer
    End Structure

    Private Enum TEXTMODE
        TM_PLAINTEXT = 1 '// single level, no rich text commands
        TM_RICHTEXT = 2 '// multilevel, rich text commands allowed
        TM_SINGLELEVELUNDO = 4 '// single level undo
        TM_MULTILEVELUNDO = 8 '// multiple level undo
        TM_SINGLECODEPAGE = 16 '// single code page
        TM_MULTICODEPAGE = 32 '// multiple code pages
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        AcceptsTab = True
        BackColor = System.Drawing.SystemColors.Window
        DetectUrls = False
        ForeColor = m_DocColors.Text

        Hide()
    End Sub

    <Description("Gets or sets the value that " + _
        "indicates that the text of SHEditBox control " + _
        "has been modified by the user since the control " + _
        "was created and text input operations was finished " + _
        "or its contents was saved to a file.")> Public Shadows Property Modified() As Boolean
        Get
            Return m_bModified
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_bModified Then
                m_bModified = Value
                OnModifiedChanged(New System.EventArgs)
            End If
        End Set
    End Property

    <DefaultValue(False)> _
        Public Shadows Property HideSelection() As Boolean
        Get
            Return MyBase.HideSelection
        End Get
        Set(ByVal Value As Boolean)
            MyBase.HideSelection = Value
        End Set
    End Property

    Public ReadOnly Property DataLength() As Integer
        Get
            Return GetTextLen(True)
        End Get
    End Property

    Public ReadOnly Property LinesCount() As Integer
        Get
            Return SendMessage(Handle(), EM_GETLINECOUNT, 0, 0)
        End Get
    End Property

    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            Dim cf As CHARFORMAT2
            Dim ret As Integer
            Dim lf As Structures.LOGFONT

            If Me.TextLength = 0 Then
                ret = SendMessage(Handle(), EM_SETTEXTMODE, TEXTMODE.TM_PLAINTEXT Or TEXTMODE.TM_MULTILEVELUNDO Or TEXTMODE.TM_MULTICODEPAGE, 0)
            End If

            Dim LocalFonts As New LocaleFonts

            If LocalFonts.FontExists(Value.Name) Then

                MyBase.Font = New Font(Value, Value.Style)

                lf = LocalFonts.GetLogFontByName(Value.Name)
                GetCharFormat(cf)

                cf.szFaceName = Value.Name
                cf.bCharSet = lf.lfCharSet
                cf.bPitchAndFamily = lf.lfPitchAndFamily
                cf.wWeight = lf.lfWeight

                ret = SetCharFormat(cf)

            End If

        End Set
    End Property

    Public Sub LoadFile(ByVal path As String)
        If m_DocType = DOC_TYPES.CSV Then
            _LoadFileB(path)
        Else
            _LoadFileA(path)
        End If
    End Sub

    Private Sub _LoadFileA(ByVal path As String)
        Dim file As System.IO.FileInfo
        Dim temp As System.IO.FileInfo
        Dim buf() As Byte
        Dim ret As Integer

        file = New System.IO.FileInfo(path)

        If file.Exists = False Then
            Text = "File [ " + path + " ] doesn't exists."
            Exit Sub
        End If

        temp = New System.IO.FileInfo(path)
        Dim stream As IO.FileStream

        stream = temp.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
        ReDim buf(CInt(temp.Length - 1))
        stream.Read(buf, 0, CInt(temp.Length))
        stream.Close()
        stream = Nothing
        temp = Nothing

        Dim Corrector As New CKeywordsCorrector(Me)

        If m_DocType = DOC_TYPES.SQS Then
            Corrector.DoCorrect(buf, False)
        Else
            Corrector.DoCorrect(buf, False)
        End If
        Corrector = Nothing
        Dim SetText As SETTEXTEX
        With SetText
            .codePage = CP_ACP
            .flags = ST_DEFAULT
        End With
        ret = SendMessage(Handle(), EM_SETTEXTEX, SetText, Enc.GetChars(buf))

        Application.DoEvents()
        GetCharBytes()
        m_iEditedLine = -1
        Modified = False


        Invalidate()
        Application.DoEvents()
        ClearErrorRanges()
        RaiseEvent CodeChanged()
        Invalidate()
        Application.DoEvents()

    End Sub
    Private Sub _LoadFileB(ByVal path As String)
        Dim file As System.IO.FileInfo
        Dim temp As System.IO.FileInfo
        Dim buf() As Byte
        Dim ret As Integer

        file = New System.IO.FileInfo(path)

        If file.Exists = False Then
            Text = "File [ " + path + " ] doesn't exists."
            Exit Sub
        End If

        temp = New System.IO.FileInfo(path)
        Dim stream As System.IO.FileStream

        stream = temp.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
        ReDim buf(CInt(temp.Length - 1))
        stream.Read(buf, 0, CInt(temp.Length))
        stream.Close()
        stream = Nothing
        temp = Nothing

        Dim SetText As SETTEXTEX
        With SetText
            .codePage = CP_ACP
            .flags = ST_DEFAULT
        End With
        ret = SendMessage(Handle(), EM_SETTEXTEX, SetText, Enc.GetChars(buf))

        Application.DoEvents()
        GetCharBytes()
        Modified = False
        Invalidate()

        Dim Parser As New CsvParser(CType(Me, RTB))
        Parser.GetCSVHeaderInfo()
        Parser = Nothing

        RaiseEvent CodeChanged()
        Application.DoEvents()
    End Sub

    Public Sub SaveFile(ByVal path As String)
        Dim TextEx As New GETTEXTEX
        Dim buf() As Byte

        TextEx.cb = GetTextLen(True)
        TextEx.flags = GTL_USECRLF
        TextEx.codepage = CP_ACP

        ReDim buf(TextEx.cb - 1)

        SendMessage(Handle(), EM_GETTEXTEX, TextEx, buf)
        Try
            Dim stream As IO.FileStream
            stream = New System.IO.FileStream(path, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)

            If buf Is Nothing Then
                stream.SetLength(0)
            Else
                stream.SetLength(buf.GetLength(0))
                stream.Write(buf, 0, buf.GetLength(0))
            End If
            Modified = False
            stream.Close()
            stream = Nothing

            Dim file As New System.IO.FileInfo(path)
            file.Refresh()
            file = Nothing

        Catch e As Exception
        End Try
    End Sub

    Public Sub AppendText(ByVal text As String)

        MyBase.AppendText(text)
        GetCharBytes()

        Invalidate()
        Application.DoEvents()
        ClearErrorRanges()
        RaiseEvent CodeChanged()
        Invalidate()
        Application.DoEvents()

    End Sub

    Public Sub Paste()
        If Me.CanPaste(DataFormats.GetFormat(DataFormats.Text)) Then
            Dim clipText As String
            clipText = CType(If(Clipboard.GetDataObject, New DataObject).GetData(DataFormats.Text), String)
            If Len(clipText) = 0 Then Exit Sub

            Dim lIndex, lLine, BlockLen As Integer
            Dim bytes() As Byte
            Dim PasteTo As CHARRANGE
            Dim Sel As CHARRANGE
            Dim Corrector As CKeywordsCorrector

            Dim hwnd As IntPtr = Handle()

            SendMessage(hwnd, EM_EXGETSEL, 0, Sel)
            lLine = SendMessage(hwnd, EM_LINEFROMCHAR, Sel.cpMin, 0)
            lIndex = SendMessage(hwnd, EM_LINEINDEX, lLine, 0)

            BlockLen = Sel.cpMin - lIndex

            If BlockLen > 0 Then
                ReDim bytes(BlockLen + clipText.Length - 1)
                Buffer.BlockCopy(m_CharBytes, lIndex, bytes, 0, BlockLen)
                Enc.GetBytes(clipText.ToCharArray, 0, clipText.Length, bytes, BlockLen)
            Else
                bytes = Enc.GetBytes(clipText.ToCharArray)
            End If
            Corrector = New CKeywordsCorrector(Me)
            If m_DocType = DOC_TYPES.SQS Then
                Corrector.DoCorrect(bytes, False)
            Else
                Corrector.DoCorrect(bytes, False)
            End If
            Corrector = Nothing
            PasteTo.cpMin = lIndex
            PasteTo.cpMax = Sel.cpMax

            m_bDoNotEvents = True

            SendMessage(hwnd, EM_HIDESELECTION, 1, 0)
            SendMessage(hwnd, WM_KILLFOCUS, 0, 0) 'HIDE CARET                        

            SendMessage(hwnd, EM_EXSETSEL, 0, PasteTo)
            SendMessage(hwnd, EM_REPLACESEL, 1, Enc.GetChars(bytes))

            SendMessage(hwnd, WM_SETFOCUS, 0, 0) 'SHOW CARET

            SendMessage(hwnd, EM_HIDESELECTION, 0, 0)

            m_iTextLen = -1
            m_bDoNotEvents = False
            Focus()

            Invalidate()
            Application.DoEvents()
            ClearErrorRanges()
            RaiseEvent CodeChanged()
            Invalidate()
            Application.DoEvents()

        Else
            MsgBox("Only text allowed to paste.", MsgBoxStyle.Information, "OFP MDE")
        End If

    End Sub
    Public Shadows Sub Copy()
        Dim str As String
        Dim lc As Integer
        str = SelectedText
        lc = str.Length
        If lc = 0 Then
            Exit Sub
        ElseIf str.IndexOf(ControlChars.CrLf) > -1 Then
            MyBase.Copy()
            Exit Sub
        End If
        str = str.Replace(ControlChars.Lf, ControlChars.CrLf)
        If str.Length = lc Then
            str = str.Replace(ControlChars.Cr, ControlChars.CrLf)
        End If
        Clipboard.SetDataObject(str)
    End Sub

    Public Shadows Sub Undo()
        Dim hwnd As IntPtr = Handle()
        SendMessage(hwnd, EM_HIDESELECTION, 1, 0)
        SendMessage(hwnd, WM_KILLFOCUS, 0, 0) 'HIDE CARET

        While UndoActionName = "Unknown"
            MyBase.Undo()
            If CanUndo = False Then Exit While
        End While
        If CanUndo = True Then
            MyBase.Undo()
        End If

        SendMessage(hwnd, WM_SETFOCUS, 0, 0) 'SHOW CARET
        SendMessage(hwnd, EM_HIDESELECTION, 0, 0)

        m_iTextLen = -1
        Focus()

        Invalidate()
        Application.DoEvents()

    End Sub

    Public Shadows Sub Redo()
        m_iTextLen = -1
        m_bDoNotEvents = True
        MyBase.Redo()
        m_bDoNotEvents = False

        Invalidate()
        Application.DoEvents()
    End Sub

    Public Overrides Property SelectedText() As String
        Get
            Return MyBase.SelectedText
        End Get
        Set(ByVal Value As String)
            MyBase.SelectedText = Value
            m_iTextLen = -1
            Invalidate()
        End Set
    End Property

    Public Function IsPosInComment( _
                ByVal iPos As Integer, _
                Optional ByRef ChRgOut As Object = Nothing _
                    ) As Boolean
        If m_Comments Is Nothing Then Exit Function
        Dim Comment As CHARRANGE
        Dim i As Integer
        For i = 0 To m_Comments.Length - 1
            Comment = m_Comments(i)
            If iPos >= Comment.cpMin And iPos <= Comment.cpMax Then
                ChRgOut = Comment
                Return True
            End If
        Next
    End Function

    Public Function IsPosInCSLComment( _
                ByVal iPos As Integer, _
                Optional ByRef ChRgOut As Object = Nothing _
                    ) As Boolean
        Select Case m_DocType
            Case DOC_TYPES.UNKNOWN, DOC_TYPES.SQS, DOC_TYPES.CSV, _
                DOC_TYPES.HTM, DOC_TYPES.TXT
                Return False
        End Select
        If m_CharBytes Is Nothing Then Exit Function

        Dim i, iNext As Integer
        Dim iUBound As Integer = m_CharBytes.GetUpperBound(0)
        Const SLC As Byte = 13
        Dim ChCode As Byte
        For i = 0 To iUBound
            If i > iPos + 1 Then Return False
            ChCode = m_CharBytes(i)
            If ChCode < 33 Then
            ElseIf ChCode = 47 Then
                iNext = System.Array.IndexOf(m_CharBytes, SLC, i)
                If i <> iUBound Then
                    If m_CharBytes(i + 1) = 47 Then
                        If iNext = -1 Then iNext = iUBound + 1
                    Else
                        If iNext = -1 Then
                            Exit For
                        Else
                            i = iNext
                        End If
                        Continue For
                    End If
                Else
                    Exit For
                End If

                If iPos >= i AndAlso iPos <= iNext Then
                    Dim Comment As CHARRANGE
                    Comment.cpMin = i
                    Comment.cpMax = iNext
                    ChRgOut = Comment
                    Return True
                End If
                i = iNext
            Else
                iNext = System.Array.IndexOf(m_CharBytes, SLC, i)
                If iNext = -1 Then
                    Exit For
                Else
                    i = iNext
                    Continue For
                End If
            End If
        Next
    End Function

    Public Function IsPosInLabel( _
                ByVal iPos As Integer, _
                Optional ByRef ChRgOut As Object = Nothing _
                    ) As Boolean
        If m_DocType <> DOC_TYPES.SQS OrElse m_CharBytes Is Nothing Then Exit Function
        Dim i As Integer
        Dim iUBound As Integer = m_CharBytes.GetUpperBound(0)
        Const SLC As Byte = 13
        Dim Rg As CHARRANGE = GetLineRange(iPos)

        For i = Rg.cpMin To Rg.cpMax - 1
            If m_CharBytes(i) > 32 Then
                If m_CharBytes(i) = 35 Then Return True
                Exit For
            End If
        Next
    End Function

    Public Function IsPosInQuotes( _
                ByVal iPos As Integer, _
                Optional ByRef ChRgOut As Object = Nothing _
                    ) As Boolean
        Const QC As Byte = 34
        Dim Ri As CHARRANGE = GetLineRange(iPos)
        Dim i, z As Integer
        Dim InQuotes As Boolean

        If IsPosInComment(iPos) Then Exit Function

        For i = Ri.cpMin To Ri.cpMax - 1
            If m_CharBytes(i) > 32 Then
                z = Array.IndexOf(m_CharBytes, QC, i, Ri.cpMax - i)
                If z = -1 Then
                    Exit For
                Else
                    If InQuotes = False AndAlso iPos > z Then
                        InQuotes = True
                    ElseIf InQuotes AndAlso iPos <= z Then
                        Exit For
                    ElseIf InQuotes AndAlso iPos > z Then
                        InQuotes = False
                    End If
                    i = z
                End If
            End If
        Next

        Return InQuotes
    End Function

    Public Function GetWordFromPos(ByRef ChRg As CHARRANGE, Optional ByVal iPos As Integer = -1) As String
        If Not m_CharBytes Is Nothing Then
            If iPos = -1 Then iPos = SelectionStart

            Dim i As Integer

            For i = iPos - 1 To 0 Step -1
                If Not IsPosibleKwdByte(m_CharBytes(i)) Then
                    ChRg.cpMin = i + 1
                    Exit For
                End If
            Next

            If iPos >= m_iTextLen - 1 Then ChRg.cpMax = m_iTextLen - 1

            For i = iPos To m_iTextLen - 1

                If Not IsPosibleKwdByte(m_CharBytes(i)) Then
                    ChRg.cpMax = i - 1
                    Exit For
                ElseIf i = m_iTextLen - 1 Then
                    ChRg.cpMax = i
                    Exit For
                End If
            Next

            Return Enc.GetChars(m_CharBytes, ChRg.cpMin, ChRg.cpMax - ChRg.cpMin + 1)
        End If
    End Function

    ''' <summary>
    ''' Returns the word at iPos; Keyword gets its dictionary spelling when the word is a keyword,
    ''' otherwise Nothing.
    ''' </summary>
    Public Function GetCommandHelp(ByVal iPos As Integer, ByRef Keyword As String) As String
        Dim ChRg As New CHARRANGE
        Dim Word As String = GetWordFromPos(ChRg, iPos)

        Keyword = Nothing
        If Not Word Is Nothing AndAlso Word.Length > 0 AndAlso m_KwdDict.Exists(Word) Then
            Keyword = CStr(m_KwdDict.Item(Word))
        End If
        Return Word
    End Function

    Public Function GetFirstCharIndexOfLine(Optional ByVal iLineIndex As Integer = -1, Optional ByVal JumpTo As Boolean = False) As Integer
        Dim iPos As Integer = SendMessage(Handle(), EM_LINEINDEX, iLineIndex, 0)

        If JumpTo Then
            Dim sel As New CHARRANGE
            sel.cpMin = iPos
            sel.cpMax = sel.cpMin
            SendMessage(Handle, EM_EXSETSEL, 0, sel)
        End If

        Return iPos

    End Function

    Public Function GetLineRange(Optional ByVal iCharID As Integer = -1, Optional ByVal iLineID As Integer = -1) As CHARRANGE
        If iCharID = -1 AndAlso iLineID = -1 Then
            iLineID = SendMessage(Handle(), EM_LINEFROMCHAR, -1, 0)
        ElseIf iCharID > -1 AndAlso iLineID = -1 Then
            iLineID = SendMessage(Handle(), EM_LINEFROMCHAR, iCharID, 0)
        End If
        GetLineRange.cpMin = SendMessage(Handle(), EM_LINEINDEX, iLineID, 0)
        GetLineRange.cpMax = GetLineRange.cpMin + SendMessage(Handle(), EM_LINELENGTH, GetLineRange.cpMin, 0)
    End Function

    Public Sub SelectRange(ByVal SelectionRange As CHARRANGE)
        SendMessage(Handle, EM_EXSETSEL, 0, SelectionRange)
    End Sub

    Public Sub ReplaceSelection(ByVal TextChars() As Char, Optional ByVal bSelectAll As Boolean = False)
        Dim Rg As New CHARRANGE
        Dim hwnd As IntPtr = Handle
        m_bDoNotEvents = True
        SendMessage(hwnd, EM_HIDESELECTION, 1, 0)
        'HIDE CARET
        SendMessage(hwnd, WM_KILLFOCUS, 0, 0)
        If bSelectAll Then
            Rg.cpMax = -1
            SendMessage(hwnd, EM_EXSETSEL, 0, Rg)
        End If
        SendMessage(hwnd, EM_REPLACESEL, 1, New String(TextChars))

        'SHOW CARET
        SendMessage(hwnd, WM_SETFOCUS, 0, 0)
        SendMessage(hwnd, EM_HIDESELECTION, 0, 0)
        m_iTextLen = -1
        m_bDoNotEvents = False
        Invalidate()
        Focus()
        hwnd = IntPtr.Zero
    End Sub

    Public Sub RecheckWholeDocument()
        If GetCharBytes() = 0 Then Exit Sub

        Dim ret As Integer
        Dim Corrector As New CKeywordsCorrector(Me)
        If m_DocType = DOC_TYPES.SQS Then
            Corrector.DoCorrect(m_CharBytes, False)
        Else
            Corrector.DoCorrect(m_CharBytes, False)
        End If
        Corrector = Nothing
        Dim SetText As SETTEXTEX
        With SetText
            .codePage = CP_ACP
            .flags = ST_DEFAULT
        End With
        ret = SendMessage(Handle(), EM_SETTEXTEX, SetText, Enc.GetChars(m_CharBytes))

        Application.DoEvents()
        GetCharBytes()
        m_iEditedLine = -1
        Modified = False


        Invalidate()
        Application.DoEvents()
    End Sub

    Public Function GetCharFormat(ByRef cf As CHARFORMAT2, Optional ByVal bSelection As Boolean = False) As Integer
        Dim wp As Integer

        If bSelection Then
            wp = SCF_SELECTION
        Else
            wp = SCF_DEFAULT
        End If

        cf.cbSize = Marshal.SizeOf(cf)

        GetCharFormat = SendMessage(Handle(), EM_GETCHARFORMAT, wp, cf)
    End Function

    Public Function SetCharFormat(ByVal cf As CHARFORMAT2, Optional ByVal bSelection As Boolean = False) As Integer
        Dim wp As Integer

        If bSelection Then
            wp = SCF_SELECTION
        Else
            wp = SCF_DEFAULT
        End If

        cf.cbSize = Marshal.SizeOf(cf)

        SetCharFormat = SendMessage(Handle(), EM_SETCHARFORMAT, wp, cf)
    End Function

    Public Sub AddErrorRange( _
                ByVal iLineIndex As Integer, _
                Optional ByVal bUseCharIndex As Boolean = False, _
                Optional ByVal iStartOffset As Integer = 0, _
                Optional ByVal iEndOffset As Integer = 0 _
                    )
        Dim ifi As Integer
        If m_ErrorRngs Is Nothing Then
            ReDim m_ErrorRngs(0)
        Else
            ifi = m_ErrorRngs.GetLength(0)
            ReDim Preserve m_ErrorRngs(ifi)
        End If
        If bUseCharIndex Then
            iLineIndex = SendMessage(Handle(), EM_LINEFROMCHAR, iLineIndex, 0)
            Dim iLineStart As Integer = GetFirstCharIndexOfLine(iLineIndex, False)
            iStartOffset -= iLineStart
            iEndOffset -= iLineStart
        End If
        m_ErrorRngs(ifi).LineID = iLineIndex
        m_ErrorRngs(ifi).StartCharOffset = iStartOffset
        m_ErrorRngs(ifi).EndCharOffset = iEndOffset
    End Sub

    Public Sub ClearErrorRanges()
        m_ErrorRngs = Nothing
    End Sub

    Public Function GetCSVRowNames() As ListViewItem()
        If m_DocType <> DOC_TYPES.CSV Then Return Nothing
        Dim Parser As New CsvParser(CType(Me, RTB))
        Return Parser.GetRowNames()
    End Function

    Private Function GetPageTextRange(ByRef ChRg As CHARRANGE, ByRef LRg As LINERANGE) As Integer
        Dim ccp, iFirstVisible, iFirstAboveInvisible, iLastVisible As Integer
        Dim hdcScreen, hFont, hFontOld, dy As Integer
        Dim chHeight As Integer = 0
        Dim ClientRect As Rectangle = ClientRectangle

        hdcScreen = GetDC(Handle())

        hFont = Font.ToHfont().ToInt32()

        hFontOld = SelectObject(hdcScreen, hFont)

        chHeight = DrawText(hdcScreen, "A", 1, New Rectangle, DT_CALCRECT)

        hFont = SelectObject(hdcScreen, hFontOld)

        DeleteObject(hFont)

        ReleaseDC(Handle(), hdcScreen)

        iFirstVisible = SendMessage(Handle(), EM_GETFIRSTVISIBLELINE, 0, 0)
        ccp = SendMessage(Handle(), EM_LINEINDEX, iFirstVisible, 0)

        dy = ClientRect.Height
        Dim iLinesInClientRect As Integer = CInt(Math.Abs(Fix(-(dy / chHeight))))

        iFirstAboveInvisible = iFirstVisible + iLinesInClientRect
        iLastVisible = SendMessage(Handle(), EM_LINEINDEX, iFirstAboveInvisible, 0)

        Dim iLineCount As Integer = SendMessage(Handle(), EM_GETLINECOUNT, 0, 0)

        If iLastVisible = -1 OrElse iLineCount <= iFirstAboveInvisible Then
            iLastVisible = m_iTextLen - 1
        Else
            iLastVisible = iLastVisible + SendMessage(Handle(), EM_LINELENGTH, iLastVisible, 0) - 1
        End If

        ChRg.cpMin = ccp
        ChRg.cpMax = iLastVisible

        LRg.iFirst = iFirstVisible
        LRg.iLast = iFirstAboveInvisible
        Return iLastVisible - ccp + 1
    End Function
    Public Function GetCharBytes() As Integer

        If DesignMode Then Exit Function

        m_iTextLen = GetTextLen(GTL_DEFAULT)

        If m_iTextLen = 0 Then
            Return m_iTextLen
        End If

        Dim TextEx As New GETTEXTEX
        TextEx.cb = m_iTextLen
        TextEx.flags = GT_DEFAULT
        TextEx.codepage = CP_ACP

        ReDim m_CharBytes(TextEx.cb - 1)
        SendMessage(Handle(), EM_GETTEXTEX, TextEx, m_CharBytes)
        GetComments()
        Return m_iTextLen

    End Function

    Private Sub GetComments()
        Select Case m_DocType
            Case DOC_TYPES.SQF, DOC_TYPES.EXT, DOC_TYPES.SQM, DOC_TYPES.CPP
                GetCommentsML()
            Case DOC_TYPES.SQS
                GetCommentsSL()
            Case Else
                m_Comments = Nothing
        End Select
    End Sub

    Private Sub GetCommentsSL()
        If m_DocType <> DOC_TYPES.SQS Then Exit Sub
        If m_CharBytes Is Nothing Then Exit Sub

        Dim i, iNext As Integer
        Dim j As Integer = -1
        Dim iUBound As Integer = m_CharBytes.GetUpperBound(0)
        Const SLC As Byte = 13
        Dim ChCode As Byte
        m_Comments = Nothing

        For i = 0 To iUBound
            ChCode = m_CharBytes(i)

            If ChCode < 33 Then
            ElseIf ChCode = 59 Then
                iNext = System.Array.IndexOf(m_CharBytes, SLC, i)
                j += 1
                ReDim Preserve m_Comments(j)
                m_Comments(j).cpMin = i
                If iNext = -1 Then
                    m_Comments(j).cpMax = iUBound + 1
                    Exit For
                Else
                    m_Comments(j).cpMax = iNext
                    i = iNext
                End If


            Else
                iNext = System.Array.IndexOf(m_CharBytes, SLC, i)
                If iNext = -1 Then
                    Exit For
                Else
                    i = iNext
                End If
            End If
        Next
    End Sub

    Private Sub GetCommentsML()
        Select Case m_DocType
            Case DOC_TYPES.UNKNOWN, DOC_TYPES.SQS, DOC_TYPES.CSV, DOC_TYPES.HTM, _
                DOC_TYPES.TXT
                Exit Sub
        End Select
        If m_CharBytes Is Nothing Then Exit Sub

        Dim bInLComment As Boolean
        Dim bInMComment As Boolean
        Dim bInQuotes As Boolean
        Dim i As Integer
        Dim j As Integer = -1
        Dim iUBound As Integer = m_CharBytes.GetUpperBound(0)
        Dim ChCode As Byte

        m_Comments = Nothing

        For i = 0 To iUBound
            ChCode = m_CharBytes(i)
            If ChCode = 13 OrElse ChCode = 10 Then
                bInQuotes = False
                bInLComment = False
            ElseIf ChCode = 34 Then
                If bInLComment = False AndAlso bInMComment = False Then
                    bInQuotes = Not bInQuotes
                End If
            ElseIf ChCode = 47 Then
                If bInQuotes = False AndAlso _
                bInLComment = False AndAlso _
                bInMComment = False Then

                    If i = iUBound Then
                        Exit For
                    ElseIf m_CharBytes(i + 1) = 42 Then
                        j += 1
                        ReDim Preserve m_Comments(j)
                        m_Comments(j).cpMin = i
                        m_Comments(j).cpMax = iUBound
                        bInMComment = True
                        i += 1
                    ElseIf m_CharBytes(i + 1) = 47 Then
                        bInLComment = True
                    End If
                End If
            ElseIf ChCode = 42 Then
                If bInMComment Then
                    If i = iUBound Then
                        Exit For
                    ElseIf m_CharBytes(i + 1) = 47 Then
                        i += 1
                        m_Comments(j).cpMax = i
                        bInMComment = False
                    End If
                End If
            End If
        Next

    End Sub
    Private Sub FixLine(Optional ByVal iLineID As Integer = -1)
        If Not ((m_DocType = DOC_TYPES.SQS) Or _
           (m_DocType = DOC_TYPES.SQF) Or _
           (m_DocType = DOC_TYPES.SQM) Or _
           (m_DocType = DOC_TYPES.EXT) Or _
           (m_DocType = DOC_TYPES.CPP)) Or m_bDoNotEvents Then Exit Sub
        Dim hwnd As IntPtr = Handle()
        Dim Modified As Boolean
        Dim LineRg As New CHARRANGE
        Dim byBuf() As Byte
        Dim LineLen As Integer
        Dim hidden As CHARRANGE

        If iLineID = -1 Then
            iLineID = CInt(m_iEditedLine)
        End If

        LineRg.cpMin = SendMessage(hwnd, EM_LINEINDEX, CInt(iLineID), 0)
        LineLen = SendMessage(hwnd, EM_LINELENGTH, LineRg.cpMin, 0)

        If LineLen = 0 Then
            m_iEditedLine = -1
            GoTo exit_sub
        End If
        LineRg.cpMax = LineRg.cpMin + LineLen
        Dim ArrayLen As Integer = LineLen - 1
        ReDim byBuf(ArrayLen)

        System.Buffer.BlockCopy(m_CharBytes, LineRg.cpMin, byBuf, 0, LineLen)
        Dim Corrector As New CKeywordsCorrector(Me)
        If m_DocType = DOC_TYPES.SQS Then
            Modified = Corrector.DoCorrect(byBuf, False)
        Else
            Modified = Corrector.DoCorrect(byBuf, IsPosInComment(LineRg.cpMin))
        End If
        Corrector = Nothing
        m_iEditedLine = -1

        If Modified Then
            m_bDoNotEvents = True

            SendMessage(hwnd, EM_HIDESELECTION, 1, 0)
            SendMessage(hwnd, WM_KILLFOCUS, 0, 0) 'HIDE CARET                        

            SendMessage(hwnd, EM_EXGETSEL, 0, hidden)

            SendMessage(hwnd, EM_EXSETSEL, 0, LineRg)
            SendMessage(hwnd, EM_REPLACESEL, 1, Enc.GetChars(byBuf))
            SendMessage(hwnd, EM_EXSETSEL, 0, hidden)

            SendMessage(hwnd, WM_SETFOCUS, 0, 0) 'SHOW CARET

            SendMessage(hwnd, EM_HIDESELECTION, 0, 0)

            m_iTextLen = -1
            m_bDoNotEvents = False

            Focus()
        End If

exit_sub:

        Invalidate()
        Application.DoEvents()

        ClearErrorRanges()
        RaiseEvent CodeChanged()

        Invalidate()

    End Sub

    Private Function IsPosibleKwdByte(ByVal OneByte As Byte) As Boolean
        Select Case OneByte
            Case 35 'RESERVED FOR LABELS '#LBL'
                Return True
            Case 48 To 57 'NUMBERS
                Return True
            Case 65 To 90 'UPPER CASE CHARACTERS
                Return True
            Case 95, 97 To 122 'UNDERSCORE + LOWER CASE CHARACTERS
                Return True
            Case 128 To 161 'COUNTRY SPECIFIC SYMBOLS
                Return True
            Case 192 To 255 'COUNTRY SPECIFIC SYMBOLS
                Return True
        End Select
    End Function

    Private Function GetTextLen(Optional ByVal bUseCrLf As Boolean = False) As Integer
        Dim gtlx As GETTEXTLENGTHEX
        If bUseCrLf Then
            gtlx.flags = GTL_USECRLF
            gtlx.codePage = CType(Enc.WindowsCodePage, Short)
            Return CInt(SendMessage(Handle, EM_GETTEXTLENGTHEX, gtlx, 0) / 2)
        Else
            gtlx.flags = GTL_DEFAULT
            gtlx.codePage = CP_ACP
            Return SendMessage(Handle, EM_GETTEXTLENGTHEX, gtlx, 0)
        End If
    End Function

    Private Function EnumFontFamExProcCallback() As Integer

    End Function

    Private Sub OnDraw(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal ColorRngs() As COLOR_RANGE)
        Dim cr As COLOR_RANGE, RetVal, hdcScreen, hFont, hFontOld, hFontOld2 As Integer
        Dim hwnd As IntPtr = Handle()
        hdcScreen = GetDC(hwnd)
        hFont = Font.ToHfont().ToInt32()

        hFontOld = SelectObject(hdcScreen, hFont)

        Dim ifc As Integer = SetTextColor(hdcScreen, 0)
        SetBkMode(hdcScreen, TRANSPARENT)

        HideCaret(hwnd)

        Dim pt As POINTL, TextRect As RECT, sText As String

        For Each cr In ColorRngs
            If cr.ChRg.cpMax > cr.ChRg.cpMin Then
                RetVal = SendMessage(hwnd, EM_POSFROMCHAR, pt, cr.ChRg.cpMin)

                TextRect.left = pt.x
                TextRect.top = pt.y

                SetTextColor(hdcScreen, m_DocColors.GetColor(cr.Color, CSH_COLORS.COLOR_VALUE_TYPES.WIN32))

                sText = New String(cr.Chars)
                RetVal = TextOut(hdcScreen, TextRect.left, TextRect.top, sText, cr.Chars.GetLength(0))
            End If
        Next

        ShowCaret(hwnd)
        hFontOld2 = SelectObject(hdcScreen, hFontOld)
        DeleteObject(hFontOld2)

        SetTextColor(hdcScreen, ifc)

        ReleaseDC(hwnd, hdcScreen)

    End Sub

    Private Sub MarkOutErrors(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal PageLineRg As LINERANGE)
        Dim oldFont, iPen, ret As Integer, Er As ERROR_RANGE, iChHeigth As Integer
        Dim StartCharIndex As Integer
        Dim EndPoint1, EndPoint2 As PointF
        Dim ClipRect As Rectangle = e.ClipRectangle
        Dim hwnd As IntPtr = Handle()

        Dim ErrPen As System.Drawing.Pen

        Dim iDC As Integer = GetDC(hwnd)
        Dim iFont As Integer = SelectObject(iDC, Font.ToHfont.ToInt32)

        iChHeigth = DrawText(iDC, "A", 1, ClipRect, DT_CALCRECT)
        ErrPen = New Pen(m_DocColors.Incorrect, 1.55F)

        Dim ChHeight As Single = iChHeigth - Font.GetHeight()
        Dim Pt1, Pt2 As POINTL
        For Each Er In m_ErrorRngs

            If Er.LineID >= PageLineRg.iFirst AndAlso _
                    Er.LineID <= PageLineRg.iLast AndAlso _
                    Er.LineID <> m_iEditedLine Then

                StartCharIndex = SendMessage(hwnd, EM_LINEINDEX, Er.LineID, 0)
                SendMessage(hwnd, EM_POSFROMCHAR, Pt1, StartCharIndex + Er.StartCharOffset)
                EndPoint1.X = Pt1.x
                EndPoint1.Y = Pt1.y + iChHeigth - ChHeight

                If Er.EndCharOffset <= Er.StartCharOffset Then
                    Er.EndCharOffset = SendMessage(hwnd, EM_LINELENGTH, StartCharIndex, 0) - 1
                End If

                If Er.EndCharOffset > -1 Then
                    SendMessage(hwnd, EM_POSFROMCHAR, Pt2, StartCharIndex + Er.EndCharOffset)
                    EndPoint2.X = Pt2.x + ClipRect.Width
                    EndPoint2.Y = Pt2.y + iChHeigth - ChHeight
                    e.Graphics.DrawLine(ErrPen, EndPoint1, EndPoint2)
                End If
            End If

        Next

        ret = SelectObject(iDC, iFont)
        DeleteObject(ret)

        ReleaseDC(hwnd, iDC)

        ErrPen.Dispose()

    End Sub

    Private Sub EraseBorders(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim BckPen As New Pen(BackColor)

        With e.Graphics
            .DrawLine(BckPen, _
            e.ClipRectangle.Width - 1, _
            e.ClipRectangle.Y, _
            e.ClipRectangle.Width - 1, _
            e.ClipRectangle.Height)

            .DrawLine(BckPen, _
            e.ClipRectangle.X, _
            e.ClipRectangle.Y, _
            e.ClipRectangle.X, _
            e.ClipRectangle.Height)

        End With

        BckPen.Dispose()
        BckPen = Nothing
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        If DesignMode Then Exit Sub
        Modified = True

        If m_bDoNotEvents = False Then
            If m_InsertTabs Then
                Dim sTabs As String = vbTab
                sTabs = sTabs.PadRight(m_InsertTabs, vbTab)
                m_bDoNotEvents = True
                HideCaret(Handle)
                Application.DoEvents()
                SelectedText = sTabs

                ShowCaret(Handle)
                Application.DoEvents()
                m_bDoNotEvents = False
                m_InsertTabs = 0
            Else
                Application.DoEvents()
            End If

            Dim Word As String
            Select Case m_DocType
                Case DOC_TYPES.SQS, DOC_TYPES.SQF, DOC_TYPES.EXT, DOC_TYPES.SQM, _
                    DOC_TYPES.CPP
                    Dim ChRg As New CHARRANGE
                    Word = GetWordFromPos(ChRg)
                    If Not (Word Is Nothing) Then
                        RaiseEvent WordEncountered(Word, ChRg)
                    End If

            End Select

            m_iEditedLine = SendMessage(Handle(), EM_LINEFROMCHAR, -1, 0)
        End If
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnSelectionChanged(ByVal e As System.EventArgs)
        If DesignMode Or m_bDoNotEvents Then Exit Sub
        Application.DoEvents()
        Dim sel As New CHARRANGE
        SendMessage(Handle(), EM_EXGETSEL, 0, sel)

        If sel.cpMin = sel.cpMax AndAlso m_iEditedLine <> -1 Then
            Dim CurrentLine As Integer = SendMessage(Handle(), EM_LINEFROMCHAR, -1, 0)
            If m_iEditedLine <> CurrentLine Then
                Select Case m_DocType
                    Case DOC_TYPES.SQS, DOC_TYPES.SQF, DOC_TYPES.EXT, DOC_TYPES.SQM, _
                        DOC_TYPES.CPP
                        Me.ClearErrorRanges()
                        FixLine()
                    Case DOC_TYPES.CSV
                        RaiseEvent CodeChanged()
                        m_iEditedLine = -1
                End Select
            End If
        End If

        MyBase.OnSelectionChanged(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control Then
            If Not e.Alt Then
                Select Case e.KeyCode
                    Case Keys.C
                        Copy()
                        e.Handled = True
                    Case Keys.V
                        Dim hString As String = UndoActionName
                        Paste()
                        e.Handled = True
                    Case Keys.Z
                        Undo()

                        e.Handled = True
                End Select
            End If
        Else
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Space
                    SendMessage(Handle(), EM_STOPGROUPTYPING, 0, 0)


                    If e.KeyCode = Keys.Enter AndAlso Not m_QKMInView Then
                        m_InsertTabs = 0
                        Dim iLineStart As Integer = GetFirstCharIndexOfLine()
                        Dim i As Integer
                        For i = iLineStart To m_iTextLen - 1
                            If m_CharBytes(i) <> 9 Then
                                m_InsertTabs = i - iLineStart
                                MyBase.OnKeyDown(e)
                                Application.DoEvents()

                                Exit Sub
                            End If
                        Next
                    End If

                Case Keys.Home
                    Dim Position, iLineIndex, j As Integer
                    iLineIndex = GetFirstCharIndexOfLine()
                    For j = iLineIndex To m_iTextLen - 1
                        If Not m_CharBytes(j) = 9 And Not m_CharBytes(j) = 32 Then

                            Position = SelectionStart
                            If Position = j Then
                                Exit For
                            ElseIf e.Shift Then
                                Dim chr As CHARRANGE
                                chr.cpMin = Position
                                chr.cpMax = j
                                SendMessage(Handle, EM_EXSETSEL, 0, chr)
                            Else
                                Dim chr As CHARRANGE
                                chr.cpMin = j
                                chr.cpMax = j
                                SendMessage(Handle, EM_EXSETSEL, 0, chr)
                            End If
                            e.Handled = True
                            Exit Sub
                        End If
                    Next

            End Select
        End If

        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Msg As Integer = Asc(e.KeyChar)
        ' Enter picks from the keyword menu: its character makes no new line.
        If Msg = 13 AndAlso m_QKMInView Then e.Handled = True

        If Msg >= 40 AndAlso Msg <= 47 OrElse _
            Msg >= 58 AndAlso Msg <= 62 OrElse _
            Msg >= 91 AndAlso Msg <= 93 OrElse _
            Msg = 123 OrElse Msg = 125 Then
            SendMessage(Handle, EM_STOPGROUPTYPING, 0, 0)
        End If


        MyBase.OnKeyPress(e)

    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)
        ' Mono's RichTextBox sets ForeColor in its constructor, before m_DocColors exists; New sets it again.
        If Not m_DocColors Is Nothing Then m_DocColors.Text = ForeColor
        MyBase.OnForeColorChanged(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            Dim pt As POINTL
            pt.x = e.X
            pt.y = e.Y

            SelectionStart = SendMessage(Handle, EM_CHARFROMPOS, 0, pt)

        End If

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        ' The Font setter asks for the window before its parent has one. .NET moves such a window into
        ' the parent later; Mono leaves it in a hidden foster window, so there it is made again when shown.
        m_bMadeBeforeParent = Type.GetType("Mono.Runtime") IsNot Nothing AndAlso (Parent Is Nothing OrElse Not Parent.IsHandleCreated)
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        If m_bMadeBeforeParent AndAlso Visible AndAlso Parent.IsHandleCreated Then RecreateHandle()
    End Sub

    Protected Overrides Sub OnModifiedChanged(ByVal e As System.EventArgs)
        MyBase.OnModifiedChanged(e)
    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
        Dim ChRg As New CHARRANGE
        Dim Word As String = GetWordFromPos(ChRg)
        If Not Word Is Nothing AndAlso Word.Length > 0 Then
            ChRg.cpMax += 1
            SendMessage(Handle, EM_EXSETSEL, 0, ChRg)
        End If
        MyBase.OnDoubleClick(e)
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If Not m_QKMInView Then Return MyBase.IsInputKey(keyData)
        If keyData = Keys.Tab Then
            Dim kEA As New System.Windows.Forms.KeyEventArgs(Keys.Insert)
            OnKeyDown(kEA)
            Return False
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        If DesignMode Or _
            Not ((m_DocType = DOC_TYPES.CSV) Or _
           (m_DocType = DOC_TYPES.SQS) Or _
           (m_DocType = DOC_TYPES.SQF) Or _
           (m_DocType = DOC_TYPES.SQM) Or _
           (m_DocType = DOC_TYPES.EXT) Or _
           (m_DocType = DOC_TYPES.CPP)) Then
            MyBase.WndProc(m)
            Exit Sub
        End If

        On Error Resume Next

        Select Case (m.Msg)
            Case WM_PAINT
                Dim gr As Graphics = CreateGraphics()
                Dim evt As New System.Windows.Forms.PaintEventArgs(gr, ClientRectangle)
                Dim iTemp As Integer = GetTextLen()


                If m_iTextLen <> iTemp Then
                    GetCharBytes()
                End If

                If m_iTextLen = 0 Then
                    EraseBorders(evt)
                    gr.Dispose()
                    MyBase.WndProc(m)
                    Return
                End If

                Dim Rg As CHARRANGE, LineRg As LINERANGE, TextLen As Integer
                TextLen = GetPageTextRange(Rg, LineRg)
                Dim ColorRngsCollector As CColorRangesCollectorBase
                If m_DocType = DOC_TYPES.CSV Then
                    ColorRngsCollector = New CColorRangesCollectorCSV(CType(Me, RTB))
                Else
                    ColorRngsCollector = New CColorRangesCollector(CType(Me, RTB))
                End If
                Dim ColorRngs() As COLOR_RANGE
                ColorRngsCollector.GetRanges(Rg.cpMin, Rg.cpMax, ColorRngs, False)

                EraseBorders(evt)

                MyBase.WndProc(m)

                If Not ColorRngs Is Nothing Then
                    OnDraw(evt, ColorRngs)
                End If

                If Not m_ErrorRngs Is Nothing Then


                    MarkOutErrors(evt, LineRg)

                End If

                If HideSelection Then
                    Dim hwndFocused As IntPtr = GetFocus()

                    If Not hwndFocused.Equals(Handle) Then GoTo no_selection
                End If
                Dim RgSel As New CHARRANGE
                SendMessage(Handle(), EM_EXGETSEL, 0, RgSel)

                If RgSel.cpMin <> RgSel.cpMax Then
                    If RgSel.cpMin < Rg.cpMin Then
                        RgSel.cpMin = Rg.cpMin
                    End If
                    If RgSel.cpMax > Rg.cpMax + 1 Then
                        RgSel.cpMax = Rg.cpMax + 1
                    End If
                    ColorRngsCollector.GetRanges(RgSel.cpMin, RgSel.cpMax, ColorRngs, True)
                    If Not ColorRngs Is Nothing Then OnDraw(evt, ColorRngs)
                End If
no_selection:

                gr.Dispose()
                ColorRngsCollector = Nothing
                Return
            Case WM_LBUTTONDBLCLK
                MyBase.WndProc(m)
                Dim eArgs As New System.EventArgs
                OnDoubleClick(eArgs)
                Return
            Case WM_ERASEBKGND

                Dim gr As Graphics = CreateGraphics()
                Dim evt As New System.Windows.Forms.PaintEventArgs(gr, ClientRectangle)

                EraseBorders(evt)

                gr.Dispose()

            Case EM_REPLACESEL, EM_SETTEXTEX
                m_iTextLen = -1

        End Select

        MyBase.WndProc(m)
    End Sub
End Class
