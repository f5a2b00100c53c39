' Stand-in for the Windows Scripting Runtime (scrrun.dll, a COM library) FileSystemObject: the one
' member the project calls, CopyFolder, in plain managed code.
Imports System.IO

Public Class FileSystemObjectClass
    ''' <summary>
    ''' Copies the folder Source with its files and subfolders. A Destination that ends with a path
    ''' separator receives the folder under its own name; otherwise Destination is the copy's name.
    ''' Existing files are replaced only when OverWriteFiles is set. A folder can't be copied into
    ''' itself.
    ''' </summary>
    Public Sub CopyFolder(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
        Dim src As New DirectoryInfo(Source)
        If Not src.Exists Then Throw New DirectoryNotFoundException("Path not found: " & Source)
        If Destination.EndsWith("\") OrElse Destination.EndsWith("/") Then
            Destination = Path.Combine(Destination.TrimEnd("\"c, "/"c), src.Name)
        End If
        Dim dst As New DirectoryInfo(Destination)
        Dim srcPath As String = src.FullName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If (dst.FullName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar).StartsWith(srcPath) Then
            Throw New IOException("Permission denied: can't copy " & Source & " into itself.")
        End If
        CopyTree(src, dst, OverWriteFiles)
    End Sub

    Private Sub CopyTree(ByVal src As DirectoryInfo, ByVal dst As DirectoryInfo, ByVal bOverwrite As Boolean)
        dst.Create()
        For Each f As FileInfo In src.GetFiles()
            f.CopyTo(Path.Combine(dst.FullName, f.Name), bOverwrite)
        Next
        For Each d As DirectoryInfo In src.GetDirectories()
            CopyTree(d, New DirectoryInfo(Path.Combine(dst.FullName, d.Name)), bOverwrite)
        Next
    End Sub
End Class
