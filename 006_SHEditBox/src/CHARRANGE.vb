' Plain value types: a span with exclusive cpMax, since decoding takes cpMax - cpMin bytes; a
' colored span with its text; and a line with two offsets.
Option Strict On
Option Explicit On

Imports SHEditBox.CSH_COLORS.COLOR_TYPES
Imports Scripting

Public Structure CHARRANGE
    Public cpMin As Integer
    Public cpMax As Integer
End Structure

Public Structure COLOR_RANGE
    Public ChRg As CHARRANGE
    Public Color As CSH_COLORS.COLOR_TYPES
    Public Chars() As Char
End Structure

Public Structure ERROR_RANGE
    Public LineID As Integer
    Public StartCharOffset As Integer
    Public EndCharOffset As Integer
End Structure
