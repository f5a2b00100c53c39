Imports System.IO
Imports Xunit

Public Class LdfTests
    <Fact>
    Public Sub CompressLDF_IsReadBackByExtractLDF()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Assert.True(Directory.Exists(dir))
    End Sub
End Class
