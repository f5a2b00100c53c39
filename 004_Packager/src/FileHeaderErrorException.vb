Option Compare Binary
Option Explicit On
Option Strict On

''' -----------------------------------------------------------------------------
''' Project	 : OFP DTE
''' Class	 : FileHeaderErrorException
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' This exception is thrown when the file header shows some discrepancy from
''' the expected format.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class FileHeaderErrorException
    Inherits Exception

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' default constructor
    ''' </summary>
    ''' <param name="fileName">the binary file being parsed</param>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal fileName As String)
        MyBase.New("The file header is missing or corrupted or of an unknown format.")
        ' Source holds the parsed file instead of the usual application or object name, so
        ' handlers read the file name there.
        Me.Source = fileName
    End Sub

End Class
