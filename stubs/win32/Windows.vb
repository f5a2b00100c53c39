' Stand-in for Windows: what the project's Declare statements ask of user32, gdi32, kernel32,
' shell32 and hhctrl.ocx, done on Mono's managed controls. win32.c forwards each call here with its
' arguments at the widths the Declares give: a 32-bit value that came in a pointer-wide slot is read
' back with I32. Text goes in and out as ANSI (Encoding.Default) bytes, paragraphs ending in CR as in
' a rich edit control. Device contexts and fonts are small handles into Objects.
Imports System.Reflection

Public Class Windows

    Private Class DC
        Public Window As Control
        Public G As Graphics
        Public Font As Integer
        Public Color As Integer
        Public Mode As Integer = 2 'OPAQUE
    End Class

    Private Shared Objects As New Dictionary(Of Integer, Object)
    Private Shared LastHandle As Integer
    Private Shared StockFont As Integer
    Private Shared Locked As Control
    Private Shared HelpWindows As New List(Of Form)
    Private Shared Enc As System.Text.Encoding = System.Text.Encoding.Default

    Private Declare Function Win32CallEnumProc Lib "user32.dll" (ByVal proc As IntPtr, ByVal lpelfe As IntPtr, ByVal lpntme As IntPtr, ByVal FontType As Integer, ByVal lParam As IntPtr) As Integer
    Private Declare Function FcPatternCreate Lib "libfontconfig.so.1" () As IntPtr
    Private Declare Function FcObjectSetCreate Lib "libfontconfig.so.1" () As IntPtr
    Private Declare Function FcObjectSetAdd Lib "libfontconfig.so.1" (ByVal os As IntPtr, ByVal name As String) As Integer
    Private Declare Function FcFontList Lib "libfontconfig.so.1" (ByVal config As IntPtr, ByVal p As IntPtr, ByVal os As IntPtr) As IntPtr
    Private Declare Function FcFontSetDestroy Lib "libfontconfig.so.1" (ByVal fs As IntPtr) As Integer
    Private Declare Function FcPatternGetString Lib "libfontconfig.so.1" (ByVal p As IntPtr, ByVal obj As String, ByVal n As Integer, ByRef s As IntPtr) As Integer
    Private Declare Function FcPatternGetInteger Lib "libfontconfig.so.1" (ByVal p As IntPtr, ByVal obj As String, ByVal n As Integer, ByRef i As Integer) As Integer
    Private Declare Function FcPatternGetCharSet Lib "libfontconfig.so.1" (ByVal p As IntPtr, ByVal obj As String, ByVal n As Integer, ByRef cs As IntPtr) As Integer
    Private Declare Function FcCharSetHasChar Lib "libfontconfig.so.1" (ByVal cs As IntPtr, ByVal ch As Integer) As Integer

    Private Shared Function I32(ByVal v As IntPtr) As Integer
        Return CInt((v.ToInt64() << 32) >> 32)
    End Function

    ''' <summary>A member of Mono's own that Windows Forms keeps internal (target: an object, or a Type for a shared one).</summary>
    Private Shared Function Internal(ByVal target As Object, ByVal name As String, ByVal flags As BindingFlags, ParamArray args() As Object) As Object
        Dim t As Type = TryCast(target, Type)
        If t Is Nothing Then t = target.GetType() Else target = Nothing
        Return t.InvokeMember(name, flags Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static, Nothing, target, args)
    End Function

    Private Shared Function XplatUI(ByVal name As String, ParamArray args() As Object) As Object
        Return Internal(GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI"), name, BindingFlags.InvokeMethod, args)
    End Function

    Private Shared Function AddObject(ByVal o As Object, Optional ByVal handle As Integer = 0) As Integer
        If handle = 0 Then LastHandle += 1 : handle = LastHandle
        Objects(handle) = o
        Return handle
    End Function

    ''' <summary>The box's text as ANSI bytes, paragraphs ending in CR, or CR LF (one, where a line was given CR LF).</summary>
    Private Shared Function AnsiText(ByVal box As TextBoxBase, ByVal bCrLf As Boolean) As Byte()
        Return Enc.GetBytes(box.Text.Replace(vbLf, If(bCrLf, vbCrLf, vbCr)).Replace(vbCr & vbCrLf, vbCrLf))
    End Function

    Private Shared Function FromAnsi(ByVal p As IntPtr) As String
        Return Marshal.PtrToStringAnsi(p).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
    End Function

#Region "user32"

    ''' <summary>
    ''' Delivers the message to the window procedure of the control (so that a WndProc override sees
    ''' it, and Mono's control does what it does with focus and keys), then does what Windows' own
    ''' rich edit or tree view does with it. A window of another process is not reached.
    ''' </summary>
    Public Shared Function SendMessageA(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        Dim c As Control = Control.FromHandle(hWnd)
        If c Is Nothing Then Return IntPtr.Zero
        Dim args() As Object = {Message.Create(hWnd, msg, New IntPtr(I32(wParam)), New IntPtr(I32(lParam)))}
        GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, args)
        Dim box As TextBoxBase = TryCast(c, TextBoxBase), w As Integer = I32(wParam), l As Integer = I32(lParam)
        Dim n As Integer
        Select Case msg
            Case 1076 'EM_EXGETSEL
                Marshal.WriteInt32(lParam, box.SelectionStart)
                Marshal.WriteInt32(lParam, 4, box.SelectionStart + box.SelectedText.Length)
            Case 1079 'EM_EXSETSEL: cpMax -1 selects to the end
                Dim a As Integer = Marshal.ReadInt32(lParam), b As Integer = Marshal.ReadInt32(lParam, 4)
                If b < 0 OrElse b > box.TextLength Then b = box.TextLength
                box.Select(Math.Min(a, b), Math.Abs(b - a))
                Return New IntPtr(b)
            Case 1118 'EM_GETTEXTEX: at most cb bytes, CR LF with GT_USECRLF
                Dim t() As Byte = AnsiText(box, (Marshal.ReadInt32(wParam, 4) And 1) = 1)
                n = Math.Min(t.Length, Marshal.ReadInt32(wParam))
                Marshal.Copy(t, 0, lParam, n)
                If n < Marshal.ReadInt32(wParam) Then Marshal.WriteByte(lParam, n, 0) 'no byte past the cb-byte buffer
                Return New IntPtr(n)
            Case 1119 'EM_GETTEXTLENGTHEX
                ' The control's text is Unicode: asked in a code page other than CP_ACP without
                ' GTL_NUMCHARS, it answers in bytes of that text, two a character.
                Dim flags As Integer = Marshal.ReadInt32(wParam), cp As Integer = Marshal.ReadInt16(wParam, 4) And &HFFFF
                n = AnsiText(box, (flags And 1) = 1).Length
                If cp <> 0 AndAlso (flags And 8) = 0 Then n *= 2
                Return New IntPtr(n)
            Case 1121 'EM_SETTEXTEX: ST_SELECTION replaces the selection, else the whole text
                Dim flags As Integer = Marshal.ReadInt32(wParam)
                If (flags And 2) = 2 Then ReplaceSel(box, FromAnsi(lParam)) Else box.Text = FromAnsi(lParam)
                If (flags And 1) = 0 Then box.ClearUndo()
                Return New IntPtr(1)
            Case 194 'EM_REPLACESEL: wParam 0 cannot be undone
                ReplaceSel(box, FromAnsi(lParam))
                If w = 0 Then box.ClearUndo()
            Case 1087 'EM_HIDESELECTION
                Internal(box, "ShowSelection", BindingFlags.SetProperty, w = 0)
            Case 1112 'EM_STOPGROUPTYPING: typing after this is a new undo step
                Dim undo As Object = UndoOf(box)
                If Internal(undo, "UndoActionName", BindingFlags.GetProperty) = "Typing" Then
                    Internal(undo, "BeginUserAction", BindingFlags.InvokeMethod, "Unknown")
                    Internal(undo, "EndUserAction", BindingFlags.InvokeMethod)
                End If
            Case 1113 'EM_SETTEXTMODE: only while the control is empty
                Return New IntPtr(If(box.TextLength = 0, 0, &H80070057))
            Case 186 'EM_GETLINECOUNT
                Return New IntPtr(box.GetLineFromCharIndex(box.TextLength) + 1)
            Case 201 'EM_LINEFROMCHAR: -1 is the line of the selection
                Return New IntPtr(box.GetLineFromCharIndex(If(w = -1, box.SelectionStart, w)))
            Case 187 'EM_LINEINDEX: -1 is the caret's line; -1 past the last line
                Return New IntPtr(box.GetFirstCharIndexFromLine(If(w = -1, box.GetLineFromCharIndex(box.SelectionStart), w)))
            Case 193 'EM_LINELENGTH of the line holding that character
                Dim line As Integer = box.GetLineFromCharIndex(w), nxt As Integer = box.GetFirstCharIndexFromLine(line + 1)
                Return New IntPtr(If(nxt < 0, box.TextLength, nxt - 1) - box.GetFirstCharIndexFromLine(line))
            Case &HCE 'EM_GETFIRSTVISIBLELINE
                Return New IntPtr(box.GetLineFromCharIndex(box.GetCharIndexFromPosition(New Point(1, 1))))
            Case 1062 'EM_POSFROMCHAR: wParam takes the point
                Dim p As Point = box.GetPositionFromCharIndex(l)
                Marshal.WriteInt32(wParam, p.X)
                Marshal.WriteInt32(wParam, 4, p.Y)
            Case 215 'EM_CHARFROMPOS: lParam holds the point
                Return New IntPtr(box.GetCharIndexFromPosition(New Point(Marshal.ReadInt32(lParam), Marshal.ReadInt32(lParam, 4))))
            Case 1082, 1092 'EM_GETCHARFORMAT, EM_SETCHARFORMAT (CHARFORMAT2A) of the selection or the control
                Return New IntPtr(CharFormat(CType(c, RichTextBox), msg = 1092, w = 1, lParam))
            Case 4363 'TVM_SELECTITEM: TVGN_FIRSTVISIBLE scrolls the item to the top, TVGN_CARET selects it
                Dim node As TreeNode = FindNode(CType(c, TreeView).Nodes, lParam)
                If node Is Nothing Then Return IntPtr.Zero
                If w = 5 Then CType(c, TreeView).TopNode = node Else If w = 9 Then CType(c, TreeView).SelectedNode = node
                Return New IntPtr(1)
            Case Else
                Return CType(args(0), Message).Result
        End Select
        Return IntPtr.Zero
    End Function

    Private Shared Function UndoOf(ByVal box As TextBoxBase) As Object
        Return Internal(Internal(box, "Document", BindingFlags.GetProperty), "undo", BindingFlags.GetField)
    End Function

    ''' <summary>Replaces the selection as one undo step, which a rich edit control names Unknown.</summary>
    Private Shared Sub ReplaceSel(ByVal box As TextBoxBase, ByVal text As String)
        Internal(UndoOf(box), "BeginUserAction", BindingFlags.InvokeMethod, "Unknown")
        box.SelectedText = text
        Internal(UndoOf(box), "EndUserAction", BindingFlags.InvokeMethod)
    End Sub

    Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal handle As IntPtr) As TreeNode
        For Each node As TreeNode In nodes
            If node.Handle = handle Then Return node
            Dim found As TreeNode = FindNode(node.Nodes, handle)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>CFM_ masks and CFE_ effects: bold 1, italic 2, underline 4, strikeout 8, colour (CFE_AUTOCOLOR), face, size in twips.</summary>
    Private Shared Function CharFormat(ByVal box As RichTextBox, ByVal bSet As Boolean, ByVal bSelection As Boolean, ByVal cf As IntPtr) As Integer
        Const CFM_COLOR As Integer = &H40000000, CFM_FACE As Integer = &H20000000, CFM_SIZE As Integer = &H80000000
        Dim f As Font = If(bSelection AndAlso box.SelectionFont IsNot Nothing, box.SelectionFont, box.Font)
        Dim col As Color = If(bSelection, box.SelectionColor, box.ForeColor)
        Dim effects As Integer = f.Style And 15
        If Not bSet Then
            Marshal.WriteInt32(cf, 4, 15 Or CFM_COLOR Or CFM_FACE Or CFM_SIZE)
            Marshal.WriteInt32(cf, 8, effects Or If(col = SystemColors.WindowText, CFM_COLOR, 0))
            Marshal.WriteInt32(cf, 12, CInt(f.SizeInPoints * 20))
            Marshal.WriteInt32(cf, 20, ColorTranslator.ToWin32(col))
            Marshal.WriteByte(cf, 24, f.GdiCharSet)
            Dim face() As Byte = Enc.GetBytes(f.Name & vbNullChar)
            Marshal.Copy(face, 0, cf + 26, Math.Min(face.Length, 32))
            Marshal.WriteInt16(cf, 58, CShort(If(f.Bold, 700, 400)))
            Return 15 Or CFM_COLOR Or CFM_FACE Or CFM_SIZE
        End If
        Dim mask As Integer = Marshal.ReadInt32(cf, 4), bits As Integer = Marshal.ReadInt32(cf, 8)
        effects = (effects And Not (mask And 15)) Or (bits And mask And 15)
        Dim face2 As String = If((mask And CFM_FACE) <> 0, Marshal.PtrToStringAnsi(cf + 26), f.Name)
        Dim size As Single = If((mask And CFM_SIZE) <> 0, Marshal.ReadInt32(cf, 12) / 20.0F, f.SizeInPoints)
        If (mask And CFM_COLOR) <> 0 Then col = If((bits And CFM_COLOR) <> 0, SystemColors.WindowText, ColorTranslator.FromWin32(Marshal.ReadInt32(cf, 20)))
        If bSelection Then
            box.SelectionFont = New Font(face2, size, CType(effects, FontStyle))
            box.SelectionColor = col
        Else
            If face2 <> f.Name OrElse size <> f.SizeInPoints OrElse effects <> (f.Style And 15) Then box.Font = New Font(face2, size, CType(effects, FontStyle))
            box.ForeColor = col
        End If
        Return 1
    End Function

    Public Shared Function GetFocus() As IntPtr
        Return CType(XplatUI("GetFocus"), IntPtr)
    End Function

    Public Shared Function HideCaret(ByVal hWnd As IntPtr) As Long
        XplatUI("CaretVisible", hWnd, False)
        Return 1
    End Function

    Public Shared Function ShowCaret(ByVal hWnd As IntPtr) As Long
        XplatUI("CaretVisible", hWnd, True)
        Return 1
    End Function

    Public Shared Function GetDesktopWindow() As IntPtr
        Return CType(Internal(GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11"), "RootWindow", BindingFlags.GetField), IntPtr)
    End Function

    ''' <summary>A device context over the window's client area (the screen for the desktop window), with the stock GUI font selected.</summary>
    Public Shared Function GetDC(ByVal hWnd As IntPtr) As Long
        Dim dc As New DC
        dc.Window = Control.FromHandle(New IntPtr(I32(hWnd)))
        dc.G = If(dc.Window Is Nothing, Graphics.FromHwnd(IntPtr.Zero), dc.Window.CreateGraphics())
        If StockFont = 0 Then StockFont = AddObject(SystemFonts.DefaultFont)
        dc.Font = StockFont
        Return AddObject(dc)
    End Function

    Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hdc As Integer) As Long
        If Not Objects.ContainsKey(hdc) Then Return 0
        CType(Objects(hdc), DC).G.Dispose()
        Objects.Remove(hdc)
        Return 1
    End Function

    ''' <summary>DT_CALCRECT (&amp;H400) measures the text into the rectangle instead of drawing it. Returns the text's height.</summary>
    Public Shared Function DrawTextA(ByVal hdc As Integer, ByVal lpStr As IntPtr, ByVal nCount As Integer, ByVal lpRect As IntPtr, ByVal wFormat As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC), s As String = Marshal.PtrToStringAnsi(lpStr, nCount)
        Dim r As New Rectangle(Marshal.ReadInt32(lpRect), Marshal.ReadInt32(lpRect, 4), 0, 0)
        Dim size As Size = TextRenderer.MeasureText(dc.G, s, SelectedFont(dc), Size.Empty, TextFormatFlags.NoPadding)
        If (wFormat And &H400) <> 0 Then
            Marshal.WriteInt32(lpRect, 8, r.X + size.Width)
            Marshal.WriteInt32(lpRect, 12, r.Y + size.Height)
        Else
            r.Width = Marshal.ReadInt32(lpRect, 8) - r.X : r.Height = Marshal.ReadInt32(lpRect, 12) - r.Y
            TextRenderer.DrawText(dc.G, s, SelectedFont(dc), r, ColorTranslator.FromWin32(dc.Color), TextFormatFlags.NoPadding)
        End If
        Return size.Height
    End Function

    Public Shared Function AllowSetForegroundWindow(ByVal dwProcessId As Integer) As Long
        Return 1 'X has no foreground lock to lift
    End Function

    Public Shared Function IsWindow(ByVal hWnd As IntPtr) As Long
        Return If(Control.FromHandle(hWnd) IsNot Nothing OrElse hWnd = GetDesktopWindow(), 1, 0)
    End Function

    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Long
        If Control.FromHandle(hWnd) Is Nothing Then Return 0
        XplatUI("Activate", hWnd)
        Return 1
    End Function

    ''' <summary>SW_HIDE (0) hides; the other commands show, SW_SHOWNA (8) and SW_SHOWNOACTIVATE (4) leaving the active form active. Returns whether it was visible.</summary>
    Public Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Long
        Dim c As Control = Control.FromHandle(hWnd), active As Form = Form.ActiveForm
        If c Is Nothing Then Return 0
        Dim was As Boolean = c.Visible
        c.Visible = nCmdShow <> 0
        If (nCmdShow = 8 OrElse nCmdShow = 4) AndAlso active IsNot Nothing AndAlso active IsNot c Then active.Activate()
        Return If(was, 1, 0)
    End Function

    ''' <summary>One window at a time stops drawing (a list's BeginUpdate, a text box's suspended updates); 0 unlocks and redraws it.</summary>
    Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Long
        Dim c As Control = If(hWndLock = IntPtr.Zero, Locked, Control.FromHandle(hWndLock))
        If c Is Nothing OrElse (hWndLock <> IntPtr.Zero AndAlso Locked IsNot Nothing) Then Return 0
        Dim bLock As Boolean = hWndLock <> IntPtr.Zero
        If TypeOf c Is TextBoxBase Then
            Dim doc As Object = Internal(c, "Document", BindingFlags.GetProperty)
            If bLock Then Internal(doc, "SuspendUpdate", BindingFlags.InvokeMethod) Else Internal(doc, "ResumeUpdate", BindingFlags.InvokeMethod, True)
        ElseIf c.GetType().GetMethod("BeginUpdate") IsNot Nothing Then
            CallByName(c, If(bLock, "BeginUpdate", "EndUpdate"), CallType.Method)
        End If
        Locked = If(bLock, c, Nothing)
        If Not bLock Then c.Invalidate(True)
        Return 1
    End Function

    ''' <summary>The window class: the name under which Mono's driver created the window.</summary>
    Public Shared Function GetClassNameA(ByVal hWnd As IntPtr, ByVal lpClassName As IntPtr, ByVal nMaxCount As Integer) As Long
        Dim c As Control = Control.FromHandle(hWnd)
        If c Is Nothing OrElse nMaxCount < 1 Then Return 0
        Dim name() As Byte = Enc.GetBytes(CType(Internal(c, "CreateParams", BindingFlags.GetProperty), CreateParams).ClassName)
        Dim n As Integer = Math.Min(name.Length, nMaxCount - 1)
        Marshal.Copy(name, 0, lpClassName, n)
        Marshal.WriteByte(lpClassName, n, 0)
        Return n
    End Function

#End Region

#Region "gdi32, kernel32"

    Private Shared Function SelectedFont(ByVal dc As DC) As Font
        Return CType(Objects(dc.Font), Font)
    End Function

    ''' <summary>
    ''' Selects a font into the device context and returns the one it held. Besides this stand-in's
    ''' own handles, a window's font as Font.ToHfont gives it (cut to 32 bits) is known.
    ''' </summary>
    Public Shared Function SelectObject(ByVal hdc As Integer, ByVal hObject As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC)
        If Not Objects.ContainsKey(hObject) Then
            If dc.Window Is Nothing OrElse dc.Window.Font.ToHfont().ToInt32() <> hObject Then Return 0
            AddObject(dc.Window.Font, hObject)
        End If
        Dim old As Integer = dc.Font
        dc.Font = hObject
        Return old
    End Function

    Public Shared Function DeleteObject(ByVal hObject As Integer) As Long
        Return If(hObject = StockFont OrElse Objects.Remove(hObject), 1, 0)
    End Function

    Public Shared Function SetBkMode(ByVal hdc As Integer, ByVal mode As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC), old As Integer = dc.Mode
        dc.Mode = mode
        Return old
    End Function

    Public Shared Function SetTextColor(ByVal hdc As Integer, ByVal color As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC), old As Integer = dc.Color
        dc.Color = color
        Return old
    End Function

    ''' <summary>
    ''' Draws the text with the selected font and colour, its top left at x, y, the way Mono's text
    ''' boxes draw theirs (typographic DrawString); OPAQUE mode fills behind it in white. Mono hands the
    ''' text over in UTF-8, so c (ANSI bytes, one a character) counts characters.
    ''' </summary>
    Public Shared Function TextOutA(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal lpString As IntPtr, ByVal c As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC), s As String = Marshal.PtrToStringAnsi(lpString)
        s = s.Substring(0, Math.Min(c, s.Length))
        If dc.Mode = 2 Then dc.G.FillRectangle(Brushes.White, New RectangleF(New PointF(x, y), dc.G.MeasureString(s, SelectedFont(dc), New PointF(x, y), StringFormat.GenericTypographic)))
        Using b As New SolidBrush(ColorTranslator.FromWin32(dc.Color))
            dc.G.DrawString(s, SelectedFont(dc), b, x, y, StringFormat.GenericTypographic)
        End Using
        dc.G.Flush()
        Return 1
    End Function

    ''' <summary>LOGPIXELSX (88) and LOGPIXELSY (90).</summary>
    Public Shared Function GetDeviceCaps(ByVal hdc As Integer, ByVal index As Integer) As Long
        Dim dc As DC = CType(Objects(hdc), DC)
        Return If(index = 88, CInt(dc.G.DpiX), If(index = 90, CInt(dc.G.DpiY), 0))
    End Function

    ''' <summary>A font from a LOGFONTA: height (negative: of the characters, in pixels), weight, italic, underline, strikeout, face.</summary>
    Public Shared Function CreateFontIndirectA(ByVal lf As IntPtr) As Long
        Dim height As Integer = Math.Abs(Marshal.ReadInt32(lf)), style As FontStyle = If(Marshal.ReadInt32(lf, 16) >= 600, FontStyle.Bold, 0)
        If Marshal.ReadByte(lf, 20) <> 0 Then style = style Or FontStyle.Italic
        If Marshal.ReadByte(lf, 21) <> 0 Then style = style Or FontStyle.Underline
        If Marshal.ReadByte(lf, 22) <> 0 Then style = style Or FontStyle.Strikeout
        Return AddObject(New Font(Marshal.PtrToStringAnsi(lf + 28), If(height = 0, 13, height), style, GraphicsUnit.Pixel))
    End Function

    ''' <summary>
    ''' Calls the callback once for each installed font family (fontconfig's list) that has the
    ''' character set asked for (DEFAULT_CHARSET: any), with its ENUMLOGFONTEXA and ENUMTEXTMETRICA:
    ''' face and full name, pitch, and in fsCsb the ANSI code pages whose letters the font has.
    ''' </summary>
    Public Shared Function EnumFontFamiliesExA(ByVal hdc As Integer, ByVal lpLogfont As IntPtr, ByVal lpProc As IntPtr, ByVal lParam As IntPtr, ByVal dwFlags As Integer) As Long
        Dim charsets() As Integer = {0, 238, 204, 161, 162, 177, 178, 186, 163}
        Dim letters() As Integer = {&HDF, &H151, &H416, &H3A9, &H11F, &H5D0, &H639, &H173, &H1B0}
        Dim want As Integer = Marshal.ReadByte(lpLogfont, 23), face As String = Marshal.PtrToStringAnsi(lpLogfont + 28)
        Dim families As New SortedDictionary(Of String, Integer()) 'name: {fsCsb, fixed}
        Dim os As IntPtr = FcObjectSetCreate()
        FcObjectSetAdd(os, "family") : FcObjectSetAdd(os, "spacing") : FcObjectSetAdd(os, "charset")
        Dim fs As IntPtr = FcFontList(IntPtr.Zero, FcPatternCreate(), os)
        For i As Integer = 0 To Marshal.ReadInt32(fs) - 1
            Dim p As IntPtr = Marshal.ReadIntPtr(Marshal.ReadIntPtr(fs, 8), i * IntPtr.Size), s As IntPtr, spacing As Integer, cs As IntPtr
            If FcPatternGetString(p, "family", 0, s) <> 0 Then Continue For
            Dim name As String = Marshal.PtrToStringAnsi(s)
            If Not families.ContainsKey(name) Then families(name) = New Integer() {0, 1}
            If FcPatternGetInteger(p, "spacing", 0, spacing) <> 0 OrElse spacing < 100 Then families(name)(1) = 0
            If FcPatternGetCharSet(p, "charset", 0, cs) = 0 Then
                For b As Integer = 0 To 8
                    If FcCharSetHasChar(cs, letters(b)) <> 0 Then families(name)(0) = families(name)(0) Or (1 << b)
                Next
            End If
        Next
        FcFontSetDestroy(fs)
        Dim elf As IntPtr = Marshal.AllocHGlobal(188), tm As IntPtr = Marshal.AllocHGlobal(488), ret As Integer = 1
        Try
            For Each family As KeyValuePair(Of String, Integer()) In families
                Dim csb As Integer = family.Value(0), bit As Integer = Array.IndexOf(charsets, want)
                If face <> "" AndAlso face <> family.Key Then Continue For
                If want <> 1 AndAlso (bit < 0 OrElse (csb And (1 << bit)) = 0) Then Continue For
                If want = 1 Then bit = 0 : Do While bit < 8 AndAlso (csb And (1 << bit)) = 0 : bit += 1 : Loop
                Dim zero(487) As Byte
                Marshal.Copy(zero, 0, elf, 188) : Marshal.Copy(zero, 0, tm, 488)
                Dim name() As Byte = Enc.GetBytes(family.Key)
                Marshal.WriteInt32(elf, -13) : Marshal.WriteInt32(elf, 16, 400) 'lfHeight, lfWeight
                Marshal.WriteByte(elf, 23, CByte(charsets(bit)))
                Marshal.WriteByte(elf, 27, CByte(If(family.Value(1) = 1, 1 Or &H30, 2))) 'FIXED_PITCH|FF_MODERN, VARIABLE_PITCH
                Marshal.Copy(name, 0, elf + 28, Math.Min(name.Length, 31))
                Marshal.Copy(name, 0, elf + 60, Math.Min(name.Length, 63)) 'elfFullName
                Marshal.WriteInt32(tm, 0, 16) : Marshal.WriteInt32(tm, 28, 400) 'tmHeight, tmWeight
                Marshal.WriteByte(tm, 51, CByte(If(family.Value(1) = 1, 1 Or &H30, 2)))
                Marshal.WriteByte(tm, 52, CByte(charsets(bit)))
                Marshal.WriteInt32(tm, 88, csb) 'ntmFontSig.fsCsb(0)
                ret = Win32CallEnumProc(lpProc, elf, tm, 4, lParam) 'TRUETYPE_FONTTYPE
                If ret = 0 Then Exit For
            Next
        Finally
            Marshal.FreeHGlobal(elf) : Marshal.FreeHGlobal(tm)
        End Try
        Return ret
    End Function

    Public Shared Function MulDiv(ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Long
        If nDenominator = 0 Then Return -1
        Return CLng(Math.Round(CDbl(nNumber) * nNumerator / nDenominator, MidpointRounding.AwayFromZero))
    End Function

#End Region

#Region "shell32, hhctrl.ocx"

    ''' <summary>The folder dialog; the item ID list it returns is the chosen path (empty: no file-system folder), in memory the caller frees with CoTaskMemFree.</summary>
    Public Shared Function SHBrowseForFolder(ByVal lpbi As IntPtr) As IntPtr
        Using d As New FolderBrowserDialog
            d.Description = Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(lpbi, 24))
            d.RootFolder = CType(Marshal.ReadInt32(lpbi, 8), Environment.SpecialFolder) 'pidlRoot as the code gives it: a CSIDL
            d.ShowNewFolderButton = (Marshal.ReadInt32(lpbi, 32) And &H240) = &H40 'BIF_NEWDIALOGSTYLE without BIF_NONEWFOLDERBUTTON
            If d.ShowDialog(Control.FromHandle(Marshal.ReadIntPtr(lpbi))) <> DialogResult.OK Then Return IntPtr.Zero
            Dim name() As Byte = Enc.GetBytes(IO.Path.GetFileName(d.SelectedPath) & vbNullChar)
            If Marshal.ReadIntPtr(lpbi, 16) <> IntPtr.Zero Then Marshal.Copy(name, 0, Marshal.ReadIntPtr(lpbi, 16), Math.Min(name.Length, 260))
            Return Marshal.StringToCoTaskMemAnsi(d.SelectedPath)
        End Using
    End Function

    Public Shared Function SHGetPathFromIDList(ByVal pidl As IntPtr, ByVal pszPath As IntPtr) As Long
        If Marshal.PtrToStringAnsi(pidl) = "" Then Return 0
        Dim path() As Byte = Enc.GetBytes(Marshal.PtrToStringAnsi(pidl) & vbNullChar)
        Marshal.Copy(path, 0, pszPath, Math.Min(path.Length, 260))
        Return 1
    End Function

    ''' <summary>
    ''' The help viewer (a program of its own on Windows): a plain window naming the help file and
    ''' the topic (HH_HELP_CONTEXT) or keyword (HH_KEYWORD_LOOKUP) asked for; HH_CLOSE_ALL closes
    ''' them. No window types are defined.
    ''' </summary>
    Public Shared Function HtmlHelpA(ByVal hwndCaller As IntPtr, ByVal pszFile As IntPtr, ByVal uCommand As Integer, ByVal dwData As IntPtr) As IntPtr
        Dim topic As String
        Select Case uCommand
            Case &HF 'HH_HELP_CONTEXT
                topic = "Topic " & I32(dwData)
            Case &HD 'HH_KEYWORD_LOOKUP: HH_AKLINK pszKeywords, pszUrl
                topic = Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(dwData, 16)) & vbCrLf & "Keyword: " & Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(dwData, 8))
            Case &H12 'HH_CLOSE_ALL
                For Each f As Form In HelpWindows.ToArray()
                    f.Close()
                Next
                HelpWindows.Clear()
                Return IntPtr.Zero
            Case Else
                Return IntPtr.Zero
        End Select
        Dim help As New Form, text As New Label
        help.Text = Marshal.PtrToStringAnsi(pszFile)
        text.Dock = DockStyle.Fill
        text.Text = topic
        help.Controls.Add(text)
        HelpWindows.Add(help)
        help.Show()
        Return help.Handle
    End Function

#End Region

End Class
