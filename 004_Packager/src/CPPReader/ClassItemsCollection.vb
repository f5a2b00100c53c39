' Keeps one class node's items in a 1-based VB Collection, in insertion order, alongside a
' Hashtable that maps each item's upper-cased name to its current position in that Collection.
' Every lookup by name goes through the table, so item names must be non-empty and are unique
' without regard to case. Each add and removal has to update both structures together, and a
' removal must renumber the entries that follow or later lookups would land on the wrong item.
Option Explicit On
Option Strict On

Namespace CPPReader
Public Class ClassItemsCollection
    Private m_Owner As ClassNode
    Private m_Items As New Collection
    ''' <summary>
    ''' Key is the upper-cased item name; value is the item's 1-based position in m_Items.
    ''' </summary>
    Private m_InnerHashTable As New Hashtable

    Sub New(ByVal ownerNode As ClassNode)
        m_Owner = ownerNode
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    ''' <summary>
    ''' index is 1-based, as in the underlying VB Collection.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CLASSITEM
        Get
            Return DirectCast(m_Items.Item(index), CLASSITEM)
        End Get
    End Property

    Public ReadOnly Property Owner() As ClassNode
        Get
            Return m_Owner
        End Get
    End Property


    Public Function AddNew(ByVal itemType As CLASS_ITEM_TYPES, ByVal itemName As String) As CLASSITEM
        Dim oItem As New CLASSITEM
        oItem.Type = itemType
        oItem.Name = itemName

        ' Add returns the new count, which is the position of the item just appended, so the item
        ' is read back from there.
        Return DirectCast(m_Items(Add(oItem)), CLASSITEM)
    End Function

    Public Function Add(ByVal theItem As CLASSITEM) As Integer
        ' Names are compared upper-cased, so adding "Size" after "SIZE" throws ArgumentException.
        If theItem.Name Is Nothing OrElse theItem.Name.Length = 0 Then
            Throw New ArgumentNullException("item.Name")
        ElseIf NameExists(theItem.Name.ToUpper()) Then
            Throw New ArgumentException("The name of the given item already exists in this collection.", "item")
        End If

        m_Items.Add(theItem)
        ' Right after the append, Count equals the new item's position; for example, the third
        ' item added is stored as 3.
        m_InnerHashTable.Add(theItem.Name.ToUpper(), m_Items.Count)

        Return m_Items.Count
    End Function

    Public Function AllNames() As String()
        ' An empty collection gives a zero-length array, since the bounds are 0 To -1.
        Dim nResult(0 To m_Items.Count - 1) As String
        Dim i As Integer

        For i = 1 To m_Items.Count
            nResult(i - 1) = DirectCast(m_Items.Item(i), CLASSITEM).Name
        Next i

        Return nResult
    End Function

    Public Sub Remove(ByVal index As Integer)
        If index < 1 Then Exit Sub
        If index > m_Items.Count Then Exit Sub
        Dim oItem As CLASSITEM = DirectCast(m_Items.Item(index), CLASSITEM)

        m_InnerHashTable.Remove(oItem.Name.ToUpper())
        m_Items.Remove(index)

        ' Every item after the removed one moved down by one; for example, removing 2 of 4 resets
        ' the table entries of the old 3 and 4 to 2 and 3.
        For i As Integer = index To m_Items.Count
            m_InnerHashTable.Item(DirectCast(m_Items.Item(i), CLASSITEM).Name.ToUpper()) = i
        Next i

        oItem = Nothing
        GC.Collect()
    End Sub

    Public Sub Remove(ByVal itemName As String)
        Dim nIndex As Integer = GetItemIndex(itemName)
        ' An unknown name is ignored; -1 is GetItemIndex's not-found value.
        If nIndex = -1 Then Exit Sub

        Remove(nIndex)
    End Sub

    Public Sub Remove(ByVal theItem As CLASSITEM)
        Remove(theItem.Name)
    End Sub

    Public Sub Clear()
        ' The bound is fixed when the loop starts, so item 1 is removed Count times and the
        ' collection empties from the front.
        For i As Integer = 1 To m_Items.Count
            Dim oItem As CLASSITEM
            oItem = DirectCast(m_Items.Item(1), CLASSITEM)

            m_InnerHashTable.Remove(oItem.Name.ToUpper())
            m_Items.Remove(1)

            oItem = Nothing
        Next i

        GC.Collect()
    End Sub

    Public Function NameExists(ByVal itemName As String) As Boolean
        ' Upper-casing here as well means callers that already upper-cased the name get the same
        ' result.
        Return m_InnerHashTable.ContainsKey(itemName.ToUpper())
    End Function

    Public Function GetItemByName(ByVal itemName As String) As CLASSITEM
        Dim sToSearch As String = itemName.ToUpper()
        Dim oResult As CLASSITEM = Nothing

        If NameExists(sToSearch) Then
            oResult = DirectCast(m_Items.Item(CInt(m_InnerHashTable.Item(sToSearch))), CLASSITEM)
        End If

        Return oResult
    End Function

    Public Function GetItemIndex(ByVal itemName As String) As Integer
        Dim sToSearch As String = itemName.ToUpper()
        Dim nResult As Integer = -1

        If NameExists(sToSearch) Then
            ' The stored value is the 1-based position; -1 is returned when the name is absent.
            nResult = CInt(m_InnerHashTable.Item(sToSearch))
        End If

        Return nResult
    End Function

    Public Function GetItemIndex(ByVal theItem As CLASSITEM) As Integer
        Return GetItemIndex(theItem.Name)
    End Function

End Class
End Namespace
