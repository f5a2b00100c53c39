Imports System.Globalization

Partial Public Class frmMain

    <System.STAThread()> Public Shared Sub Main()
        Application.Run(New frmMain)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_Color = System.Drawing.Color.White

        AddHandlers()

        ' This must run before LoadToolTips, which reads m_bCzech to pick the tooltip language.
        If CultureInfo.CurrentCulture.TwoLetterISOLanguageName.CompareTo("cs") = 0 Then
            m_bCzech = True
            LoadCzechStrings()
        End If

        LoadToolTips()
        ' With no sender, every box is filled from the starting white color.
        Recalculate()

    End Sub

#Region "Private methods"

    Private Sub LoadToolTips()
        m_TTT = New ToolTip
        m_TTT.InitialDelay = 500
        m_TTT.AutoPopDelay = 10000
        m_TTT.ReshowDelay = 0
        m_TTT.ShowAlways = True
        If m_bCzech Then
            m_TTT.SetToolTip(lblHEX, "Styl používaný pro formátování barev v HTML dokumentech." & System.Environment.NewLine & _
                        "Příklad - bílá : #FFFFFF")
            m_TTT.SetToolTip(lblInt, "Celočíselná hodnota v rozmezí od 0 do 16777215." & System.Environment.NewLine & _
                        "Příklad - bílá : 16777215")
            m_TTT.SetToolTip(lblRGB, "Decimální hodnoty bajtů RGB v rozmezí od 0 do 255 oddělené čárkou." & System.Environment.NewLine & _
                        "Příklad - bílá : 255,255,255")
            m_TTT.SetToolTip(lblRGBA, "Decimální hodnoty bajtů RGBA (A = Alfa kanál(průhlednost)) v rozmezí od 0 do 255 oddělené čárkou." & System.Environment.NewLine & _
                        "Příklad - bílá, neprůhledná : {1.0,1.0,1.0,1.0}")
            m_TTT.SetToolTip(btnColor, "Po kliknutí vyberte barvu z dialogu")
            m_TTT.SetToolTip(Button1, "Zkopírovat do schránky")
            m_TTT.SetToolTip(Button2, "Zkopírovat do schránky")
            m_TTT.SetToolTip(Button3, "Zkopírovat do schránky")
            m_TTT.SetToolTip(Button4, "Zkopírovat do schránky")
        Else
            m_TTT.SetToolTip(lblHEX, "A style used to format colors in HTML documents." & System.Environment.NewLine & _
                        "Example - white : #FFFFFF")
            m_TTT.SetToolTip(lblInt, "Integer value in a range from 0 to 16777215." & System.Environment.NewLine & _
                        "Example - white : 16777215")
            m_TTT.SetToolTip(lblRGB, "Comma separated decimal values of RGB bytes in a range from 0 to 255." & System.Environment.NewLine & _
                        "Example - white : 255,255,255")
            m_TTT.SetToolTip(lblRGBA, "Comma separated decimal values of RGBA (A = Alpha Channel(transparency)) bytes in a range from 0 to 255." & System.Environment.NewLine & _
                        "Example - white, opaque : {1.0,1.0,1.0,1.0}")
            m_TTT.SetToolTip(btnColor, "Click and select a color from the dialog")
            m_TTT.SetToolTip(Button1, "Copy to clipboard")
            m_TTT.SetToolTip(Button2, "Copy to clipboard")
            m_TTT.SetToolTip(Button3, "Copy to clipboard")
            m_TTT.SetToolTip(Button4, "Copy to clipboard")
        End If

    End Sub

    Private Sub LoadCzechStrings()

        btnColor.Text = "Vyberte barvu"
        grpSelColor.Text = "Zvolená barva "
        lblHEX.Text = "HEX hodnota (HTML styl)"
        lblInt.Text = "Celočíselná hodnota"
        lblRGB.Text = "Hodnoty RGB bajtů"
        lblRGBA.Text = "Hodnoty RGBA bajtů - OFP format"

    End Sub

    Private Sub AddHandlers()

        AddHandler Button1.Click, AddressOf Me.CopyButtons_Click
        AddHandler Button2.Click, AddressOf Me.CopyButtons_Click
        AddHandler Button3.Click, AddressOf Me.CopyButtons_Click
        AddHandler Button4.Click, AddressOf Me.CopyButtons_Click
        AddHandler tbHEX.KeyDown, AddressOf Me.tb_KeyDown
        AddHandler tbInt.KeyDown, AddressOf Me.tb_KeyDown
        AddHandler tbRGB.KeyDown, AddressOf Me.tb_KeyDown
        AddHandler tbRGBA.KeyDown, AddressOf Me.tb_KeyDown

    End Sub

    Private Function ColorToText(ByVal returnType As COLOR_TEXT) As String

        Dim result As String

        Select Case returnType

            Case COLOR_TEXT.HEX

                result = "#"

                ' Hex gives one digit below 16, so a zero is prepended to keep two digits per
                ' channel. R = 10 gives "0A".
                result = CStr(result & IIf(m_Color.R <= 15, "0" & Hex(m_Color.R), Hex(m_Color.R)))
                result = CStr(result & IIf(m_Color.G <= 15, "0" & Hex(m_Color.G), Hex(m_Color.G)))
                result = CStr(result & IIf(m_Color.B <= 15, "0" & Hex(m_Color.B), Hex(m_Color.B)))

            Case COLOR_TEXT.INT
                ' The Win32 integer stores red in the low byte. Pure red (255,0,0) gives 255, pure
                ' blue gives 16711680 and white gives 16777215.
                result = CStr(ColorTranslator.ToWin32(m_Color))

            Case COLOR_TEXT.RGB
                result = CType(m_Color.R, String) & ","
                result = CType(result & m_Color.G, String) & ","
                result = CType(result & m_Color.B, String)


            Case COLOR_TEXT.RGBA

                ' en-US fixes "." as the decimal separator whatever the current culture is, so it
                ' cannot clash with the comma that separates values. With six digits, 128 / 255
                ' gives "0.501961".
                Dim nfi As NumberFormatInfo = (New CultureInfo("en-US", False)).NumberFormat
                nfi.NumberDecimalDigits = 6

                result = "{"
                result = result & (m_Color.R / 255.0F).ToString("F", nfi) & ","
                result = result & (m_Color.G / 255.0F).ToString("F", nfi) & ","
                result = result & (m_Color.B / 255.0F).ToString("F", nfi) & ","
                result = result & (m_Color.A / 255.0F).ToString("F", nfi)
                result = result & "}"

        End Select

        Return result

    End Function

    ''' <summary>
    ''' Pushes m_Color to the preview and to the text boxes. Pass the box being edited as sender so
    ''' that box is left alone.
    ''' </summary>
    Private Sub Recalculate(Optional ByVal sender As Object = Nothing)

        pbSelColor.BackColor = m_Color

        ' The box the user is typing in is skipped, so its text and caret are not replaced while
        ' editing.
        If sender Is Nothing OrElse sender IsNot tbHEX Then
            tbHEX.Text = ColorToText(COLOR_TEXT.HEX)
        End If
        If sender Is Nothing OrElse sender IsNot tbInt Then
            tbInt.Text = ColorToText(COLOR_TEXT.INT)
        End If
        If sender Is Nothing OrElse sender IsNot tbRGB Then
            tbRGB.Text = ColorToText(COLOR_TEXT.RGB)
        End If
        If sender Is Nothing OrElse sender IsNot tbRGBA Then
            tbRGBA.Text = ColorToText(COLOR_TEXT.RGBA)
        End If

    End Sub

    Private Function CheckClipboardData(ByVal sender As TextBox) As Boolean

        Dim iData As IDataObject = Clipboard.GetDataObject()

        If iData.GetDataPresent(DataFormats.Text, True) = True Then
            Return True
        End If

        Return False

    End Function

    Private Sub Paste(ByVal sender As TextBox)

        Dim idx As Short
        Dim sData As String

        If CheckClipboardData(sender) Then

            sData = CType(Clipboard.GetDataObject().GetData(DataFormats.Text, True), String)

            ' CompareTo returns nonzero for any non-empty string, and that counts as True here.
            If sData IsNot Nothing AndAlso sData.CompareTo(String.Empty) Then

                ' Any exception thrown by the PasteXxx routines jumps to L0 and shows the
                ' localized message. Clipboard data that is missing or empty falls through to the
                ' same message.
                On Error GoTo L0

                If sender Is tbHEX Then
                    PasteHex(sender, sData)

                ElseIf sender Is tbInt Then
                    PasteInt(sender, sData)

                ElseIf sender Is tbRGB Then
                    PasteRGB(sender, sData)

                ElseIf sender Is tbRGBA Then
                    PasteRGBA(sender, sData)

                End If

                Exit Sub

            End If

        End If

L0:     On Error Resume Next

        ' CShort(True) is -1 in Visual Basic, so Math.Abs turns the Czech flag into index 1 and
        ' False into index 0, matching the order of MSG_WRONG_CLPBRD_DATA.
        idx = Math.Abs(CShort(m_bCzech))
        If idx < 0 OrElse idx > MSG_WRONG_CLPBRD_DATA.GetUpperBound(0) Then idx = 0
        MsgBox(MSG_WRONG_CLPBRD_DATA(idx), vbExclamation, THIS_APP)

    End Sub

    Private Sub PasteHex(ByVal target As TextBox, ByVal sText As String)

        Dim idx As Short
        Dim b As Byte

        ' The text is cut to tbHEX's MaxLength of 7, so "#" plus six digits still fits.
        If sText.Length > 7 Then
            sText = sText.Substring(0, 7)
        End If

        For idx = 0 To sText.Length - 1

            b = Asc(sText.Substring(idx, 1))

            Select Case b
                Case 35

                    'if the'#' is not the 1st char, raise an exception
                    If idx <> 0 Then
                        Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))
                    End If

                Case 48 To 57, 65 To 70, 97 To 102

                    'these characters are OK

                Case Else
                    Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))

            End Select

        Next

        'the string is OK - set the target's text to sText

        target.Text = sText

    End Sub

    Private Sub PasteInt(ByVal target As TextBox, ByVal sText As String)

        Dim idx As Short
        Dim b As Byte

        ' Eight digits match tbInt's MaxLength and stay below Integer.MaxValue.
        If sText.Length > 8 Then
            sText = sText.Substring(0, 8)
        End If

        For idx = 0 To sText.Length - 1

            b = Asc(sText.Substring(idx, 1))

            Select Case b

                Case 48 To 57


                Case Else
                    Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))

            End Select

        Next

        'the string is OK - set the target's text to sText

        target.Text = sText

    End Sub

    Private Sub PasteRGB(ByVal target As System.Windows.Forms.TextBox, ByVal sText As String)

        Dim idx As Short
        Dim b As Byte
        Dim [sByte] As String
        Dim sNumbers() As String
        Dim byRGB As Byte

        If sText.Length > 35 Then
            sText = sText.Substring(0, 35)
        End If

        ' More than three comma-separated parts are rejected. An empty part is written back as
        ' "0".
        sNumbers = sText.Split(",")
        If sNumbers.GetUpperBound(0) > 2 Then
            Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))
        End If

        For idx = 0 To sNumbers.GetUpperBound(0)

            [sByte] = sNumbers(idx)

            If [sByte] Is Nothing OrElse [sByte].CompareTo(String.Empty) = 0 Then
                [sByte] = "0"

            Else

                For n As Short = 0 To [sByte].Length - 1

                    b = Asc([sByte].Substring(n, 1))

                    Select Case b

                        Case 48 To 57
                            'these characters are OK

                        Case Else
                            Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))

                    End Select

                Next

            End If

            ' Values over 255 are reduced modulo 255, so 300 becomes 45 and 510 becomes 0.
            If Math.Abs(Int64.Parse([sByte])) > 255 Then
                byRGB = Math.Abs(Int64.Parse([sByte])) Mod 255
            Else
                byRGB = Math.Abs(Int64.Parse([sByte]))
            End If

            sNumbers(idx) = byRGB.ToString

        Next

        'the string is OK - set the target's text to sText

        target.Text = String.Join(",", sNumbers)

    End Sub

    Private Sub PasteRGBA(ByVal target As TextBox, ByVal sText As String)

        Dim idx As Short
        Dim b As Byte
        Dim [sByte] As String
        Dim sNumbers() As String
        Dim nfi As NumberFormatInfo
        Dim fRGB As Single
        Dim sChar As String

        If sText.Length > 59 Then
            sText = sText.Substring(0, 59)
        End If

        ' The braces are dropped before splitting. The written text has none, and
        ' tbRGBA_TextChanged wraps it in braces again.
        sText = sText.Replace("{", String.Empty)
        sText = sText.Replace("}", String.Empty)

        sNumbers = sText.Split(",")

        nfi = (New CultureInfo("en-US", False)).NumberFormat
        nfi.NumberDecimalDigits = 6

        ' More than four comma-separated parts are rejected.
        If sNumbers.GetUpperBound(0) > 3 Then
            Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))
        End If

        For idx = 0 To sNumbers.GetUpperBound(0)

            [sByte] = sNumbers(idx)

            If [sByte] Is Nothing OrElse [sByte].CompareTo(String.Empty) = 0 Then
                [sByte] = "0.000000"

            Else

                For n As Short = 0 To [sByte].Length - 1

                    sChar = [sByte].Substring(n, 1)
                    b = Asc(sChar)

                    Select Case b

                        Case 46, 48 To 57
                            'these characters are OK

                        Case Else
                            Throw New Exception(MSG_WRONG_CLPBRD_DATA(0))

                    End Select

                Next

            End If

            ' Values above 1 keep only their fractional part, so 2.25 becomes 0.25. A whole number
            ' like 3 becomes 1.0.
            fRGB = Math.Abs(Single.Parse([sByte], nfi))
            If fRGB > 1 Then
                If fRGB - Math.Floor(fRGB) = 0 Then
                    fRGB = 1.0
                Else
                    fRGB = fRGB - Math.Floor(fRGB)

                End If
            End If

            sNumbers(idx) = fRGB.ToString("F", nfi)

        Next

        'the string is OK - set the target's text to sText

        target.Text = String.Join(",", sNumbers)

    End Sub

#End Region

#Region "Event handlers"

    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColor.Click

        ColorDlg.Color = m_Color
        ColorDlg.AnyColor = True
        ColorDlg.AllowFullOpen = True
        If ColorDlg.ShowDialog <> DialogResult.OK Then Exit Sub
        m_Color = ColorDlg.Color
        ' Recalculate writes every box. While the flag is set, their TextChanged handlers return
        ' at once instead of parsing the written text and recalculating again.
        m_bIgnoreEvents = True
        Recalculate()
        m_bIgnoreEvents = False

    End Sub

    Private Sub CopyButtons_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tb As TextBox
        Dim sName As String

        ' The copy buttons are told apart by their designer Name, so renaming a button breaks this
        ' mapping.
        sName = CType(sender, Button).Name

        If sName = "Button1" Then
            tb = tbHEX
        ElseIf sName = "Button2" Then
            tb = tbInt
        ElseIf sName = "Button3" Then
            tb = tbRGB
        ElseIf sName = "Button4" Then
            tb = tbRGBA
        End If

        ' Passing True keeps the copied text on the clipboard after the application exits.
        Clipboard.SetDataObject(tb.Text, True)

    End Sub

    'HEX
    Private Sub tbHEX_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbHEX.KeyPress

        Dim b As Byte

        b = Asc(e.KeyChar)

        Select Case b

            ' '#' is rejected unless the caret is at position 0 and the text does not already
            ' start with '#'.
            Case 35

                'One and only one '#' in the string is OK but
                '1. '#' must be the 1st char
                '2. nothing before it

                If CType(sender, TextBox).TextLength > 0 AndAlso _
                (CType(sender, TextBox).SelectionStart > 0 OrElse CType(sender, TextBox).Text.Substring(0, 1).CompareTo("#") = 0) Then

                    e.Handled = True

                End If

            ' 8 is Backspace. It is let through so that digits can still be deleted.
            Case 8, 48 To 57, 65 To 70, 97 To 102


            Case Else
                e.Handled = True

        End Select

    End Sub

    Private Sub tbHEX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbHEX.TextChanged

        Dim sText As String
        Dim iStart As Integer

        If m_bIgnoreEvents Then
            'nothing
            Exit Sub
        End If

        sText = CType(sender, TextBox).Text

        'the '#' will be re-added on the beginning of the text
        sText = sText.Replace("#", String.Empty)

        If sText.Length = 0 Then Exit Sub

        ' Short input is left-padded, not expanded like CSS shorthand. "FFF" becomes "#000FFF",
        ' and "F" becomes "#00000F".
        If sText.Length < 6 Then
            sText = New String("0", 6 - sText.Length) & sText

        ElseIf sText.Length > 6 Then
            sText = sText.Substring(0, 6)

        End If

        sText = "#" & sText

        Try

            m_Color = System.Drawing.ColorTranslator.FromHtml(sText)
            m_bIgnoreEvents = True
            Recalculate(sender)

            ' Recalculate skipped this box, so its '#' may be missing. It is re-added while events
            ' are still ignored, and the caret moves right by one to stay after the same
            ' character.
            If CType(sender, TextBox).Text.Substring(0, 1).CompareTo("#") <> 0 Then
                iStart = CType(sender, TextBox).SelectionStart
                CType(sender, TextBox).Text = "#" & CType(sender, TextBox).Text
                CType(sender, TextBox).SelectionStart = iStart + 1
            End If

        Catch ex As Exception

        End Try

        ' This is reset outside the Try, so a failed parse never leaves the form ignoring edits.
        m_bIgnoreEvents = False

    End Sub

    'WIN32 - decimal int 
    Private Sub tbInt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbInt.KeyPress

        Dim b As Byte

        b = Asc(e.KeyChar)

        Select Case b

            Case 8, 48 To 57

            Case Else
                e.Handled = True

        End Select

    End Sub

    Private Sub tbInt_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbInt.TextChanged

        Dim sText As String

        If m_bIgnoreEvents Then
            'nothing
            Exit Sub
        End If

        sText = CType(sender, TextBox).Text

        If sText.Length = 0 Then Exit Sub

        Try

            m_Color = System.Drawing.ColorTranslator.FromWin32(Integer.Parse(CType(sender, TextBox).Text))
            m_bIgnoreEvents = True
            Recalculate(sender)

        Catch ex As Exception

        End Try

        m_bIgnoreEvents = False

    End Sub

    'RGB - R,G and B byte
    Private Sub tbRGB_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbRGB.KeyPress


        Dim b As Byte
        Dim sText As String
        Dim sBytes As String()

        b = Asc(e.KeyChar)

        Select Case b

            ' A comma is accepted only while the text has fewer than two, so at most three values
            ' can be typed.
            Case 44

                'valid string contains only two comas to separate the 3 digits
                sText = CType(sender, TextBox).Text
                sBytes = sText.Split(",")
                If sBytes.GetUpperBound(0) > 1 Then
                    e.Handled = True
                End If

            Case 8, 48 To 57


            Case Else
                e.Handled = True

        End Select

    End Sub

    Private Sub tbRGB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRGB.TextChanged

        Dim idx As Short
        Dim sText As String
        Dim sBytes() As String
        Dim byR, byG, byB As Byte

        If m_bIgnoreEvents Then
            'nothing
            Exit Sub
        End If

        sText = CType(sender, TextBox).Text

        If sText.Length = 0 Then Exit Sub

        sBytes = sText.Split(",")
        ' Always three parts are used. Missing ones become "0" and extra ones are dropped, so
        ' "12,34" gives blue 0.
        ReDim Preserve sBytes(2)

        For idx = sBytes.GetUpperBound(0) To 0 Step -1
            If sBytes(idx) Is Nothing OrElse sBytes(idx).CompareTo(String.Empty) = 0 Then sBytes(idx) = "0"
        Next

        Try

            ' Assigning the parsed Integer to a Byte throws for values over 255. The Catch then
            ' keeps the previous color and leaves the other boxes unchanged.
            byR = Integer.Parse(sBytes(0))
            byG = Integer.Parse(sBytes(1))
            byB = Integer.Parse(sBytes(2))
            ' Alpha is forced to 255, so editing the RGB bytes always makes the color opaque.
            m_Color = System.Drawing.Color.FromArgb(255, byR, byG, byB)

            m_bIgnoreEvents = True
            Recalculate(sender)

        Catch ex As Exception

        End Try

        m_bIgnoreEvents = False

    End Sub


    'RGBA - R,G,B,A float
    Private Sub tbRGBA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbRGBA.KeyPress


        Dim b As Byte
        Dim length As Integer
        Dim sText As String
        Dim sBytes() As String

        b = Asc(e.KeyChar)
        length = CType(sender, TextBox).TextLength

        Select Case b

            Case 44

                'valid string contains only three comas to separate the 4 values
                sText = CType(sender, TextBox).Text
                sBytes = sText.Split(",")
                If sBytes.GetUpperBound(0) > 2 Then
                    e.Handled = True
                End If

            ' A '.' is accepted while the text has at most three, so four values can each carry
            ' one.
            Case 46

                'valid string contains only four '.'
                sText = CType(sender, TextBox).Text
                sBytes = sText.Split(".")
                If sBytes.GetUpperBound(0) > 3 Then
                    e.Handled = True
                End If

            Case 123

                'enter only one '{'
                If CType(sender, TextBox).Text.IndexOf("{"c) > -1 Then
                    e.Handled = True
                End If

            Case 125

                'enter only one '}'
                If CType(sender, TextBox).Text.IndexOf("}"c) > -1 Then
                    e.Handled = True
                End If

            Case 8, 48 To 57


            Case Else
                e.Handled = True

        End Select

    End Sub

    Private Sub tbRGBA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRGBA.TextChanged

        Dim idx As Short
        Dim sText As String
        Dim sBytes() As String
        Dim byR, byG, byB, byA As Byte
        Dim nfi As NumberFormatInfo
        Dim bValueAdded As Boolean
        Dim iStart As Integer

        If m_bIgnoreEvents Then
            'nothing
            Exit Sub
        End If

        sText = CType(sender, TextBox).Text

        If sText.Length = 0 Then Exit Sub

        sText = sText.Replace("{", String.Empty)
        sText = sText.Replace("}", String.Empty)

        sBytes = sText.Split(",")
        ' Always four parts are used. Missing ones become zero, so "{1.0,1.0,1.0}" is read with
        ' alpha 0.
        ReDim Preserve sBytes(3)

        For idx = sBytes.GetUpperBound(0) To 0 Step -1
            If sBytes(idx) Is Nothing OrElse sBytes(idx).CompareTo(String.Empty) = 0 Then sBytes(idx) = "0.000000"
        Next

        Try

            nfi = (New CultureInfo("en-US", False)).NumberFormat
            nfi.NumberDecimalDigits = 6

            ' CByte rounds half to even, so 0.5 * 255 = 127.5 becomes 128. A value above 1.0 gives
            ' more than 255 and throws, which the Catch swallows, so the previous color stays.
            byR = CByte(Single.Parse(sBytes(0), nfi) * 255)
            byG = CByte(Single.Parse(sBytes(1), nfi) * 255)
            byB = CByte(Single.Parse(sBytes(2), nfi) * 255)
            byA = CByte(Single.Parse(sBytes(3), nfi) * 255)
            m_Color = System.Drawing.Color.FromArgb(byA, byR, byG, byB)

            m_bIgnoreEvents = True
            Recalculate(sender)

            iStart = CType(sender, TextBox).SelectionStart

            If CType(sender, TextBox).Text.IndexOf("{"c) = -1 Then bValueAdded = True

            ' The braces are rewritten while events are ignored. The caret moves only when a '{'
            ' was newly added in front of it.
            CType(sender, TextBox).Text = "{" & sText & "}"

            If bValueAdded Then
                CType(sender, TextBox).SelectionStart = iStart + 1
            End If

        Catch ex As Exception

        End Try

        m_bIgnoreEvents = False

    End Sub

    Private Sub tb_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Ctrl+V in any of the four boxes goes through Paste, which checks the clipboard text
        ' before it is used.
        If e.Control = True Then
            Select Case e.KeyCode

                Case Keys.V
                    Paste(CType(sender, TextBox))
                    e.Handled = True

            End Select
        End If

    End Sub

#End Region

#Region "Statics and globals"

    Private Enum COLOR_TEXT As Byte
        HEX = 0
        INT = 1
        RGB = 2
        RGBA = 3
    End Enum

    Private Const THIS_APP As String = "Color Calculator"

    ''' <summary>
    ''' Index 0 holds the English text and index 1 the Czech text. The Paste routines throw with
    ''' index 0, but Paste shows the localized entry.
    ''' </summary>
    Private MSG_WRONG_CLPBRD_DATA() As String = {"Wrong clipboard data format.", _
                                                 "Nesprávný formát dat ve schránce."}
    Private m_bCzech As Boolean 'current UI is Czech
    Private m_TTT As ToolTip
    Private m_Color As System.Drawing.Color   'selected color
    ''' <summary>
    ''' True while code, not the user, is writing the text boxes.
    ''' </summary>
    Private m_bIgnoreEvents As Boolean

#End Region

End Class
