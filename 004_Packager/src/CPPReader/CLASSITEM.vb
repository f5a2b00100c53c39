' One class-body member: its name, kind, and scalar value or element array.
Option Explicit On 
Option Strict On

Namespace CPPReader
Public Class CLASSITEM
    Public Type As CLASS_ITEM_TYPES
    Public Name As String
    Public Value As ARRAYELEMENT
    Public Elements As ARRAYELEMENT()
End Class
End Namespace
