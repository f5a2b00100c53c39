' Holds three Integer positions, cpFirst, cpBody and cpLast, which the constructor sets in one
' call; the structure itself never checks any order among them.
Namespace CPPReader
    Public Structure CLASSRANGE
        Public cpFirst As Integer
        Public cpBody As Integer
        Public cpLast As Integer

        Public Sub New(ByVal cpFirst As Integer, ByVal cpBody As Integer, ByVal cpLast As Integer)
            Me.cpFirst = cpFirst
            Me.cpBody = cpBody
            Me.cpLast = cpLast
        End Sub
    End Structure
End Namespace
