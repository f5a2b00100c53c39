Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Packager
Imports PBOManager
Imports Xunit

''' <summary>
''' Each test gets a new instance, so m_Form and m_Dir are fresh per test. Dispose closes the form
''' and deletes m_Dir with its contents. Directory.Delete throws when the folder does not exist, so
''' every test must leave m_Dir on disk, either through the files it writes or by creating it
''' outright.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' Message numbers that Send hands to the form's WndProc. BEGIN with wParam 2 carries a window
    ''' handle in lParam, and BEGIN with wParam 0 carries the name's length. SEND_FILE_OR_DIR
    ''' carries one byte of the name, with its index in wParam. END then opens what was received.
    ''' </summary>
    Private Const BEGIN As Integer = &H7FFF, [END] As Integer = &H7FFE, SEND_FILE_OR_DIR As Integer = &H7FFD
    ' A binarized config holding "x=5;": the 0 raP 4 signature, then the root class with one integer property.
    Private Shared ReadOnly BIN() As Byte = {0, &H72, &H61, &H50, 4, 0, 0, 0, 0, 0, 0, 1, 1, 2, 1, &H78, 0, 5, 0, 0, 0}

    ''' <summary>
    ''' Only the name is made here; MakePbo and MakeMission create the folder as a side effect of
    ''' creating folders under it.
    ''' </summary>
    Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The form is never shown; its window handle is created only when Handle is first read, as
    ''' Send and the interrupt test do.
    ''' </summary>
    Private ReadOnly m_Form As New frmMain

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
        Directory.Delete(m_Dir, True)
    End Sub

    ''' <summary>
    ''' Calls a non-public instance method of the form by name. MethodInfo.Invoke copies ByRef
    ''' results back into the args array, which IsSuitableForCompression's message and Send's
    ''' Message rely on.
    ''' </summary>
    Private Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(m_Form, args)
    End Function

    ''' <summary>
    ''' Reads a non-public instance property of the form by name and casts it, which is how the
    ''' controls are reached.
    ''' </summary>
    Private Function Ctl(Of T)(ByVal name As String) As T
        Return CType(GetType(frmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(m_Form), T)
    End Function

    ''' <summary>
    ''' The sender is passed as Nothing, so the handlers exercised here must not depend on it.
    ''' </summary>
    Private Sub Click(ByVal name As String)
        Run(name & "_Click", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The first top-level node of the tree, which SelPBO or SelDir fills, named after the package
    ''' or folder.
    ''' </summary>
    Private Function Root() As TreeNode
        Return Ctl(Of TreeView)("tvw").Nodes(0)
    End Function

    ''' <summary>
    ''' Single throws on zero or several matches, so the text must be unique among the root's direct
    ''' children.
    ''' </summary>
    Private Function Node(ByVal text As String) As TreeNode
        Return Root.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = text)
    End Function

    ''' <summary>
    ''' Sorted so that asserts do not depend on the order the tree lists entries in.
    ''' </summary>
    Private Function Entries() As String()
        Return Root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).OrderBy(Function(s) s).ToArray
    End Function

    ''' <summary>Packs src/init.sqs (compressed), pic.jpg and config.bin into m_Dir/Pack.pbo with Packager's Compressor.</summary>
    Private Function MakePbo() As String
        Dim pk As New PACKAGE_INFO
        pk.PackageFullName = Path.Combine(m_Dir, "Pack.pbo")
        pk.ExtractionPath = Path.Combine(m_Dir, "src")
        ' CreateDirectory also creates m_Dir itself, which Dispose later deletes.
        Directory.CreateDirectory(pk.ExtractionPath)
        Dim names() As String = {"init.sqs", "pic.jpg", "config.bin"}
        Dim data()() As Byte = {Text.Encoding.ASCII.GetBytes("hint ""hello hello hello"""), New Byte() {1, 2, 3}, BIN}
        ' ReDim with upper bound 2 gives the three entries 0 to 2.
        ReDim pk.Files(2)
        For i As Integer = 0 To 2
            File.WriteAllBytes(Path.Combine(pk.ExtractionPath, names(i)), data(i))
            pk.Files(i).PackedFullName = names(i)
            pk.Files(i).Name = names(i)
            ' Only entry 0, init.sqs, is marked for compression; pic.jpg and config.bin are stored
            ' as they are.
            pk.Files(i).Compressed = (i = 0)
        Next
        ' The count CompressFolder returns must equal the three entries; the package lands at
        ' PackageFullName, m_Dir/Pack.pbo.
        Assert.Equal(3, New Compressor(pk).CompressFolder(m_Dir))
        Return pk.PackageFullName
    End Function

    <Fact>
    Public Sub OpenPbo_ListsItsEntries()
        ' The root node takes the package file's name without its extension.
        Run("SelPBO", MakePbo())
        Assert.Equal("Pack", Root.Text)
        Assert.Equal({"config.bin", "init.sqs", "pic.jpg"}, Entries)
        Assert.True(Ctl(Of Button)("btnAction").Enabled)
    End Sub

    <Fact>
    Public Sub Extract_WritesCheckedEntries_DecodesAndLogsOnlyWhenTicked()
        ' Extraction writes into a folder named after the package beside it, here m_Dir/Pack.
        Dim pbo As String = MakePbo(), out As String = Path.Combine(m_Dir, "Pack")
        Run("SelPBO", pbo)
        ' With logging off, the first pass must leave no Pack.pbo.log.
        Ctl(Of CheckBox)("chkLogfile").Checked = False
        Click("btnAction")
        ' Without decoding ticked, config.bin comes out byte for byte and no config.cpp is
        ' written.
        Assert.Equal(BIN, File.ReadAllBytes(Path.Combine(out, "config.bin")))
        Assert.False(File.Exists(Path.Combine(out, "config.cpp")) OrElse File.Exists(pbo & ".log"))

        ' Clearing the output first is what makes the later check that pic.jpg is absent
        ' meaningful.
        Directory.Delete(out, True)
        Ctl(Of CheckBox)("chkLogfile").Checked = True
        Ctl(Of CheckBox)("chkDecodeBins").Checked = True
        ' An unticked entry is skipped on extraction.
        Node("pic.jpg").Checked = False
        Click("btnAction")
        Assert.Equal("hint ""hello hello hello""", File.ReadAllText(Path.Combine(out, "init.sqs")))
        ' With decoding ticked, config.bin is turned into config.cpp text alongside it.
        Assert.Equal("x=5;", File.ReadAllText(Path.Combine(out, "config.cpp")).Trim())
        Assert.False(File.Exists(Path.Combine(out, "pic.jpg")))
        Assert.Contains("Decoding binary file : config.bin .....OK", File.ReadAllText(pbo & ".log"))
    End Sub

    <Fact>
    Public Sub SelDir_TicksCompressibleFiles_PacksIntoParentPboUnderBackslashNames()
        Dim dir As String = Path.Combine(m_Dir, "Miss")
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        File.WriteAllText(Path.Combine(dir, "init.sqs"), "hint ""hello hello hello""")
        File.WriteAllBytes(Path.Combine(dir, "pic.jpg"), {1, 2, 3})
        File.WriteAllText(Path.Combine(dir, "sub", "mission.sqm"), "class Mission {};")
        ' SelDir ticks files whose type suits compression; the .sqs file is ticked and the .jpg is
        ' not.
        Run("SelDir", dir)
        Assert.True(Node("init.sqs").Checked)
        Assert.False(Node("pic.jpg").Checked)
        Click("btnAction")
        Assert.EndsWith("Success", Ctl(Of Label)("lblLastAction").Text)

        Dim pk As New PACKAGE_INFO
        ' Packing a folder writes a package named after the folder beside it: m_Dir/Miss.pbo.
        Assert.True(New Extractor(Path.Combine(m_Dir, "Miss.pbo")).GetPackageInfo(pk))
        ' In stored order init.sqs, pic.jpg and sub's mission.sqm, so the file in the subfolder is
        ' also compressed by default.
        Assert.Equal({True, False, True}, pk.Files.Select(Function(f) f.Compressed).ToArray)
        Run("SelPBO", pk.PackageFullName)
        ' The subfolder file's entry name uses a backslash whatever the platform's separator is.
        Assert.Equal({"init.sqs", "pic.jpg", "sub\mission.sqm"}, Entries)
    End Sub

    ''' <summary>m_Dir/Miss holding init.sqs, pic.jpg, s1/a.sqs and s2/b.sqs.</summary>
    Private Function MakeMission() As String
        Dim dir As String = Path.Combine(m_Dir, "Miss")
        ' Each file's content is its own relative path; Path.Combine gives the platform's
        ' separator on disk.
        For Each f As String In {"init.sqs", "pic.jpg", Path.Combine("s1", "a.sqs"), Path.Combine("s2", "b.sqs")}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, f)))
            File.WriteAllText(Path.Combine(dir, f), f)
        Next
        Return dir
    End Function

    ''' <summary>Each file node's name and check mark, by name.</summary>
    Private Function Marks() As String
        ' A node with no Tag is treated as a folder node, and its children are listed instead of
        ' it; only one level of folders is flattened.
        Dim files As IEnumerable(Of TreeNode) = Root.Nodes.Cast(Of TreeNode).SelectMany(Function(n) If(n.Tag Is Nothing, n.Nodes.Cast(Of TreeNode), {n}))
        Return String.Join(" ", files.Select(Function(n) n.Text & "=" & n.Checked).OrderBy(Function(s) s))
    End Function

    ''' <summary>Clicks Pack; each packed file's name and whether Miss.pbo holds it compressed, by name.</summary>
    Private Function Pack() As String
        ' Each call repacks Miss.pbo from the current marks. Entries are listed by Name, which for
        ' s1/a.sqs reads "a.sqs".
        Click("btnAction")
        Dim pk As New PACKAGE_INFO
        Assert.True(New Extractor(Path.Combine(m_Dir, "Miss.pbo")).GetPackageInfo(pk))
        Return String.Join(" ", pk.Files.Select(Function(f) f.Name & "=" & f.Compressed).OrderBy(Function(s) s))
    End Function

    <Fact>
    Public Sub UncheckFolderThenCheckAllAnsweringNo_KeepsTheFileUncompressedUntilTheRootIsChecked()
        Run("SelDir", MakeMission())
        ' Folder nodes are shown in brackets. Unticking [s1] unticks a.sqs, which is then stored
        ' uncompressed while still packed.
        Node("[s1]").Checked = False
        Assert.Equal("a.sqs=False b.sqs=True init.sqs=True pic.jpg=False", Pack())
        ' The .jpg's question is answered No.
        Dim answer As New Timer With {.Interval = 200}
        ' The WinForms timer ticks on the UI thread inside the modal dialog's message loop.
        ' Setting DialogResult on the last modal form answers No and closes it.
        AddHandler answer.Tick, Sub() Application.OpenForms.Cast(Of Form).Last(Function(f) f.Modal).DialogResult = DialogResult.No
        answer.Start()
        ' Check all asks before marking the .jpg; with No it stays unmarked while the other files
        ' are marked.
        Click("mnucCheckAll")
        answer.Dispose()
        Assert.Equal("a.sqs=True b.sqs=True init.sqs=True pic.jpg=False", Pack())
        ' Ticking the root node directly asks nothing, so pic.jpg is marked as well.
        Root.Checked = True
        Assert.Equal("a.sqs=True b.sqs=True init.sqs=True pic.jpg=True", Pack())
    End Sub

    <Fact>
    Public Sub MarksAfterAPack_ChangeTheirOwnFile()
        Run("SelDir", MakeMission())
        ' The first pack gives the default marks: every file except the .jpg is compressed.
        Pack()
        ' After a pack, a mark change must affect only its own file.
        Node("init.sqs").Checked = False
        Assert.Equal("a.sqs=True b.sqs=True init.sqs=False pic.jpg=False", Pack())
        Node("init.sqs").Checked = True
        ' Once re-ticked, the package's flags match the tree's marks again.
        Assert.Equal(Marks, Pack())
    End Sub

    <Fact>
    Public Sub Interrupt_StopsExtractionAfterTheCurrentFile()
        Dim pbo As String = MakePbo()
        Run("SelPBO", pbo)
        ' The click waits in the message queue until the extraction's first step lets it through.
        m_Form.Handle.ToInt32()
        ' The posted click runs only when the extraction pumps messages, after its first file.
        m_Form.BeginInvoke(New MethodInvoker(Sub() Click("btnInterrupt")))
        Click("btnAction")
        ' Exactly one file reaches the output folder before the interruption takes effect.
        Assert.Single(Directory.GetFiles(Path.Combine(m_Dir, "Pack")))
        Assert.EndsWith("Some errors has been found.Check the log file.", Ctl(Of Label)("lblLastAction").Text)
    End Sub

    <Fact>
    Public Sub UncheckAllThenCheckAll_SetsEveryNode()
        Run("SelPBO", MakePbo())
        Click("mnucUncheckAll")
        Assert.DoesNotContain(Root.Nodes.Cast(Of TreeNode).Append(Root), Function(n) n.Checked)
        Click("mnucCheckAll")
        Assert.All(Root.Nodes.Cast(Of TreeNode).Append(Root), Sub(n) Assert.True(n.Checked))
    End Sub

    <Fact>
    Public Sub Form_TakesItsIconFromTheResx()
        ' Nothing else creates m_Dir in this test, and Dispose's delete needs it to exist.
        Directory.CreateDirectory(m_Dir)
        Assert.Equal(16, m_Form.Icon.Width)
    End Sub

    <Fact>
    Public Sub IsSuitableForCompression_RefusesMediaArchivesAndPackages()
        Directory.CreateDirectory(m_Dir)
        ' Mixed case (BMP, Pbo) checks that the extension match ignores case.
        For Each ext As String In {"jpg", "BMP", "gif", "paa", "pac", "wav", "mp3", "ogg", "zip", "rar", "cab", "exe", "Pbo"}
            ' The second argument is filled in through ByRef with the question text.
            Dim args() As Object = {"a." & ext, ""}
            Assert.False(CBool(Run("IsSuitableForCompression", args)), ext)
            Assert.EndsWith("Do you still want to mark this file for OFP compression ?", CStr(args(1)))
        Next
        Assert.True(CBool(Run("IsSuitableForCompression", "init.sqs", "")))
    End Sub

    <Fact>
    Public Sub DamagedPackage_ExtractionLogsTheHeaderError()
        Dim pbo As String = MakePbo()
        Run("SelPBO", pbo)
        ' The listing was already read by SelPBO, so only the extraction meets the damaged header.
        Using fs As New FileStream(pbo, FileMode.Open)
            fs.Position = 1
            fs.WriteByte(0)
        End Using
        Click("btnAction")
        Assert.Contains("The file header is missing or corrupted or of an unknown format.", File.ReadAllText(pbo & ".log"))
        Assert.EndsWith("Some errors has been found.Check the log file.", Ctl(Of Label)("lblLastAction").Text)
    End Sub

    Private Function Send(ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
        ' Message is a structure. WndProc takes it ByRef, so the result it sets is read back from
        ' args(0) after Invoke.
        Dim args() As Object = {Message.Create(m_Form.Handle, msg, New IntPtr(wParam), lParam)}
        Run("WndProc", args)
        Return CType(args(0), Message).Result.ToInt32
    End Function

    <Fact>
    Public Sub WndProc_OpensThePackageTheEditorSends()
        Dim pbo As String = MakePbo()
        ' goHwndOwner is a shared field of modStartUp, reached through the form's assembly.
        Dim owner As FieldInfo = GetType(frmMain).Assembly.GetType("PBOManager.modStartUp").GetField("goHwndOwner")
        Using editor As New Form
            Try
                ' OpenPBOManager sends its handle (SEND_HANDLE), then SendFileOrDirNameToWndProc the name (FILE_SEND).
                Assert.Equal(1, Send(BEGIN, 2, editor.Handle))
                Assert.Equal(editor.Handle, CType(owner.GetValue(Nothing), IntPtr))
                Dim bytes() As Byte = Text.Encoding.Default.GetBytes(pbo)
                ' Announces the name's length before its bytes arrive.
                Assert.Equal(1, Send(BEGIN, 0, New IntPtr(pbo.Length)))
                For i As Integer = 0 To bytes.GetUpperBound(0)
                    ' The name is sent one byte per message, with the byte's index in wParam and
                    ' its value in lParam.
                    Assert.Equal(1, Send(SEND_FILE_OR_DIR, i, New IntPtr(bytes(i))))
                Next
                Try
                    ' END opens the assembled name as a package, filling the tree.
                    Assert.Equal(1, Send([END], 0, IntPtr.Zero))
                Catch ex As TargetInvocationException When TypeOf ex.InnerException Is TypeLoadException
                    ' SetForegroundWindow (user32) runs after the package is opened; it needs the stubs/win32 stand-in.
                End Try
                Assert.Equal({"config.bin", "init.sqs", "pic.jpg"}, Entries)
            Finally
                ' Reset so later tests do not see the handle of a form disposed here.
                owner.SetValue(Nothing, IntPtr.Zero)
            End Try
        End Using
    End Sub

End Class
