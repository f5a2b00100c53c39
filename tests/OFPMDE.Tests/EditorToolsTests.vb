Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Find/replace, code info, keyword menu, templates and command help through the handlers that
''' OFPMDE's menus, buttons and lists call, on the IDE set up as modStartUp sets it up.
''' </summary>
Public Class EditorToolsTests
    Implements IDisposable

    ''' <summary>
    ''' Binding flags for reaching private and shared members alike; G and M pass them to every
    ''' reflection lookup, so handlers declared Private can be called just as the menus call them.
    ''' </summary>
    Private Const All As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
    Private Shared ReadOnly StartUp As Type = GetType(OFPMDE.CUIProperties).Assembly.GetType("OFPMDE.modStartUp")
    ''' <summary>
    ''' A fresh random folder under the temp path for each test instance; Open writes each test's
    ''' files into it, and the "sub" folder lets the find-in-files test see that the search goes
    ''' into subfolders.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Frame As Form

    Public Sub New()
        Dim bin As String = Path.GetDirectoryName(GetType(EditorToolsTests).Assembly.Location)
        Directory.CreateDirectory(Path.Combine(Dir, "sub"))
        ' Each test rebuilds modStartUp's shared state, because it is kept between tests: new UI
        ' settings, data files taken from beside the test assembly, no documents, and current
        ' document index 0.
        StartUp.GetField("UI").SetValue(Nothing, New OFPMDE.CUIProperties)
        StartUp.GetField("LDF_FILE").SetValue(Nothing, Path.Combine(bin, "Data", "kwddef.ldf"))
        StartUp.GetField("COMREF_FILE").SetValue(Nothing, Path.Combine(bin, "Help", "ComRef", "Data", "comref.xml"))
        StartUp.GetField("Docs").SetValue(Nothing, Nothing)
        StartUp.GetField("giCurDoc").SetValue(Nothing, 0)
        ' These run in the order startup runs them, because the main frame is built last, after
        ' the dictionaries and tooltips it uses have been loaded.
        For Each s As String In {"LoadDictionaries", "SetToolTips", "LoadMainFrame"}
            StartUp.GetMethod(s, All).Invoke(Nothing, Nothing)
        Next
        Frame = G("MDIFrame")
        ' The frame is shown so that its controls are visible, because Button.PerformClick does
        ' nothing on a control that cannot be selected.
        Frame.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Code info still being collected must reach its frame before the frame goes.
        For Each doc As Form In If(G("Docs"), New Form() {})
            If doc IsNot Nothing Then Ide.AwaitCodeInfo(doc)
        Next
        ' The find dialog is disposed on its own before DestroyGlobals runs, because Find creates
        ' it through the menu and it is kept in a shared field.
        If G("FindReplaceDlg") IsNot Nothing Then G("FindReplaceDlg").Dispose()
        StartUp.GetMethod("DestroyGlobals", All).Invoke(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reads a shared field of modStartUp by name, whatever its access level.
    ''' </summary>
    Private Shared Function G(ByVal name As String) As Object
        Return StartUp.GetField(name, All).GetValue(Nothing)
    End Function

    ''' <summary>A member of obj by name (control, field), or its method called with args.</summary>
    Private Shared Function M(ByVal obj As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' A property is tried first, then a field, and only then a method, so when a name could
        ' match more than one kind of member, the property wins.
        Dim p As PropertyInfo = obj.GetType.GetProperty(name, All)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Dim f As FieldInfo = obj.GetType.GetField(name, All)
        If f IsNot Nothing Then Return f.GetValue(obj)
        Return obj.GetType.GetMethod(name, All).Invoke(obj, args)
    End Function

    ''' <summary>Opens the file as File > Open does; returns its editor.</summary>
    Private Function Open(ByVal name As String, ByVal text As String) As SHEditBox.RTB
        ' The file is written to disk first, so FileOpen reads the real contents; the second
        ' argument is False here, while the other suite passes True.
        File.WriteAllText(Path.Combine(Dir, name), text)
        StartUp.Assembly.GetType("OFPMDE.modFileHandler").GetMethod("FileOpen").Invoke(Nothing, {Path.Combine(Dir, name), False})
        ' The test waits for the code info so that the labels, errors and class tree have been
        ' filled before the test reads them.
        Ide.AwaitCodeInfo(Doc)
        Return M(Doc, "RTB")
    End Function

    Private Shared Function Doc() As Form
        ' Docs is indexed by giCurDoc, so the result is whichever document is current; after
        ' FileOpen, that is the one just opened.
        Return G("Docs")(G("giCurDoc"))
    End Function

    Private Shared Function Texts(ByVal items As IEnumerable) As String
        ' Each item's Text is joined with "|", so a whole list can be compared with one expected
        ' string.
        Return String.Join("|", items.Cast(Of Object).Select(Function(i) CStr(i.Text)))
    End Function

    ''' <summary>Edit > Find and Replace, then the dialog's Find button.</summary>
    Private Function Find(ByVal what As String, ByVal direction As String, Optional ByVal wholeWord As Boolean = False) As Form
        ' The dialog is made only once through the Edit menu and then reused, so options set on
        ' it, such as match case, carry over to later calls in the same test.
        If G("FindReplaceDlg") Is Nothing Then M(Frame, "mnuEditFindReplace_Click", Nothing, EventArgs.Empty)
        Dim dlg As Form = G("FindReplaceDlg")
        M(dlg, "cmbFind").Text = what
        M(dlg, "ckbWholeWord").Checked = wholeWord
        ' direction names the radio button to check: rbFromStart, rbDown or rbUp.
        M(dlg, direction).Checked = True
        M(dlg, "btnFind").PerformClick()
        Return dlg
    End Function

    <Fact>
    Public Sub Find_GoesDownUpAndFromTheTop()
        Dim box As SHEditBox.RTB = Open("f.sqs", "hint 1" & vbCrLf & "hint 2" & vbCrLf)
        Find("hint", "rbFromStart")
        ' The box holds LF line ends, so "hint 1" plus its line end is 7 characters; searching
        ' down from the first hit at 0 lands on the second hint at 7, even though the case differs
        ' because match case is off.
        Find("HINT", "rbDown")
        Assert.Equal(7, box.SelectionStart)
        Find("hint", "rbUp")
        Assert.Equal(0, box.SelectionStart)
        ' Once match case is on, the search from the top is expected to find nothing, so the
        ' opened text no longer holds "hint" in lower case; the results list then shows the
        ' not-found message and the searched word.
        M(G("FindReplaceDlg"), "ckbMatchCase").Checked = True
        Assert.Equal("The text was not found.|[ hint ]", Texts(M(Find("hint", "rbFromStart"), "lvwResults").Items))
    End Sub

    <Fact>
    Public Sub WholeWordFind_SkipsTheWordInsideALongerOne()
        Dim box As SHEditBox.RTB = Open("w.sqs", "hintC 1" & vbCrLf & "hint 2" & vbCrLf)
        Find("hint", "rbFromStart", True)
        ' "hintC 1" plus its LF takes positions 0 to 7, so the only standalone "hint" starts at 8.
        Assert.Equal(8, box.SelectionStart)
    End Sub

    <Fact>
    Public Sub WholeWordFind_FindsTheWordThatEndsTheText()
        Dim box As SHEditBox.RTB = Open("e.sqs", "_v = 1" & vbCrLf & "hint alpha")
        Find("alpha", "rbFromStart", True)
        ' "_v = 1" plus its LF is 7 characters and "hint " is 5 more, so "alpha" starts at 12 and
        ' ends exactly at the end of the text.
        Assert.Equal(12, box.SelectionStart)
    End Sub

    <Fact>
    Public Sub WholeWordFind_FindsTheWordJustAfterARejectedCandidate()
        Dim box As SHEditBox.RTB = Open("j.sqs", "beta alpha ba")
        Find("alpha", "rbFromStart", True)
        ' The down search finds "alpha" at 5; the up search then starts from the very end, after
        ' "ba", and must come back to the same 5.
        Assert.Equal(5, box.SelectionStart)
        box.Select(box.TextLength, 0)
        Find("alpha", "rbUp", True)
        Assert.Equal(5, box.SelectionStart)
    End Sub

    <Fact>
    Public Sub WholeWordFindUp_FindsTheWordThatStartsTheText()
        Dim box As SHEditBox.RTB = Open("u.sqs", "alpha = 1" & vbCrLf)
        ' The caret at 8 lies after "alpha =", so the up search has to reach the match at offset 0
        ' with the full length of 5.
        box.Select(8, 0)
        Find("alpha", "rbUp", True)
        Assert.Equal(5, box.SelectionLength)
    End Sub

    <Fact>
    Public Sub FindUp_FromAfterTheLastByte()
        Dim box As SHEditBox.RTB = Open("z.sqs", "hint 1" & vbCrLf)
        ' The caret is placed at TextLength, 7 here, which is past the last character; the up
        ' search must still select the 4-letter "hint".
        box.Select(box.TextLength, 0)
        Find("hint", "rbUp")
        Assert.Equal(4, box.SelectionLength)
    End Sub

    <Fact>
    Public Sub WholeWordFindUp_PassesALongerWordToTheOneBefore()
        Dim box As SHEditBox.RTB = Open("x.sqs", "alpha alphax" & vbCrLf)
        ' The caret at 12 is at the end of "alphax" (6 to 11); a whole-word up search rejects that
        ' and lands on the "alpha" at 0.
        box.Select(12, 0)
        Find("alpha", "rbUp", True)
        Assert.Equal(0, box.SelectionStart)
    End Sub

    <Fact>
    Public Sub ReplaceAndReplaceAll_ChangeTheDocument()
        Dim box As SHEditBox.RTB = Open("r.sqs", "a = 1" & vbCrLf & "b = a" & vbCrLf & "c = a" & vbCrLf)
        Dim dlg As Form = Find("a", "rbFromStart", True)
        ' The mouse-down handler is called directly with the button as sender, which is how the
        ' dialog switches into replace mode.
        M(dlg, "btnChoiceReplace_MouseDown", M(dlg, "btnChoiceReplace"), Nothing)
        M(dlg, "cmbReplace").Text = "x"
        M(dlg, "btnReplace").PerformClick()
        ' Only the first whole-word "a" is replaced; the "a" in "b = a" stays until Replace All.
        Assert.StartsWith("x = 1" & vbLf & "b = a", box.Text)
        M(dlg, "btnReplaceAll").PerformClick()
        Assert.Equal("x = 1" & vbLf & "b = x" & vbLf & "c = x" & vbLf, box.Text)
    End Sub

    <Fact>
    Public Sub ReplaceAll_ReachesTheLastByte()
        Dim box As SHEditBox.RTB = Open("l.sqs", "a = b" & vbCrLf & "c = b")
        Dim dlg As Form = Find("b", "rbFromStart")
        M(dlg, "btnChoiceReplace_MouseDown", M(dlg, "btnChoiceReplace"), Nothing)
        M(dlg, "cmbReplace").Text = "x"
        M(dlg, "btnReplaceAll").PerformClick()
        ' The last "b" is the final character of the text, with no line end after it, and it must
        ' still be replaced.
        Assert.Equal("a = x" & vbLf & "c = x", box.Text)
        box = Open("o.sqs", "b")
        ' The dialog is still in replace mode with "x" set, and Replace All now works on the newly
        ' current one-character document.
        M(dlg, "btnReplaceAll").PerformClick()
        Assert.Equal("x", box.Text)
    End Sub

    <Fact>
    Public Sub WholeWordReplaceAll_KeepsNamesWithAnUnderscore()
        Dim box As SHEditBox.RTB = Open("n.sqs", "_unit = 1; unit2 = _unit; unit")
        Dim dlg As Form = Find("unit", "rbFromStart", True)
        M(dlg, "btnChoiceReplace_MouseDown", M(dlg, "btnChoiceReplace"), Nothing)
        M(dlg, "cmbReplace").Text = "man"
        M(dlg, "btnReplaceAll").PerformClick()
        ' An underscore counts as part of a word, so "_unit" is kept, as is "unit2"; only the
        ' trailing standalone "unit" becomes "man".
        Assert.Equal("_unit = 1; unit2 = _unit; man", box.Text)
    End Sub

    <Fact>
    Public Sub FindAndReplaceInFiles_AcrossTheProjectFolder()
        Open("a.sqs", "hint 1" & vbCrLf)
        Open("c.sqs", "x" & vbCrLf)
        Dim b As String = Path.Combine(Dir, "sub", "b.sqf")
        File.WriteAllText(b, "hint 2; hintC 3")
        G("ProjectHandler").CreateProject(Dir)
        ' An empty search is used only to bring up the dialog before it is switched into
        ' find-in-files mode.
        Dim dlg As Form = Find("", "rbDown")
        M(dlg, "btnChoiceFindInFiles_MouseDown", M(dlg, "btnChoiceFindInFiles"), Nothing)
        Dim lvw As ListView = M(dlg, "lvwResults")
        ' The first option item is checked before the search, as a user would tick it.
        lvw.Items(0).Checked = True
        ' A file that cannot be read (held by another) is skipped, and the search goes on.
        File.WriteAllText(Path.Combine(Dir, "held.sqs"), "hint 4")
        Using held As New FileStream(Path.Combine(Dir, "held.sqs"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Find("hint", "rbDown", True)
        End Using
        ' c.sqs has no match and the locked file is left out; the open file is tagged "(open)",
        ' and the subfolder file is listed by its full path.
        Assert.Equal(Path.Combine(Dir, "a.sqs") & " (open)|" & b, Texts(lvw.Items))
        M(dlg, "mnuCheckClosed").PerformClick()
        ' The menu checks only files that are not open, so a.sqs is unchecked and b.sqf is
        ' checked.
        Assert.Equal({False, True}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Checked))
        M(dlg, "btnChoiceReplaceInFiles_MouseDown", M(dlg, "btnChoiceReplaceInFiles"), Nothing)
        M(dlg, "cmbReplace").Text = "player"
        M(dlg, "btnReplace").PerformClick()
        ' Only the checked file on disk is changed; "hintC" stays because whole word is still on.
        Assert.Equal("player 2; hintC 3", File.ReadAllText(b))
        Assert.Contains(b & " Replaced: 1", Texts(lvw.Items).Split("|"c))
        ' a.sqs was open and unchecked, so its file on disk keeps its original bytes.
        Assert.Equal("hint 1" & vbCrLf, File.ReadAllText(Path.Combine(Dir, "a.sqs")))
    End Sub

    <Fact>
    Public Sub SqsCodeInfo_LabelsErrorsUnderlinesAndJumps()
        Dim box As SHEditBox.RTB = Open("s.sqs", "#loop" & vbCrLf & "hint ""a" & vbCrLf & "_x = (1" & vbCrLf & "#Loop" & vbCrLf)
        Dim labels As ListView = M(Frame, "lvwLabels"), errors As ListView = M(Frame, "lvwErrors")
        Assert.Equal("#loop|#Loop", Texts(labels.Items))
        Assert.Equal("Unpaired character "" on this line|Unpaired character ) on this line|Duplicate label #Loop", Texts(errors.Items))
        ' Three ranges are expected, one for each error listed.
        Assert.Equal(3, box.m_ErrorRngs.Length)
        labels.Items(1).Selected = True
        M(Frame, "lvwLabels_DoubleClick", Nothing, EventArgs.Empty)
        ' With LF line ends, "#loop" plus its LF is 6 characters, the hint line is 8 more and the
        ' "_x" line is 8 more, so the second label starts at 22.
        Assert.Equal(22, box.SelectionStart)
        errors.Items(1).Selected = True
        M(Frame, "lvwErrors_DoubleClick", Nothing, EventArgs.Empty)
        ' The second error belongs to the "_x = (1" line, which starts at 6 + 8 = 14.
        Assert.Equal(14, box.SelectionStart)
        GetType(OFPMDE.CUIProperties).GetField("UnderlineIncorrectCode", All).SetValue(G("UI"), False)
        ' The collection is restarted after the setting changes and awaited again, and with
        ' underlining off no error ranges are kept.
        M(Doc, "ResetCodeInfo")
        Ide.AwaitCodeInfo(Doc)
        Assert.Null(box.m_ErrorRngs)
    End Sub

    <Fact>
    Public Sub SqfCodeInfo_ChecksTheWholeScriptsBalance()
        Open("b.sqf", "if (alive player then {" & vbCrLf & "};" & vbCrLf)
        ' The "(" opened on the first line is never closed anywhere in the script, so exactly one
        ' error is expected.
        Assert.Equal("Unpaired character )", Texts(M(Frame, "lvwErrors").Items))
    End Sub

    <Fact>
    Public Sub ExtCodeInfo_ClassTreeMacrosErrorsAndNavigation()
        Dim box As SHEditBox.RTB = Open("c.ext", "class A {" & vbCrLf & " class B {" & vbCrLf & "  class C {};" & vbCrLf & " };" & vbCrLf &
            " class D : B {};" & vbCrLf & "};" & vbCrLf & "#define MAXV 10" & vbCrLf & "#DEFINE X 1" & vbCrLf & "class Bad = 5;" & vbCrLf)
        Dim tvw As TreeView = M(Frame, "tvwStruct"), errors As ListView = M(Frame, "lvwErrors")
        ' Class nodes and #define nodes share the top level; "Bad" appears even though its
        ' declaration is in error.
        Assert.Equal("A|MAXV|Bad", Texts(tvw.Nodes))
        Assert.Equal("B|D : B", Texts(tvw.Nodes(0).Nodes))
        Assert.Equal(3, errors.Items.Count)
        Assert.StartsWith("#DEFINE must be", errors.Items(0).Text)
        Dim c As TreeNode = tvw.Nodes(0).Nodes(0).Nodes(0)
        tvw.SelectedNode = c
        M(Frame, "tvwStruct_DoubleClick", Nothing, EventArgs.Empty)
        ' "class A {" plus its LF takes 10 characters and " class B {" plus its LF takes 11, so
        ' the third line starts at 21, and its "class" after two spaces starts at 23.
        Assert.Equal(23, box.SelectionStart)
        M(Frame, "mnucClassesParent").PerformClick()
        Assert.Equal("B", tvw.SelectedNode.Text)
        tvw.SelectedNode = c
        M(Frame, "mnucClassesRoot").PerformClick()
        Assert.Equal("A", tvw.SelectedNode.Text)
        tvw.SelectedNode = tvw.Nodes(0).Nodes(1)
        M(Frame, "mnucClassesBase").PerformClick()
        Assert.Equal("B", tvw.SelectedNode.Text)
        ' From B, the last item lands on "D : B", the last child of A.
        M(Frame, "mnucClassesLastItem").PerformClick()
        Assert.Equal("D : B", tvw.SelectedNode.Text)
        tvw.SelectedNode = Nothing
        ' With no node selected, the popup handler disables Parent.
        M(Frame, "mnucClasses_Popup", Nothing, EventArgs.Empty)
        Assert.False(CType(M(Frame, "mnucClassesParent"), MenuItem).Enabled)
    End Sub

    <Fact>
    Public Sub ExtCodeInfo_LastClassWithoutABodyYet()
        ' The collector as the code info timer makes it: a fault in it ends OFPMDE, and would leave
        ' the timer's wait here running.
        Dim box As SHEditBox.RTB = Open("n.ext", "")
        Dim make As ConstructorInfo = StartUp.Assembly.GetType("OFPMDE.CodeInfoCollectorEXT").GetConstructors(All)(0)
        ' The second slot receives the collector's result, because reflection copies ByRef
        ' arguments back into the args array.
        Dim args() As Object = {box, Nothing}
        box.Text = "class A {};" & vbLf & "class Bad : Base" & vbLf
        ' The editor's char bytes are rebuilt after each change of text, before the collector is
        ' built on it.
        box.GetCharBytes()
        make.Invoke(args)
        Assert.Equal("A|Bad : Base", Texts(args(1)))
        box.Text = "class A {" & vbLf & " class In : Base"
        box.GetCharBytes()
        make.Invoke(args)
        ' Even though A's brace never closes, "In : Base" is placed as the child of A's node.
        Assert.Equal("In : Base", Texts(args(1)(0).Nodes))
    End Sub

    <Fact>
    Public Sub ExtCodeInfo_ClassDeclaredWithoutABody()
        Open("d.ext", "class Top;" & vbCrLf & "class CfgVehicles {" & vbCrLf & " class All;" & vbCrLf & " class Car : All {};" & vbCrLf & "};" & vbCrLf)
        Dim tvw As TreeView = M(Frame, "tvwStruct")
        ' Declarations ending in ";" without a body still become nodes, and their inheritors nest
        ' under them with no error.
        Assert.Equal("Top|CfgVehicles", Texts(tvw.Nodes))
        Assert.Equal("All|Car : All", Texts(tvw.Nodes(1).Nodes))
        Assert.Empty(CType(M(Frame, "lvwErrors"), ListView).Items)
    End Sub

    <Fact>
    Public Sub QuickKeywordMenu_EnterReplacesOnlyTheTypedLetters()
        Dim box As SHEditBox.RTB = Open("k.sqf", vbTab & vbCrLf & "zint alpha" & vbCrLf)
        ' The caret sits after the tab, at the end of the first line, so the typing cannot reach
        ' "zint alpha" on the next line.
        box.SelectionStart = 1
        Ide.Type("s", "k", "{ENTER}", " ")
        ' Enter swaps only the typed "sk" for "SkipTime", and the following space is then typed
        ' after it.
        Assert.Equal(vbTab & "SkipTime " & vbLf & "zint alpha" & vbLf, box.Text)
    End Sub

    <Fact>
    Public Sub QuickKeywordMenu_NextEnterAfterAPickStartsANewLine()
        Dim box As SHEditBox.RTB = Open("n.sqf", vbTab & vbCrLf)
        box.SelectionStart = 1
        Ide.Type("p", "l", "a", "{ENTER}", "{ENTER}", "w", "w")
        ' The first Enter accepts "Player"; the second starts a new line that keeps the tab
        ' indent, and "ww" is then typed on it.
        Assert.Equal(vbTab & "Player" & vbLf & vbTab & "ww" & vbLf, box.Text)
    End Sub

    <Fact>
    Public Sub QuickKeywordMenu_InsertsTheKeywordOutsideQuotes()
        Dim box As SHEditBox.RTB = Open("q.sqs", "player setD" & vbCrLf & "hint ""setD" & vbCrLf)
        Dim qkm As ListBox = M(Doc, "lbQKM"), rg As New SHEditBox.CHARRANGE With {.cpMin = 7, .cpMax = 10}
        box.SelectionStart = 11
        ' The handler is called directly with the word and its range, as the editor's event would
        ' raise it.
        M(Doc, "RTB_WordEncountered", "setD", rg)
        Assert.True(qkm.Visible)
        M(Doc, "RTB_KeyDown", Nothing, New KeyEventArgs(Keys.Insert))
        Assert.StartsWith("Player SetDammage" & vbLf, box.Text)
        ' After the keyword is inserted, the first line is "Player SetDammage" plus its LF, 18
        ' characters; "Hint ""setD" follows, so "setD" takes 24 to 27 and the caret sits after it
        ' at 28.
        box.SelectionStart = 28
        rg.cpMin = 24 : rg.cpMax = 27
        M(Doc, "RTB_WordEncountered", "setD", rg)
        ' The word lies inside a string, so the menu stays hidden.
        Assert.False(qkm.Visible)
    End Sub

    <Fact>
    Public Sub TemplatesTree_InsertsTheMacroAndShowsIt()
        Dim box As SHEditBox.RTB = Open("t.ext", "")
        Dim tvw As TreeView = M(Frame, "tvwTemplates")
        tvw.Nodes(0).Expand()
        tvw.SelectedNode = tvw.Nodes(0).Nodes(4)
        Dim at As System.Drawing.Point = tvw.SelectedNode.Bounds.Location
        ' The pointer is moved 2 pixels inside the node's bounds so that the handler finds that
        ' node and sets its tooltip.
        M(Frame, "tvwTemplates_MouseMove", Nothing, New MouseEventArgs(MouseButtons.None, 0, at.X + 2, at.Y + 2, 0))
        Assert.Equal("#define CT_BUTTON 1", CType(G("TTT"), ToolTip).GetToolTip(tvw))
        M(Frame, "tvwTemplates_DoubleClick", Nothing, EventArgs.Empty)
        Assert.Equal({"#define CT_BUTTON" & vbTab & "1", ""}, box.Lines)
        M(Frame, "mnuFileSave").PerformClick()
        ' In the box the template ends with an LF, and it is written to disk with a CRLF.
        Assert.Equal("#define CT_BUTTON" & vbTab & "1" & vbCrLf, File.ReadAllText(Path.Combine(Dir, "t.ext")))
    End Sub

    <Fact>
    Public Sub CommandHelp_ShowsTheCommandReference()
        Dim box As SHEditBox.RTB = Open("h.sqs", "player setDammage 1" & vbCrLf)
        Dim explain As MenuItem = M(Doc, "mnucCHExplain")
        ' Caret 19 is after the final "1", outside any command, so Explain is disabled.
        box.SelectionStart = 19
        M(Doc, "mnucCH_Popup", Nothing, EventArgs.Empty)
        Assert.False(explain.Enabled)
        ' Caret 10 lies inside "setDammage", which takes positions 7 to 16.
        box.SelectionStart = 10
        M(Doc, "mnucCH_Popup", Nothing, EventArgs.Empty)
        explain.PerformClick()
        Dim text As String = M(G("BISHelp"), "RTB").Text
        Assert.StartsWith("setDammage" & vbLf & vbLf & "Syntax : " & vbLf & vbTab & "unit setDammage damage", text)
        Assert.Contains("Example : " & vbLf & vbTab & "player setDammage 0.5", text)
        box.SelectionStart = 2 : M(Doc, "mnucCH_Popup", Nothing, EventArgs.Empty) : explain.PerformClick()
        Assert.StartsWith("player" & vbLf & vbLf & "Syntax : " & vbLf & vbTab & "player ", M(G("BISHelp"), "RTB").Text)
        ' With the other help system selected, Explain opens a separate form instead of the
        ' BISHelp text.
        GetType(OFPMDE.CUIProperties).GetField("HelpSystem", All).SetValue(G("UI"), OFPMDE.CUIProperties.HELP_SYSTEM.RUPRT)
        M(Doc, "mnucCH_Popup", Nothing, EventArgs.Empty)
        explain.PerformClick()
        Dim help As Form = Application.OpenForms.Cast(Of Form).Last
        Assert.EndsWith("OFPEditorHelpCZ.chm", help.Text)
        help.Close()
    End Sub
End Class
