' Stand-in for the Windows Scripting Runtime (scrrun.dll, a COM library) Dictionary: the members the
' project calls, in plain managed code. Keys keep their insertion order; TextCompare matches keys
' without regard to case.
Imports System.Collections.Specialized

Public Enum CompareMethod
    BinaryCompare = 0
    TextCompare = 1
End Enum

Public Class DictionaryClass
    Private m_Items As New OrderedDictionary
    Private m_CompareMode As CompareMethod = CompareMethod.BinaryCompare

    ''' <summary>
    ''' Set while the dictionary is empty, as with the COM Dictionary.
    ''' </summary>
    Public Property CompareMode() As CompareMethod
        Get
            Return m_CompareMode
        End Get
        Set(ByVal Value As CompareMethod)
            If m_Items.Count > 0 Then Throw New InvalidOperationException("CompareMode can be set only on an empty dictionary.")
            m_CompareMode = Value
            If Value = CompareMethod.TextCompare Then
                m_Items = New OrderedDictionary(StringComparer.CurrentCultureIgnoreCase)
            Else
                m_Items = New OrderedDictionary
            End If
        End Set
    End Property

    ''' <summary>
    ''' Throws when the key is already there.
    ''' </summary>
    Public Sub Add(ByVal Key As Object, ByVal Item As Object)
        m_Items.Add(Key, Item)
    End Sub

    Public Function Exists(ByVal Key As Object) As Boolean
        Return m_Items.Contains(Key)
    End Function

    ''' <summary>
    ''' Setting a key that is not there adds it.
    ''' </summary>
    Default Public Property Item(ByVal Key As Object) As Object
        Get
            Return m_Items(Key)
        End Get
        Set(ByVal Value As Object)
            m_Items(Key) = Value
        End Set
    End Property

    ''' <summary>
    ''' The values in the order their keys were added.
    ''' </summary>
    Public Function Items() As Object()
        Dim values(m_Items.Count - 1) As Object
        m_Items.Values.CopyTo(values, 0)
        Return values
    End Function
End Class
