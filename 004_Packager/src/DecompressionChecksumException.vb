Option Compare Binary
Option Explicit On
Option Strict On

''' -----------------------------------------------------------------------------
''' Project	 : OFP DTE
''' Class	 : DecompressionChecksumException
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This exception is thrown when the checksum of the decompressed data does
''' not match the expected value.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class DecompressionChecksumException
    Inherits Exception

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' default constructor
    ''' </summary>
    ''' <param name="message">checksum error text</param>
    ''' <param name="fileName">the binary file being parsed</param>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal message As String, ByVal fileName As String)
        ' The caller supplies the checksum text. Source is set to the parsed file's name so
        ' handlers can tell which file failed.
        MyBase.New(message)
        Me.Source = fileName
    End Sub

End Class
