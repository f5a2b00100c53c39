Imports System.Reflection
Imports Xunit
Imports ColorCalculator

' Drives frmMain as Main creates it, through its controls and their handlers.
Public Class FrmMainTests

    ''' <summary>
    ''' One orange in the four forms the fields show, in Boxes order: 33023 is 255 + 128 × 256 with
    ''' red in the low byte, and 0.501961 is 128 / 255.
    ''' </summary>
    Private Const ORANGE_HEX As String = "#FF8000"
    Private Shared ReadOnly Orange As String() = {ORANGE_HEX, "33023", "255,128,0", "{1.000000,0.501961,0.000000,1.000000}"}
    ''' <summary>
    ''' Field names in the same order as Orange, so an index picks a field and its expected text
    ''' together.
    ''' </summary>
    Private Shared ReadOnly Boxes As String() = {"tbHEX", "tbInt", "tbRGB", "tbRGBA"}

    ''' <summary>
    ''' Find with True searches nested containers too; indexing (0) throws if no control has that
    ''' name.
    ''' </summary>
    Private Shared Function Ctl(f As Form, name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    ''' <summary>
    ''' Reads the fields in Boxes order, so the result can be compared with Orange as a whole.
    ''' </summary>
    Private Shared Function Texts(f As Form) As String()
        Return Array.ConvertAll(Boxes, Function(n) Ctl(f, n).Text)
    End Function

    ''' <summary>
    ''' Show makes the form visible and DoEvents runs the window messages already queued, so the
    ''' form is up before the test clicks, pastes or opens dialogs.
    ''' </summary>
    Private Shared Function Shown() As frmMain
        Dim f As New frmMain
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' Runs act on the next modal dialog (colour dialog, message box) once it is open.
    Private Shared Sub OnDialog(main As Form, act As Action(Of Form))
        ' The Forms timer ticks on the UI thread, so it still fires while the dialog's modal loop
        ' blocks the caller; it polls every 200 ms.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each d As Form In Application.OpenForms
                                   ' The timer stops before act runs, so act is called once, on
                                   ' the first visible form other than main.
                                   If d IsNot main AndAlso d.Visible Then t.Stop() : act(d) : Exit For
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Depth-first search that strips "&amp;" mnemonic marks, so "&amp;OK" matches "OK"; returns
    ''' Nothing when no button matches.
    ''' </summary>
    Private Shared Function FindButton(d As Control, text As String) As Button
        For Each c As Control In d.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = text Then Return CType(c, Button)
            Dim b As Button = FindButton(c, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    Private Shared Sub Raise(c As Control, onEvent As String, e As EventArgs)
        ' The On... methods are protected, so they are reached by reflection; an unknown name
        ' makes GetMethod return Nothing and the call fail.
        c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    Public Sub TypingAColourFillsTheOtherFieldsAndThePreview(box As Integer)
        Using f As New frmMain
            ' Setting Text raises the handlers even though the form is never shown; the assert
            ' then checks all four fields, including the one typed into.
            Ctl(f, Boxes(box)).Text = Orange(box)
            Assert.Equal(Orange, Texts(f))
            ' ToArgb is compared because Color equality also looks at a colour's name, not only
            ' its channels.
            Assert.Equal(Color.FromArgb(255, 128, 0).ToArgb, Ctl(f, "pbSelColor").BackColor.ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub ColourDialogSetsAllFields()
        Using f = Shown()
            ' The handler is set before the click because the dialog blocks PerformClick until act
            ' presses OK.
            OnDialog(f, Sub(d)
                            ' Mono's colour dialog holds its basic colours in one panel; (255,128,0) sits at (25,84).
                            Dim swatches = d.Controls.Cast(Of Control).First(Function(c) c.Controls.Count > 40)
                            Raise(swatches.Controls.Cast(Of Control).First(Function(c) c.Location = New Point(25, 84)), "OnClick", EventArgs.Empty)
                            FindButton(d, "OK").PerformClick()
                        End Sub)
            CType(Ctl(f, "btnColor"), Button).PerformClick()
            Assert.Equal(Orange, Texts(f))
        End Using
    End Sub

    <Fact>
    Public Sub EachCopyButtonPutsItsFieldOnTheClipboard()
        Using f = Shown()
            Ctl(f, "tbHEX").Text = ORANGE_HEX
            For i = 0 To 3
                ' The copy buttons are named Button1 to Button4 in Boxes order.
                CType(Ctl(f, "Button" & (i + 1)), Button).PerformClick()
                Assert.Equal(Orange(i), Clipboard.GetText())
            Next
        End Using
    End Sub

    ' Ctrl+V in the Win32 field rejects a HEX value (a message box, fields kept); in the HEX field it is taken.
    <Fact>
    Public Sub CtrlVPastesOnlyAValueTheFieldAccepts()
        Using f = Shown()
            ' The fresh form's field texts, kept to show that a rejected paste changes nothing.
            Dim white = Texts(f), warned As Boolean
            Clipboard.SetText(ORANGE_HEX)
            OnDialog(f, Sub(d)
                            warned = True
                            FindButton(d, "OK").PerformClick()
                        End Sub)
            Raise(Ctl(f, "tbInt"), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.True(warned)
            Assert.Equal(white, Texts(f))
            Raise(Ctl(f, "tbHEX"), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.Equal(Orange, Texts(f))
        End Using
    End Sub

    ' Typed RGB bytes over 255 keep the colour; pasted ones are reduced modulo 255; pasted HEX is cut to 6 digits.
    <Fact>
    Public Sub OutOfRangeHexAndRgbValues()
        Using f = Shown()
            Dim white = Texts(f)
            ' 300 is out of byte range when typed, so the HEX field keeps its first value.
            Ctl(f, "tbRGB").Text = "300,0,0"
            Assert.Equal(white(0), Ctl(f, "tbHEX").Text)
            Clipboard.SetText("300,510,12")
            Raise(Ctl(f, "tbRGB"), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            ' Each pasted byte is reduced modulo 255: 300 gives 45 (2D), 510 gives 0, and 12 stays
            ' 0C.
            Assert.Equal({"#2D000C", "45,0,12"}, {Ctl(f, "tbHEX").Text, Ctl(f, "tbRGB").Text})
            ' "#FF8000FF" has eight digits; cut to six it is orange again.
            Clipboard.SetText(ORANGE_HEX & "FF")
            Raise(Ctl(f, "tbHEX"), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.V))
            Assert.Equal(Orange, Texts(f))
        End Using
    End Sub

End Class
