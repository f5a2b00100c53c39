Imports SHEditBox

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>RTB's jobs, through its public members, the control inside a shown form.</summary>
Public Class RTBTests
    Implements IDisposable

    Private ReadOnly m_Form As New Form
    Private ReadOnly m_Rtb As New RTB
    ''' <summary>
    ''' A random folder name under the temp directory gives each test its own files, removed again
    ''' in Dispose.
    ''' </summary>
    Private ReadOnly m_Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    Public Sub New()
        IO.Directory.CreateDirectory(m_Dir)
        m_Form.StartPosition = FormStartPosition.Manual
        m_Form.Bounds = New Rectangle(0, 0, 500, 300)
        m_Rtb.Dock = DockStyle.Fill
        m_Form.Controls.Add(m_Rtb)
        ' Keys are stored in upper case with the wanted casing as the value, and TextCompare makes
        ' lookups ignore case, so "HINT" in a document maps to "hint".
        Dim kwds As New Scripting.DictionaryClass
        kwds.CompareMode = Scripting.CompareMethod.TextCompare
        For Each k As String In {"hint", "player", "setDammage", "Class"}
            kwds.Add(k.ToUpper, k)
        Next
        m_Rtb.m_KwdDict = kwds
        ' The tests show that under NORMAL only a keyword outside quotes and comments is recased.
        m_Rtb.m_bKwdCasing = KWD_CASING_TYPES.NORMAL
        ' The form is shown so the control has a handle and is on screen, which the screen
        ' captures in Drawn need.
        m_Form.Show()
        m_Rtb.Show()
        m_Rtb.Font = New GDIFont.LocaleFonts().GetFirstFixedPitchFont(10)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        IO.Directory.Delete(m_Dir, True)
    End Sub

    Private Function Load(ByVal docType As DOC_TYPES, ByVal text As String) As String
        ' Every Load overwrites the same file; the document type is set before LoadFile because
        ' the load is where recasing and colouring happen.
        Dim path As String = IO.Path.Combine(m_Dir, "doc")
        IO.File.WriteAllText(path, text)
        m_Rtb.m_DocType = docType
        m_Rtb.LoadFile(path)
        Return path
    End Function

    ''' <summary>The colours drawn over the characters iStart to iEnd - 1 of a line and just below, read back from the screen.</summary>
    Private Function Drawn(ByVal iStart As Integer, ByVal iEnd As Integer) As List(Of Color)
        ' Invalidate and Update force a repaint, and ten rounds of DoEvents with 50 ms sleeps,
        ' about half a second, let painting finish before the screen is read.
        m_Rtb.Invalidate()
        m_Rtb.Update()
        For i As Integer = 1 To 10
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Next
        ' The capture is p2.X - p1.X wide, so iEnd must lie after iStart on the same line; the
        ' height is the font height plus 4 so that an underline just below the text is caught.
        Dim p1 As Point = m_Rtb.GetPositionFromCharIndex(iStart), p2 As Point = m_Rtb.GetPositionFromCharIndex(iEnd)
        Dim colors As New List(Of Color)
        Using shot As New Bitmap(p2.X - p1.X, m_Rtb.Font.Height + 4), g As Graphics = Graphics.FromImage(shot)
            ' CopyFromScreen reads what is actually shown, so the form must be visible and
            ' uncovered when this runs.
            g.CopyFromScreen(m_Rtb.PointToScreen(p1), Point.Empty, shot.Size)
            For x As Integer = 0 To shot.Width - 1
                For y As Integer = 0 To shot.Height - 1
                    colors.Add(shot.GetPixel(x, y))
                Next
            Next
        End Using
        Return colors
    End Function

    Private Shared Function Has(ByVal colors As List(Of Color), ByVal c As Color) As Boolean
        ' Only R, G and B are compared, because Color equality also compares the name, and a pixel
        ' read back never equals a named colour such as Color.Green.
        Return colors.Exists(Function(p) p.R = c.R AndAlso p.G = c.G AndAlso p.B = c.B)
    End Function

    <Fact>
    Public Sub LoadFileSaveFileKeepTheBytes()
        Dim text As String = "hint ""a""" & vbCrLf & "player setDammage 1" & vbCrLf & "exit"
        Dim copy As String = IO.Path.Combine(m_Dir, "copy")
        Dim path As String = Load(DOC_TYPES.SQS, text)
        Assert.False(m_Rtb.Modified)
        ' DataLength counts each CRLF as two characters, so it equals text.Length.
        Assert.Equal(3, m_Rtb.LinesCount)
        Assert.Equal(text.Length, m_Rtb.DataLength)
        m_Rtb.SaveFile(copy)
        Assert.Equal(IO.File.ReadAllBytes(path), IO.File.ReadAllBytes(copy))
        ' After loading, the caret is at 0, so the text goes in front: 7 is "; new" (5) plus CRLF
        ' (2), and the new line break makes 4 lines.
        m_Rtb.ReplaceSelection(("; new" & vbCrLf).ToCharArray())
        Assert.True(m_Rtb.Modified)
        Assert.Equal(4, m_Rtb.LinesCount)
        Assert.Equal(text.Length + 7, m_Rtb.DataLength)
        m_Rtb.SaveFile(copy)
        Assert.False(m_Rtb.Modified)
        ' Saving clears Modified, and the file keeps CRLF even though Text shows LF.
        Assert.Equal("; new" & vbCrLf & text, IO.File.ReadAllText(copy))
    End Sub

    <Fact>
    Public Sub KeywordsAreRecasedOnLoadAndRecheckByCasingMode()
        ' Under NORMAL the quoted and commented "HINT" stay; QUOTES recases the comment but not
        ' the quote, and ALWAYS recases both.
        Load(DOC_TYPES.SQS, "HINT ""HINT""" & vbCrLf & "; HINT")
        Assert.Equal("hint ""HINT""" & vbLf & "; HINT", m_Rtb.Text)
        m_Rtb.m_bKwdCasing = KWD_CASING_TYPES.QUOTES
        m_Rtb.RecheckWholeDocument()
        Assert.Equal("hint ""HINT""" & vbLf & "; hint", m_Rtb.Text)
        m_Rtb.m_bKwdCasing = KWD_CASING_TYPES.ALWAYS
        m_Rtb.RecheckWholeDocument()
        Assert.Equal("hint ""hint""" & vbLf & "; hint", m_Rtb.Text)
    End Sub

    <Fact>
    Public Sub LeftLineIsRecasedUnlessInABlockCommentBegunAbove()
        Load(DOC_TYPES.SQF, "/*" & vbCrLf & "x" & vbCrLf & "*/" & vbCrLf & "x")
        For Each iPos As Integer In {3, 13}
            m_Rtb.SelectionStart = iPos
            m_Rtb.SelectedText = "HINT "
            Application.DoEvents()
            ' Moving the caret back to 0 leaves the edited line, and the assertion shows only the
            ' line outside the block comment was recased.
            m_Rtb.SelectionStart = 0
        Next
        Assert.Equal("/*" & vbLf & "HINT x" & vbLf & "*/" & vbLf & "hint x", m_Rtb.Text)
    End Sub

    <Theory>
    <InlineData(SIGNIFICANT_KWD_HANDLING.IGNORE, "Class")>
    <InlineData(SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER, "class")>
    <InlineData(SIGNIFICANT_KWD_HANDLING.CHECK_LOWER, "CLASS")>
    Public Sub SignificantKeywordFollowsItsHandling(ByVal handling As SIGNIFICANT_KWD_HANDLING, ByVal expected As String)
        ' The handling must be set before Load, since recasing happens while loading: IGNORE gives
        ' the dictionary's "Class", CONVERT_TO_LOWER gives "class", and CHECK_LOWER keeps "CLASS"
        ' as written.
        m_Rtb.m_KwdSignfHandling = handling
        Load(DOC_TYPES.EXT, "CLASS x")
        Assert.Equal(expected & " x", m_Rtb.Text)
    End Sub

    <Fact>
    Public Sub SqsIsDrawnInItsColours()
        Load(DOC_TYPES.SQS, "; hint in a comment" & vbCrLf & "#loop" & vbCrLf & "hint ""a string""" & vbCrLf)
        ' Offsets are in LF terms: the comment is 0 to 19, "#loop" 20 to 25, "hint" 26 to 30 and
        ' the 10-character quoted string 31 to 41.
        Dim comment = Drawn(0, 19), label = Drawn(20, 25), kwd = Drawn(26, 30), str = Drawn(31, 41)
        Assert.True(Has(comment, Color.Green) AndAlso Not Has(comment, Color.Blue))
        Assert.True(Has(label, Color.Navy))
        Assert.True(Has(kwd, Color.Blue) AndAlso Not Has(kwd, Color.Magenta))
        Assert.True(Has(str, Color.Magenta) AndAlso Not Has(str, Color.Blue))
    End Sub

    <Fact>
    Public Sub SqsQuoteClosedAfterATabAndIndentedCommentAreDrawnInTheirColours()
        Load(DOC_TYPES.SQS, "hint ""a" & vbTab & """ hint" & vbCrLf & "exit" & vbCrLf & "  ; hint")
        ' The tab sits at 7 and the quote closes at 8, so the second "hint" is 10 to 14; after
        ' "exit" the two spaces take 20 and 21, and the comment is drawn from ";" at 22 to 28.
        Dim kwd = Drawn(10, 14), comment = Drawn(22, 28)
        Assert.True(Has(kwd, Color.Blue) AndAlso Not Has(kwd, Color.Magenta))
        Assert.True(Has(comment, Color.Green) AndAlso Not Has(comment, Color.Blue))
    End Sub

    <Theory>
    <InlineData(DOC_TYPES.SQF)>
    <InlineData(DOC_TYPES.EXT)>
    <InlineData(DOC_TYPES.CPP)>
    Public Sub CodeWithBlockCommentsIsDrawnInItsColours(ByVal docType As DOC_TYPES)
        Load(docType, "// hint" & vbCrLf & "/* hint" & vbCrLf & "hint */ hint ""hint""")
        Dim lineComment = Drawn(0, 7), blockEnd = Drawn(16, 23), kwd = Drawn(24, 28), str = Drawn(29, 35)
        Assert.True(Has(lineComment, Color.Green) AndAlso Not Has(lineComment, Color.Blue))
        Assert.True(Has(blockEnd, Color.Green) AndAlso Not Has(blockEnd, Color.Blue))
        Assert.True(Has(kwd, Color.Blue))
        Assert.True(Has(str, Color.Magenta) AndAlso Not Has(str, Color.Blue))
    End Sub

    <Fact>
    Public Sub CsvKeyAndCommentColumnsAreDrawnInTheirColours()
        Load(DOC_TYPES.CSV, "LANGUAGE,English,Comment" & vbCrLf & "STR_A,Hello,note" & vbCrLf)
        ' The header line takes 0 to 24; on the second line "STR_A" is 25 to 30, "Hello" 31 to 36
        ' and "note" 37 to 41, so the first column is drawn blue, the second plain and the third
        ' green.
        Dim key = Drawn(25, 30), text = Drawn(31, 36), comment = Drawn(37, 41)
        Assert.True(Has(key, Color.Blue))
        Assert.False(Has(text, Color.Blue) OrElse Has(text, Color.Green))
        Assert.True(Has(comment, Color.Green))
    End Sub

    <Fact>
    Public Sub PasteReplaceSelectionUndoRedo()
        Load(DOC_TYPES.SQS, "exit")
        m_Rtb.SelectRange(New CHARRANGE With {.cpMin = 0, .cpMax = 4})
        Clipboard.SetText("HINT ""x""")
        m_Rtb.Paste()
        Assert.Equal("hint ""x""", m_Rtb.Text)
        m_Rtb.SelectRange(New CHARRANGE With {.cpMin = 5, .cpMax = 8})
        m_Rtb.ReplaceSelection("player".ToCharArray())
        Assert.Equal("hint player", m_Rtb.Text)
        ' A single Undo takes the text back past both the replacement and the paste to "exit",
        ' while Redo brings back only the pasted, recased text.
        m_Rtb.Undo()
        Assert.Equal("exit", m_Rtb.Text)
        m_Rtb.Redo()
        Assert.Equal("hint ""x""", m_Rtb.Text)
    End Sub

    ''' <summary>Keys typed one by one through Mono's keyboard path, as SendKeys types into the active window (none without a window manager).</summary>
    Private Sub Type(ByVal ParamArray keys() As String)
        Const f As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        m_Rtb.Focus()
        For Each k As String In keys
            ' SendKeys' non-public Parse fills its static "keys" field, which XplatUI.SendInput
            ' then delivers to the control's handle; DoEvents after each key lets it be handled
            ' before the next.
            GetType(SendKeys).GetMethod("Parse", f).Invoke(Nothing, {k})
            GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI").GetMethod("SendInput", f).Invoke(Nothing, {m_Rtb.Handle, GetType(SendKeys).GetField("keys", f).GetValue(Nothing)})
            Application.DoEvents()
        Next
    End Sub

    <Fact>
    Public Sub EnterIndentsTheNewLineBeforeTheTypedText()
        Load(DOC_TYPES.SQF, vbTab & vbTab & "_a = 1;")
        ' 9 is the end of the line: two tabs plus the 7 characters of "_a = 1;".
        m_Rtb.SelectionStart = 9
        Type("{ENTER}", "b")
        Assert.Equal(vbTab & vbTab & "_a = 1;" & vbLf & vbTab & vbTab & "b", m_Rtb.Text)
    End Sub

    <Fact>
    Public Sub PositionsKnowTheirWordCommentQuotesAndLabel()
        Load(DOC_TYPES.SQS, "; note" & vbCrLf & "#top" & vbCrLf & "hint ""a b""")
        Dim rg As CHARRANGE
        ' The returned range is inclusive: "hint" spans 12 to 15, so cpMax is the last character,
        ' not one past it.
        Assert.Equal("hint", m_Rtb.GetWordFromPos(rg, 13))
        Assert.Equal(12, rg.cpMin)
        Assert.Equal(15, rg.cpMax)
        Assert.True(m_Rtb.IsPosInComment(3) AndAlso Not m_Rtb.IsPosInComment(13))
        Assert.True(m_Rtb.IsPosInLabel(9) AndAlso Not m_Rtb.IsPosInLabel(13))
        ' Offset 19 is the space inside the quoted "a b", and 9 falls inside "#top".
        Assert.True(m_Rtb.IsPosInQuotes(19) AndAlso Not m_Rtb.IsPosInQuotes(13))
    End Sub

    <Fact>
    Public Sub ErrorRangeIsUnderlinedUntilCleared()
        Load(DOC_TYPES.SQS, "exit" & vbCrLf & "exit")
        ' Line index 1 is the second "exit", which spans characters 5 to 8 after the line break at
        ' 4.
        m_Rtb.AddErrorRange(1)
        Assert.True(Has(Drawn(5, 9), Color.Red))
        m_Rtb.ClearErrorRanges()
        Assert.False(Has(Drawn(5, 9), Color.Red))
    End Sub

    <Fact>
    Public Sub LocaleFontsListsInstalledFontsAndFindsAFixedPitchOne()
        Dim fonts As New GDIFont.LocaleFonts
        Assert.NotEmpty(fonts.AllKeys())
        For Each name As String In fonts.AllKeys()
            Assert.Equal(name, New FontFamily(name).Name)
        Next
        Using f As Font = fonts.GetFirstFixedPitchFont(12), g As Graphics = m_Form.CreateGraphics()
            ' With a precision of 0 decimal places, the two widths are compared after rounding to
            ' whole units; equal widths for narrow and wide letters show the font is fixed-pitch.
            Assert.Equal(g.MeasureString("iiiiiiii", f).Width, g.MeasureString("WWWWWWWW", f).Width, 0)
        End Using
    End Sub
End Class
