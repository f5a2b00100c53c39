Imports System.IO
Imports System.Text
Imports Xunit
Imports Packager

' Packs, lists, extracts and decodes files the tests write to a temp folder.
Public Class PackagerTests

    ''' <summary>
    ''' Forty near-identical item lines give the compressed entry plenty of repetition.
    ''' </summary>
    Private Shared ReadOnly Sqm As String = "class Mission" & vbLf & "{" & vbLf & String.Join("", Enumerable.Range(0, 40).Select(Function(i) "    class Item" & i & " { side=""WEST""; vehicle=""SoldierWB""; };" & vbLf)) & "};" & vbLf
    Private Shared ReadOnly Sqs As String = "; init" & vbLf & "_x = 1" & vbLf & "exit" & vbLf
    ''' <summary>
    ''' The entry name uses a backslash, while on disk the file sits in src/scripts.
    ''' </summary>
    Private Shared ReadOnly Names As String() = {"mission.sqm", "scripts\init.sqs"}

    ''' <summary>
    ''' Each call makes a new random folder, so tests do not share files; the folders are not
    ''' removed.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' Packs root/src (mission.sqm compressed, scripts\init.sqs stored) into root/mission.pbo.
    Private Shared Function Pack(root As String) As String
        Dim src As String = Path.Combine(root, "src")
        Directory.CreateDirectory(Path.Combine(src, "scripts"))
        File.WriteAllText(Path.Combine(src, "mission.sqm"), Sqm)
        File.WriteAllText(Path.Combine(src, "scripts", "init.sqs"), Sqs)
        ' ExtractionPath is the folder the entries are read from, which is src here.
        Dim pki As New PACKAGE_INFO With {.PackageFullName = Path.Combine(root, "mission.pbo"), .ExtractionPath = src}
        pki.Files = {New PACKED_FILE_INFO With {.PackedFullName = Names(0), .Compressed = True, .FileTimeStamp = 1200000000},
                     New PACKED_FILE_INFO With {.PackedFullName = Names(1)}}
        ' Both entries must be packed. The second keeps default flags, so it is stored
        ' uncompressed and without a timestamp.
        Assert.Equal(2, New Compressor(pki).CompressFolder(root))
        Return pki.PackageFullName
    End Function

    <Fact>
    Public Sub CompressFolder_IsListedAndExtractedByteForByte()
        Dim root As String = TempDir()
        Dim pbo As String = Pack(root)
        Dim info As New PACKAGE_INFO, errs As String() = Nothing, anyError As Boolean
        Assert.True(New Extractor(pbo).GetPackageInfo(info))
        ' Entries are listed in the order they were packed, with their backslash names.
        Assert.Equal(Names, info.Files.Select(Function(f) f.PackedFullName))
        Assert.Equal({True, False}, info.Files.Select(Function(f) f.Compressed))
        ' Extracts into root/mission, named after the package, and turns scripts\init.sqs into a
        ' nested folder.
        Assert.Equal(2, New Extractor(pbo).ExtractFiles(info, errs, anyError))
        ' errs is filled through ByRef and shown as the failure message.
        Assert.False(anyError, String.Join(vbLf, errs))
        Assert.Equal(File.ReadAllBytes(Path.Combine(root, "src", "mission.sqm")), File.ReadAllBytes(Path.Combine(root, "mission", "mission.sqm")))
        Assert.Equal(File.ReadAllBytes(Path.Combine(root, "src", "scripts", "init.sqs")), File.ReadAllBytes(Path.Combine(root, "mission", "scripts", "init.sqs")))
    End Sub

    ' Its first code word reaches back into the spaces that stand before the data.
    <Fact>
    Public Sub CompressedEntryBeginningWithARepeatedPair_IsExtractedByteForByte()
        Dim root As String = TempDir(), src As String = Path.Combine(root, "src")
        Directory.CreateDirectory(src)
        ' The file opens with the repeated pair "a ", which the comment above refers to.
        File.WriteAllText(Path.Combine(src, "a.sqs"), "a a a a" & vbLf & "exit" & vbLf)
        Dim pki As New PACKAGE_INFO With {.PackageFullName = Path.Combine(root, "a.pbo"), .ExtractionPath = src,
                                          .Files = {New PACKED_FILE_INFO With {.PackedFullName = "a.sqs", .Compressed = True}}}
        Assert.Equal(1, New Compressor(pki).CompressFolder(root))
        Dim info As New PACKAGE_INFO, errs As String() = Nothing, anyError As Boolean
        ' The listing is needed to extract; its return value is not checked here.
        Call New Extractor(pki.PackageFullName).GetPackageInfo(info)
        Assert.Equal(1, New Extractor(pki.PackageFullName).ExtractFiles(info, errs, anyError))
        Assert.False(anyError, String.Join(vbLf, errs))
        Assert.Equal(File.ReadAllBytes(Path.Combine(src, "a.sqs")), File.ReadAllBytes(Path.Combine(root, "a", "a.sqs")))
    End Sub

    <Fact>
    Public Sub CompressLDF_IsReadBackByExtractLDF()
        Dim root As String = TempDir()
        Dim text As String = "<SQS>" & vbLf & "goto" & vbLf & "exit" & vbLf & "</SQS>" & vbLf & "<MACROS_CPP>" & vbLf & "ECHO" & vbTab & "echo text" & vbLf & "</MACROS_CPP>" & vbLf
        File.WriteAllText(Path.Combine(root, "kwddef.txt"), text)
        Dim pki As New PACKAGE_INFO With {.PackageFullName = Path.Combine(root, "kwddef.ldf"), .ExtractionPath = root,
                                          .Files = {New PACKED_FILE_INFO With {.PackedFullName = "kwddef.txt"}}}
        ' A single text file is packed into an .ldf package rather than a .pbo.
        Assert.True(New Compressor(pki).CompressLDF(root))
        ' ExtractLDF returns the unpacked text itself, which must match the original exactly.
        Assert.Equal(text, New Extractor(pki.PackageFullName).ExtractLDF())
    End Sub

    ' A binarized config: signature, 3 skipped bytes, the root class (word 0 = "", no base, 2 entries), then
    ' entries as type (0 class, 1 property, 2 array), value type (0 string, 1 single, 2 int), dictionary words (id, text, 0).
    <Fact>
    Public Sub DecodeBIN_WritesTheConfigText()
        Dim bin As String = Path.Combine(TempDir(), "config.bin")
        Dim b As New List(Of Byte) From {0, &H72, &H61, &H50, 4, 0, 0, 0, 0, 0, 0, 2}
        ' Appends one dictionary word: its id byte, then the ASCII text, then a terminating NUL.
        Dim word = Sub(id As Byte, s As String) b.AddRange({id}.Concat(Encoding.ASCII.GetBytes(s & vbNullChar)))
        b.AddRange({1, 2}) : word(1, "version") : b.AddRange(BitConverter.GetBytes(12))   ' version=12
        b.Add(0) : word(2, "CfgTest") : b.AddRange({0, 2})    ' class CfgTest, no base, 2 entries
        b.AddRange({1, 0}) : word(3, "name") : word(4, "Test")
        b.Add(2) : word(5, "pos") : b.AddRange({3, 2}) : b.AddRange(BitConverter.GetBytes(1))   ' pos[] of 3: int 1, single 0.5, string "a"
        b.Add(1) : b.AddRange(BitConverter.GetBytes(0.5F)) : b.Add(0) : word(6, "a")
        File.WriteAllBytes(bin, b.ToArray)
        ' DecodeBIN writes the text beside the input with the extension changed to .cpp.
        Assert.True(New Extractor(bin).DecodeBIN(bin))
        Dim nl As String = Environment.NewLine
        ' The expected text prints the Single with six decimals, quotes strings, tab-indents class
        ' members and ends lines with Environment.NewLine.
        Assert.Equal("version=12;" & nl & "class CfgTest" & nl & "{" & nl & vbTab & "name=""Test"";" & nl & vbTab & "pos[]={1,0.500000,""a""};" & nl & "};" & nl,
                     File.ReadAllText(Path.ChangeExtension(bin, ".cpp")))
    End Sub

    <Fact>
    Public Sub DamagedHeader_GivesFileHeaderError()
        Dim pbo As String = Pack(TempDir())
        Dim bytes As Byte() = File.ReadAllBytes(pbo)
        ' Changing byte 1 makes the header unrecognisable.
        bytes(1) = AscW("x"c)
        File.WriteAllBytes(pbo, bytes)
        Dim info As New PACKAGE_INFO
        Assert.False(New Extractor(pbo).GetPackageInfo(info))
        ' A failed listing leaves the type UNKNOWN. The error text is the same as that of
        ' FileHeaderErrorException for the same path.
        Assert.Equal(PACKAGE_TYPES.UNKNOWN, info.PackageType)
        Assert.Equal(New FileHeaderErrorException(pbo).Message, info.ErrorMessage)
    End Sub

    <Fact>
    Public Sub AlteredCompressedEntry_IsReported()
        Dim root As String = TempDir()
        Dim pbo As String = Pack(root)
        Dim info As New PACKAGE_INFO, errs As String() = Nothing, anyError As Boolean
        Call New Extractor(pbo).GetPackageInfo(info)
        Dim bytes As Byte() = File.ReadAllBytes(pbo)
        ' The listing must be read first, as HeaderLength marks where entry data starts;
        ' mission.sqm is the first entry.
        bytes(info.HeaderLength + 1) = AscW("k"c)    ' the first literal of mission.sqm: "class" becomes "klass"
        File.WriteAllBytes(pbo, bytes)
        ' Extraction still runs to the end; the damage shows up as a checksum warning in errs and
        ' sets anyError.
        Call New Extractor(pbo).ExtractFiles(info, errs, anyError)
        Assert.True(anyError)
        Assert.Contains(errs, Function(e) e.StartsWith("Warning : mission.sqm file checksum failed"))
    End Sub

End Class
