Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' modStartUp's start-up steps, reached by reflection (the module is Friend): a new CUIProperties,
''' then LoadDictionaries on the keyword, macro and command help files.
''' </summary>
Public Class StartUpTests
    ''' <summary>
    ''' modStartUp is Friend, so it is found by name in the assembly of the public CUIProperties.
    ''' </summary>
    Private Shared ReadOnly StartUp As Type = GetType(OFPMDE.CUIProperties).Assembly.GetType("OFPMDE.modStartUp")

    Friend Shared Function Field(ByVal name As String) As FieldInfo
        ' Module globals are static fields of any visibility.
        Return StartUp.GetField(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
    End Function

    Friend Shared Function LoadDictionaries(ByVal sLdfFile As String) As Boolean
        ' A new CUIProperties goes into UI, then the keyword file path into LDF_FILE, both before
        ' the private LoadDictionaries runs.
        Field("UI").SetValue(Nothing, New OFPMDE.CUIProperties)
        Field("LDF_FILE").SetValue(Nothing, sLdfFile)
        ' The procedure's Boolean outcome is handed back as the test's pass or fail signal.
        Return CBool(StartUp.GetMethod("LoadDictionaries", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing))
    End Function

    <Fact>
    Public Sub ShippedFiles_LoadKeywordsMacrosAndCommandHelp()
        ' The shipped files are copied beside this assembly, as beside OFPMDE.exe.
        Dim sDir As String = Path.GetDirectoryName(GetType(StartUpTests).Assembly.Location)
        ' Only the command reference path is set here; the keyword file is passed to
        ' LoadDictionaries.
        Field("COMREF_FILE").SetValue(Nothing, Path.Combine(sDir, "Help", "ComRef", "Data", "comref.xml"))
        Assert.True(LoadDictionaries(Path.Combine(sDir, "Data", "kwddef.ldf")))

        Assert.True(CType(Field("KwdDictSQS").GetValue(Nothing), Scripting.DictionaryClass).Exists("SETDAMMAGE"))
        Assert.True(CType(Field("KwdDictEXT").GetValue(Nothing), Scripting.DictionaryClass).Exists("RESPAWNDELAY"))
        Assert.True(CType(Field("KwdDictCPP").GetValue(Nothing), Scripting.DictionaryClass).Exists("CFGPATCHES"))
        Dim macros As TreeNode = CType(Field("MacrosNode").GetValue(Nothing), TreeNode)
        Assert.Equal("EXT constants", macros.Nodes(0).Text)
        Assert.Equal("CPP constants", macros.Nodes(1).Text)
        ' The third CPP constant is public, tagged 2.
        Assert.Equal("public", macros.Nodes(1).Nodes(2).Text)
        Assert.Equal("2", macros.Nodes(1).Nodes(2).Tag)
        Dim cmds As Object = Field("BisCmds").GetValue(Nothing)
        Assert.True(CBool(cmds.CommandExists("hint")))
        ' The command help holds an example text for each command.
        Assert.Equal("player setDammage 0.5", CStr(cmds.Item("setDammage").example))
    End Sub

    <Fact>
    Public Sub BadKeywordFile_FailsTheStart()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        ' A keyword twice in one block makes the dictionary refuse it.
        File.WriteAllText(Path.Combine(dir, "kwddef.txt"), "<SQS>" & vbCrLf & "hint" & vbCrLf & "Hint" & vbCrLf & "</SQS>" & vbCrLf)
        ' The packager's compressor packs the text file into kwddef.ldf in the same folder.
        Dim pki As New Packager.modGlb.PACKAGE_INFO
        pki.PackageFullName = Path.Combine(dir, "kwddef.ldf")
        pki.ExtractionPath = dir
        ReDim pki.Files(0)
        pki.Files(0).PackedFullName = "kwddef.txt"
        Assert.True(New Packager.Compressor(pki).CompressLDF(dir))

        ' The duplicated keyword fails the load.
        Assert.False(LoadDictionaries(pki.PackageFullName))
        ' A missing LDF fails the load as well.
        Assert.False(LoadDictionaries(Path.Combine(dir, "missing.ldf")))
    End Sub
End Class
