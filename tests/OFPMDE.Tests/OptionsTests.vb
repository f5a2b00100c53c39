Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

' Both classes set modStartUp's globals (UI, the keyword dictionaries), so they take turns.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tools > Options (frmUIOptions) through its own handlers, on the live UI of a shown main frame.
''' The registry keys the dialog writes are put back as they were after each test.
''' </summary>
Public Class OptionsTests
    Implements IDisposable

    ''' <summary>
    ''' Covers public and non-public, static and instance members, so the same flags find a module's
    ''' procedures and a form's controls, fields and handlers.
    ''' </summary>
    Private Const Any As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
    Private Const Settings As String = "Software\OFPMDE"
    Private Const FileExts As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\"
    ''' <summary>
    ''' Both registry roots under short names; the tests read and write both, and Keep records keys
    ''' under each.
    ''' </summary>
    Private ReadOnly HKCR As RegistryKey = Registry.ClassesRoot, HKCU As RegistryKey = Registry.CurrentUser
    ''' <summary>
    ''' One entry per kept key: its root, the path Keep settled on, and its flattened copy, or
    ''' Nothing when that key was missing; Dispose replays them in this order.
    ''' </summary>
    Private ReadOnly saved As New List(Of Tuple(Of RegistryKey, String, Dictionary(Of String, Object)))
    ''' <summary>
    ''' A fresh temp folder per instance; xUnit builds a new instance for each test, so each test
    ''' gets its own folder, deleted again in Dispose.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly frame As Form

    ''' <summary>
    ''' Runs before each test, so every key the dialog may write is recorded and removed first and
    ''' each test starts with them absent; only then are the help paths, the keyword dictionaries
    ''' and the main frame set up.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(dir)
        ' Classes-root keys around the .sqm and .csv associations and the program classes, kept
        ' even where no test asserts on them, plus OptTest.File, which one test creates itself.
        For Each k As String In New String() {".sqm", ".csv", "OfpMde.3.File", "PboMng.File", "OptTest.File", "Applications\OFPMDE.exe", "Applications\PBOManager.exe"}
            Keep(HKCR, k)
        Next
        ' The settings key and Explorer's per-user entries for the two extensions.
        For Each k As String In New String() {Settings, FileExts & ".sqm", FileExts & ".csv"}
            Keep(HKCU, k)
        Next
        ' The shipped data and help files sit in the test output folder.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        StartUpTests.Field("COMREF_FILE").SetValue(Nothing, Path.Combine(bin, "Help", "ComRef", "Data", "comref.xml"))
        StartUpTests.Field("FILEINFO_FILE").SetValue(Nothing, Path.Combine(bin, "Data", "fileinfo.xml"))
        ' LoadDictionaries puts a new CUIProperties into UI before the frame is loaded, the same
        ' order Ide.Start keeps.
        Assert.True(StartUpTests.LoadDictionaries(Path.Combine(bin, "Data", "kwddef.ldf")))
        ' Module and procedure are passed as one dotted name, which Run splits.
        Run("modStartUp.LoadMainFrame")
        frame = StartUpTests.Field("MDIFrame").GetValue(Nothing)
        frame.Show()
    End Sub

    ' Remembers the key's tree (path\name -> value), or its outermost missing parent, and removes it.
    Private Sub Keep(ByVal root As RegistryKey, ByVal path As String)
        ' Finds how far the path exists: n grows while the first n parts name an existing key,
        ' stopping at the first missing prefix or at the last part. For FileExts & ".sqm" with
        ' FileExts present, n reaches all seven parts; for Software\OFPMDE with Software present
        ' it reaches two; a lone ".sqm" stays at one.
        Dim parts() As String = path.Split("\"c), n As Integer = 1
        Do While n < parts.Length AndAlso Value(root, String.Join("\", parts, 0, n)) IsNot Nothing
            n += 1
        Loop
        ' The recorded path is the whole path or its outermost missing ancestor, so Dispose,
        ' deleting it, also removes any parents a test created.
        path = String.Join("\", parts, 0, n)
        Dim tree As Dictionary(Of String, Object) = Nothing
        ' Only an existing key gets a copy; a missing one is stored as Nothing, which Dispose
        ' reads as delete only.
        If Value(root, path) IsNot Nothing Then tree = New Dictionary(Of String, Object) : Copy(root, path, tree)
        saved.Add(Tuple.Create(root, path, tree))
        ' False makes deleting an absent key a no-op rather than an error.
        root.DeleteSubKeyTree(path, False)
    End Sub

    Private Shared Sub Copy(ByVal root As RegistryKey, ByVal path As String, ByVal tree As Dictionary(Of String, Object))
        Using k As RegistryKey = root.OpenSubKey(path)
            ' The path plus a trailing backslash marks the key itself, so even a key with no
            ' values is recreated.
            tree(path & "\") = Nothing
            ' A default value has an empty name, so it lands on that same path\ entry and replaces
            ' the Nothing marker.
            For Each n As String In k.GetValueNames() : tree(path & "\" & n) = k.GetValue(n) : Next
            ' Recurses with the full subkey path, so every entry names its key from the root.
            For Each n As String In k.GetSubKeyNames() : Copy(root, path & "\" & n, tree) : Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The program's globals are torn down first, while the registry still holds what the test
        ' wrote; only then are the kept keys restored.
        Run("modStartUp.DestroyGlobals")
        For Each s As Tuple(Of RegistryKey, String, Dictionary(Of String, Object)) In saved
            ' Whatever the test left at the recorded path goes first, then the copy is replayed; a
            ' Nothing copy replays nothing, leaving the key absent as before.
            s.Item1.DeleteSubKeyTree(s.Item2, False)
            For Each v As KeyValuePair(Of String, Object) In If(s.Item3, New Dictionary(Of String, Object))
                ' Splits at the last backslash: Software\OFPMDE\Language opens Software\OFPMDE and
                ' sets Language, while Software\OFPMDE\ opens the key and sets the empty-named
                ' default, or sets nothing when the entry holds the Nothing marker.
                Dim i As Integer = v.Key.LastIndexOf("\"c)
                Using k As RegistryKey = s.Item1.CreateSubKey(v.Key.Substring(0, i))
                    If v.Value IsNot Nothing Then k.SetValue(v.Key.Substring(i + 1), v.Value)
                End Using
            Next
        Next
        ' Recursive delete, taking any files a test wrote there.
        Directory.Delete(dir, True)
    End Sub

    Private Shared Function UI() As OFPMDE.CUIProperties
        Return StartUpTests.Field("UI").GetValue(Nothing)
    End Function

    ' A value of a key, or without a name the key's own name; Nothing when the key is missing.
    Private Shared Function Value(ByVal root As RegistryKey, ByVal path As String, Optional ByVal name As String = Nothing) As Object
        ' OpenSubKey yields Nothing for a missing key; with no value name, the key's full name
        ' stands in as a non-Nothing sign that the key exists.
        Using k As RegistryKey = root.OpenSubKey(path)
            Return If(k Is Nothing, Nothing, If(name Is Nothing, k.Name, k.GetValue(name)))
        End Using
    End Function

    ' A Friend field or property of the program (controls, settings).
    Private Shared Function M(ByVal o As Object, ByVal name As String) As Object
        ' A field is looked for first and a property only when no field matches; members are only
        ' read, never invoked.
        Dim f As FieldInfo = o.GetType().GetField(name, Any)
        Return If(f IsNot Nothing, f.GetValue(o), o.GetType().GetProperty(name, Any).GetValue(o, Nothing))
    End Function

    ' A method of one of the program's modules, e.g. "modGlb.OpenExternalyHandledFile".
    Private Shared Function Run(ByVal member As String, ParamArray args() As Object) As Object
        ' The text before the dot names the type in the OFPMDE namespace and the text after it the
        ' method.
        Dim parts() As String = member.Split("."c)
        Return GetType(OFPMDE.CUIProperties).Assembly.GetType("OFPMDE." & parts(0)).GetMethod(parts(1), Any).Invoke(Nothing, args)
    End Function

    Private Shared Sub Raise(ByVal o As Object, ByVal handler As String, Optional ByVal e As EventArgs = Nothing, Optional ByVal sender As Object = Nothing)
        ' Handlers take (sender, e), so the call passes the sender, Nothing by default, and the
        ' given args or EventArgs.Empty.
        o.GetType().GetMethod(handler, Any).Invoke(o, New Object() {sender, If(e, EventArgs.Empty)})
    End Sub

    ' The dialog as Tools > Options opens it, on the page of the tree's node i (j under it).
    Private Shared Function Options(ByVal i As Integer, Optional ByVal j As Integer = -1) As OFPMDE.frmUIOptions
        ' The dialog is only constructed, never shown; its controls are driven directly.
        Dim dlg As New OFPMDE.frmUIOptions
        Dim node As TreeNode = M(dlg, "TreeView1").Nodes(i)
        ' Raising AfterSelect with the chosen node stands in for the user's click that switches
        ' the page; j picks a child node when it is zero or more.
        Raise(dlg, "TreeView1_AfterSelect", New TreeViewEventArgs(If(j < 0, node, node.Nodes(j))))
        Return dlg
    End Function

    Private Shared Function OpenDoc(ByVal text As String) As OFPMDE.frmDoc
        ' An empty SQS document becomes the current one, so Docs(giCurDoc) then reads it back.
        Run("modFileHandler.FileOpenEmpty", SHEditBox.DOC_TYPES.SQS)
        Dim doc As OFPMDE.frmDoc = StartUpTests.Field("Docs").GetValue(Nothing)(StartUpTests.Field("giCurDoc").GetValue(Nothing))
        doc.RTB.Text = text
        Return doc
    End Function

    <Fact>
    Public Sub Languages_MenusShowTheChosenLanguage_AndEnglishComesBack()
        ' Node 0 is the language page.
        Dim dlg As OFPMDE.frmUIOptions = Options(0)
        M(dlg, "rbCZ").Checked = True
        M(dlg, "rbHelpCZ").Checked = True
        ' Save-and-exit applies the choice; the checks after it look at the registry, the help
        ' file and the live menu.
        Raise(dlg, "btnSaveExit_Click")
        Assert.Equal("cs", Value(HKCU, Settings, "Language"))
        Assert.EndsWith("OFPEditorHelpCZ.chm", UI.ContextHelpFile)
        Assert.Equal("&Soubor", M(frame, "mnuFile").Text)
        ' Each Options call builds a new dialog, as reopening it from the menu does.
        dlg = Options(0)
        ' Only the menu language goes back to English; the help choice stays as saved.
        M(dlg, "rbENG").Checked = True
        Raise(dlg, "btnSaveExit_Click")
        Assert.Equal("&File", M(frame, "mnuFile").Text)
    End Sub

    <Fact>
    Public Sub FontAndDocument_OpenDocumentTakesTheNewFont()
        Dim doc As OFPMDE.frmDoc = OpenDoc("hint")
        Dim dlg As OFPMDE.frmUIOptions = Options(1, 0)
        Dim fonts As ComboBox = M(dlg, "cbFonts")
        ' Picks whichever of the first two fonts is not selected now: index 0 becomes 1, and
        ' anything else, including -1, becomes 0.
        fonts.SelectedIndex = If(fonts.SelectedIndex = 0, 1, 0)
        M(dlg, "nudFontSize").Value = 14
        M(dlg, "chkVerifyClosingApp").Checked = False
        Raise(dlg, "btnSaveExit_Click")
        ' The already open document must take both the chosen name and the whole font that UI now
        ' holds.
        Assert.Equal(fonts.SelectedItem, doc.RTB.Font.Name)
        Assert.Equal(UI.Font, doc.RTB.Font)
        ' Settings are stored as strings, so the size 14 reads back as "14".
        Assert.Equal("14", Value(HKCU, Settings, "FontSize"))
        Assert.Equal("False", Value(HKCU, Settings, "VerifyClosingApp"))
    End Sub

    <Fact>
    Public Sub Others_RecentCountsAndStartUpChoicesAreReadByTheNextStart()
        ' Four recent files exist before the count is lowered.
        For Each f As String In New String() {"a", "b", "c", "d"}
            UI.AddRecentFile(Path.Combine(dir, f))
        Next
        Dim dlg As OFPMDE.frmUIOptions = Options(1, 1)
        ' Set with the spin arrows, the box never having had the focus.
        M(dlg, "udRecentFiles").Value = 4
        ' One step down from 4 gives the 3 asserted below.
        M(dlg, "udRecentFiles").DownButton()
        M(dlg, "chkDLGPaths").Checked = False
        M(dlg, "rbInfoHeadersCZ").Checked = True
        M(dlg, "chkSplash").Checked = False
        ' Index 1 is expected to read back as STARTUP_FILE.SQF.
        M(dlg, "cbStartupFile").SelectedIndex = 1
        Raise(dlg, "btnSaveExit_Click")
        ' A fifth file is added after the save; with the count at 3, the restart expects three
        ' entries with this one first.
        UI.AddRecentFile(Path.Combine(dir, "e"))
        ' SaveSettings writes UI to the registry so that a new CUIProperties can load it.
        UI.SaveSettings()

        ' A fresh instance with LoadSettings stands for the next start and sees only what reached
        ' the registry.
        Dim restart As New OFPMDE.CUIProperties
        restart.LoadSettings()
        Assert.Equal(OFPMDE.CUIProperties.STARTUP_FILE.SQF, CType(M(restart, "FileOnStartup"), OFPMDE.CUIProperties.STARTUP_FILE))
        Assert.False(M(restart, "ShowSplash") OrElse M(restart, "SeparatePaths"))
        Assert.Equal("cs", M(restart, "InsertInfoHeaders").Language)
        Assert.Equal(3, CInt(restart.RecentFilesCount))
        Assert.Equal(Path.Combine(dir, "e"), restart.RecentFiles(0).Text)
    End Sub

    <Fact>
    Public Sub HighlighterAndChecker_OpenDocumentIsRecheckedWithTheNewRules()
        ' Keywords typed in capitals, with the line ended by a carriage return.
        Dim doc As OFPMDE.frmDoc = OpenDoc("HINT ""x""; PLAYER SETDAMMAGE 1" & vbCr)
        ' Marked as modified, so the check below shows that the recheck keeps the flag.
        doc.RTB.Modified = True
        Dim dlg As OFPMDE.frmUIOptions = Options(2)
        M(dlg, "chkSHCommentsOnly").Checked = True
        ' The same dialog moves on to node 3, so one save must apply the settings of both pages.
        Raise(dlg, "TreeView1_AfterSelect", New TreeViewEventArgs(M(dlg, "TreeView1").Nodes(3)))
        M(dlg, "chkUnderlineIncorrect").Checked = False
        M(dlg, "rbCasingAlways").Checked = True
        M(dlg, "chkFirstCHar").Checked = False
        M(dlg, "rbSignfHandlCheck").Checked = True
        Raise(dlg, "btnSaveExit_Click")
        ' With casing set to always, HINT and PLAYER become lowercase and SETDAMMAGE becomes
        ' setDammage.
        Assert.StartsWith("hint ""x""; player setDammage 1", doc.RTB.Text)
        Assert.True(doc.RTB.Modified AndAlso doc.RTB.m_bSHCommentsOnly)
        Assert.Equal(SHEditBox.KWD_CASING_TYPES.ALWAYS, doc.RTB.m_bKwdCasing)
        Assert.Equal(SHEditBox.SIGNIFICANT_KWD_HANDLING.CHECK_LOWER, doc.RTB.m_KwdSignfHandling)
        Assert.Equal("False", Value(HKCU, Settings, "UnderlineIncorrectCode"))
    End Sub

    <Fact>
    Public Sub QuickKeywordMenu_OpenDocumentTakesTheStyle()
        ' An open document, even an empty one, must pick up the new style.
        Dim doc As OFPMDE.frmDoc = OpenDoc("")
        Dim dlg As OFPMDE.frmUIOptions = Options(4)
        M(dlg, "rbQKMThreeChars").Checked = True
        M(dlg, "chkQKMShowInQuotes").Checked = True
        Raise(dlg, "btnSaveExit_Click")
        Assert.Equal(OFPMDE.QKM_STYLES.THREECHARS, doc.QKMStyle)
        Assert.Equal("True", Value(HKCU, Settings, "QKMShowInQuotes"))
    End Sub

    <Fact>
    Public Sub Paths_AnOggFromTheProjectTreeOpensInTheChosenProgram()
        Dim player As String = Path.Combine(dir, "play")
        ' A shell script that writes its first argument to play.out; chmod then makes it
        ' executable.
        File.WriteAllText(player, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & player & ".out""" & vbLf)
        Process.Start("chmod", "+x " & player).WaitForExit()
        Dim dlg As OFPMDE.frmUIOptions = Options(6)
        M(dlg, "tbPathsOGG").Text = player
        ' A program path that does not exist, expected to be dropped on save.
        M(dlg, "tbPathsMP3").Text = Path.Combine(dir, "missing")
        Raise(dlg, "btnSaveExit_Click")
        Assert.Null(M(UI, "ExternalPrograms").MP3)
        ' The file name holds a space, so it is echoed whole only if it arrives as a single
        ' argument.
        File.WriteAllText(player & " song.ogg", "")
        Run("modGlb.OpenExternalyHandledFile", New FileInfo(player & " song.ogg"))
        ' The program runs as its own process, so the output file is polled up to 50 times at 200
        ' ms, ten seconds in all.
        For i As Integer = 1 To 50
            If File.Exists(player & ".out") Then Exit For
            Threading.Thread.Sleep(200)
        Next
        ' Trim drops the newline that echo adds.
        Assert.Equal(player & " song.ogg", File.ReadAllText(player & ".out").Trim())
    End Sub

    <Fact>
    Public Sub Associations_TickingWritesTheKeys_UntickingRemovesThem()
        Dim dlg As OFPMDE.frmUIOptions = Options(5)
        M(dlg, "chkAssocSQM").Checked = True
        Raise(dlg, "btnSaveExit_Click")
        ' The extension's default value names the program's class.
        Assert.Equal("OfpMde.3.File", Value(HKCR, ".sqm", ""))
        Assert.NotNull(Value(HKCR, ".sqm\OpenWithList\OFPMDE.exe"))
        ' The open command ends with the quoted executable followed by a quoted %1.
        Assert.EndsWith("OFPMDE.exe"" ""%1""", Value(HKCR, "OfpMde.3.File\Shell\Open\Command", ""))
        ' Explorer's per-user list holds the program under the entry named a.
        Assert.Equal("OFPMDE.exe", Value(HKCU, FileExts & ".sqm\OpenWithList", "a"))

        dlg = Options(5)
        ' Reopened, the dialog reads the association back as ticked.
        Assert.True(M(dlg, "chkAssocSQM").Checked)
        M(dlg, "chkAssocSQM").Checked = False
        Raise(dlg, "btnSaveExit_Click")
        ' Keep removed .sqm before the test, so after unticking no .sqm key remains at all.
        Assert.Null(Value(HKCR, ".sqm"))
    End Sub

    <Fact>
    Public Sub DefaultResetsThePanel_ExitLeavesTheSettingsAsTheyWere()
        Dim dict As Scripting.DictionaryClass = StartUpTests.Field("KwdDictSQS").GetValue(Nothing)
        ' The keyword's entry before the dialog opens, compared again after Exit.
        Dim hint As String = dict.Item("HINT")
        Dim dlg As OFPMDE.frmUIOptions = Options(4)
        M(dlg, "rbQKMOneChar").Checked = True
        ' Default resets this page, turning the one-char choice back into two chars.
        Raise(dlg, "btnDefault_Click")
        Assert.True(M(dlg, "rbQKMTwoChars").Checked)
        ' Changes made after the reset, which Exit must throw away.
        M(dlg, "rbQKMDisabled").Checked = True
        M(dlg, "chkFirstChar1").Checked = False
        Raise(dlg, "btnExit_Click")
        ' UI holds the two-char style, not the disabled one chosen before Exit.
        Assert.Equal(OFPMDE.QKM_STYLES.TWOCHARS, CType(M(UI, "QKMStyle"), OFPMDE.QKM_STYLES))
        Assert.Equal(hint, dict.Item("HINT"))
        Assert.True(UI.Font.GetHeight() > 0) 'the live font still measures (prints)
        ' Exit wrote nothing, so the settings key that Keep removed is still absent.
        Assert.Null(Value(HKCU, Settings))
    End Sub

    <Fact>
    Public Sub SettingsPersist_TheNextStartReadsThemAndTheWindowPlace()
        ' The frame is moved and sized before the save, so the restart can compare both.
        frame.SetBounds(30, 40, 700, 500)
        Dim dlg As OFPMDE.frmUIOptions = Options(2)
        M(dlg, "chkSHCommentsOnly").Checked = True
        Raise(dlg, "btnSaveExit_Click")
        Dim restart As New OFPMDE.CUIProperties
        restart.LoadSettings()
        Assert.True(M(restart, "SHCommentsOnly"))
        ' The saved size and location must match the frame's current ones.
        Assert.Equal(frame.Size, M(restart, "MDIFrameSize"))
        Assert.Equal(frame.Location, M(restart, "MDIFrameLocation"))
    End Sub

    <Fact>
    Public Sub AnotherProgramsAssociation_IsShownUnticked_KeptBesideOurs_AndHandedBack()
        ' Another program's class owns .csv before the dialog opens.
        HKCR.CreateSubKey("OptTest.File").Close()
        Using k As RegistryKey = HKCR.CreateSubKey(".csv") : k.SetValue("", "OptTest.File") : End Using
        Dim shown As Boolean = False
        ' The box goes unticked, ticked, then unticked; shown carries the last saved tick into the
        ' next dialog's expected state.
        For Each tick As Boolean In New Boolean() {False, True, False}
            Dim dlg As OFPMDE.frmUIOptions = Options(5)
            Assert.Equal(shown, M(dlg, "chkAssocCSV").Checked)
            M(dlg, "chkAssocCSV").Checked = tick
            Raise(dlg, "btnSaveExit_Click")
            ' Ticking makes the program's class the default, and unticking hands .csv back to
            ' OptTest.File; the comparison ignores case.
            Assert.Equal(If(tick, "OfpMde.3.File", "OptTest.File"), Value(HKCR, ".csv", ""), ignoreCase:=True)
            ' While ticked, the other class is kept under OpenWithProgids.
            If tick Then Assert.NotNull(Value(HKCR, ".csv\OpenWithProgids\OptTest.File"))
            shown = tick
        Next
    End Sub

    <Fact>
    Public Sub SavedValuesOutsideTheirRange_AreReadBackAsTheDefaults()
        ' Values no setting accepts: an unsupported language and an out-of-range help system.
        Using k As RegistryKey = HKCU.CreateSubKey(Settings)
            k.SetValue("Language", "fr")
            k.SetValue("HelpSystem", "7")
        End Using
        ' The live UI reloads them and must fall back to English and the HTML command reference.
        UI.LoadSettings()
        Assert.Equal("en", UI.Language)
        Assert.EndsWith("comref.html", UI.ContextHelpFile)
        ' The dialog shows the fallback as well.
        Assert.True(M(Options(0), "rbENG").Checked)
    End Sub
End Class
