' Keeps the nested classes of one ClassNode in a 1-based VB Collection plus a Hashtable from
' upper-cased class name to position, so class names are unique regardless of case. CPPParser adds
' a class here only after its closing brace is read, and resolves a base-class name by walking up
' ParentNode links, testing NameExists and then reading the string indexer. Any removal renumbers
' the positions that follow through ShiftIndexesAfter.
Option Explicit On 
Option Strict On

Namespace CPPReader
Public Class ClassNodesCollection
    Private m_Owner As ClassNode

    Private m_Nodes As New Collection
    Private m_InnerHashTable As New Hashtable

    Public Sub New(ByVal ownerNode As ClassNode)
        m_Owner = ownerNode
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Nodes.Count
        End Get
    End Property

    Default Public ReadOnly Property Node(ByVal index As Integer) As ClassNode
        Get
            ' Out-of-range positions, including the -1 that GetNodeIndex gives for an unknown
            ' name, yield Nothing.
            If index < 1 OrElse index > m_Nodes.Count Then
                Return Nothing
            End If

            Return DirectCast(m_Nodes(index), ClassNode)
        End Get
    End Property

    Default Public ReadOnly Property Node(ByVal nodeName As String) As ClassNode
        Get
            ' An unknown name reaches the range check above as -1 and so returns Nothing.
            Return Me.Node(GetNodeIndex(nodeName))
        End Get
    End Property

    Public ReadOnly Property Owner() As ClassNode
        Get
            Return m_Owner
        End Get
    End Property

    Public Function AddNew(ByVal className As String) As ClassNode
        ' The constructor makes this collection's owner the new node's ParentNode.
        Dim oNode As New ClassNode(m_Owner)
        oNode.Name = className
        ' Add returns the new count, which is the appended node's position, so the node is read
        ' back from there.
        Return DirectCast(m_Nodes(Add(oNode)), ClassNode)
    End Function

    Public Function Add(ByVal theNode As ClassNode) As Integer
        If theNode.Name Is Nothing OrElse theNode.Name.Length = 0 Then
            Throw New ArgumentNullException("node.Name")
        ElseIf NameExists(theNode.Name.ToUpper()) Then
            Throw New ArgumentException("The name of the given node (class) already exists in this collection.", "node")
        End If

        m_Nodes.Add(theNode)
        ' After the append, Count equals the new node's 1-based position.
        m_InnerHashTable.Add(theNode.Name.ToUpper(), m_Nodes.Count)
        Return m_Nodes.Count
    End Function

    Public Function AllNames() As String()
        Dim nResult(0 To m_Nodes.Count - 1) As String
        Dim i As Integer

        For i = 1 To m_Nodes.Count
            nResult(i - 1) = DirectCast(m_Nodes.Item(i), ClassNode).Name
        Next i

        Return nResult
    End Function

    Public Sub Remove(ByVal index As Integer)
        If index < 1 Then Exit Sub
        If index > m_Nodes.Count Then Exit Sub
        Dim oNode As ClassNode = DirectCast(m_Nodes.Item(index), ClassNode)

        m_InnerHashTable.Remove(oNode.Name.ToUpper())
        m_Nodes.Remove(index)
        ShiftIndexesAfter(index)

        oNode = Nothing
        GC.Collect()
    End Sub

    Public Sub Remove(ByVal nodeName As String)
        Dim nIndex As Integer = GetNodeIndex(nodeName)
        If nIndex = -1 Then Exit Sub

        ' The table key is the upper-cased name, matching how Add stored it.
        m_InnerHashTable.Remove(nodeName.ToUpper())
        m_Nodes.Remove(nIndex)
        ShiftIndexesAfter(nIndex)

        GC.Collect()
    End Sub

    Public Sub Remove(ByVal theNode As ClassNode)
        Remove(theNode.Name)
    End Sub

    Private Sub ShiftIndexesAfter(ByVal index As Integer)
        ' Keys are copied to an array first so that values can be changed during the loop without
        ' enumerating the live Keys collection.
        Dim keys(m_InnerHashTable.Count - 1) As Object
        m_InnerHashTable.Keys.CopyTo(keys, 0)
        For Each key As Object In keys
            Dim n As Integer = CInt(m_InnerHashTable(key))
            ' Lowers every stored position above the removed one; for example, after removing 2,
            ' positions 3 and 4 become 2 and 3.
            If n > index Then m_InnerHashTable(key) = n - 1
        Next
    End Sub

    Public Sub Clear()
        ' The bound is fixed at the start, so node 1 is removed Count times, which empties the
        ' collection.
        For i As Integer = 1 To m_Nodes.Count
            m_Nodes.Remove(1)
        Next i
        m_InnerHashTable.Clear()
    End Sub

    Public Function NameExists(ByVal nodeName As String) As Boolean
        Return m_InnerHashTable.ContainsKey(nodeName.ToUpper())
    End Function

    Public Function GetNodeByName(ByVal nodeName As String) As ClassNode
        Dim sToSearch As String = nodeName.ToUpper()

        If NameExists(sToSearch) Then
            Return DirectCast(m_Nodes.Item(CInt(m_InnerHashTable.Item(sToSearch))), ClassNode)
        End If

        Return Nothing
    End Function

    Public Function GetNodeIndex(ByVal nodeName As String) As Integer
        Dim sToSearch As String = nodeName.ToUpper()

        If NameExists(sToSearch) Then
            ' The stored value is the node's 1-based position in m_Nodes.
            Return CInt(m_InnerHashTable.Item(sToSearch))
        End If

        Return -1

    End Function

    Public Function GetNodeIndex(ByVal theNode As ClassNode) As Integer
        Return GetNodeIndex(theNode.Name)

    End Function

End Class
End Namespace
