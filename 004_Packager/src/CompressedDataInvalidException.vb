' Exception carrying only a caller-supplied message, signalling invalid compressed data.
Option Compare Binary
Option Explicit On
Option Strict On

Public Class CompressedDataInvalidException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
