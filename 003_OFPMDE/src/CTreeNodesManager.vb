' Replaces a TreeView's nodes with a new set while keeping the user's place in it. RootNodeOf
' first records the index path from the current top visible node up to its root in a field.
' ResetNodes then expands each new node whose old counterpart at the same position has the same
' text and was expanded. After the swap, SetTopNode follows that recorded path back down and
' scrolls the node it reaches to the top.
#Region " Imports "

Imports System.Windows.Forms

#End Region

Public Class CTreeNodesManager

#Region " Member variables "

    Private m_iTopNodeIDAlt As Integer
    Private m_sTopNodeTextAlt As String
    ''' <summary>
    ''' Index path set by RootNodeOf: element 0 is the top node's own index, and the last element is
    ''' its root's index in tvw.Nodes.
    ''' </summary>
    Private m_arrTopNodeTree() As Short

#End Region

#Region " Methods "

    Public Sub ReplaceNodes(ByRef tvw As TreeView, ByVal arrNodes() As TreeNode)
        If arrNodes Is Nothing Then Exit Sub
        Dim nodesNew As TreeNodeCollection
        Dim nodesOld As TreeNodeCollection
        Dim arrNewNodes() As TreeNode
        nodesOld = tvw.Nodes

        ' create tempral root node
        Dim nodRoot As New TreeNode
        ' Must run before nodesOld.Clear(), while TopNode still belongs to the old tree.
        RootNodeOf(tvw.TopNode, m_arrTopNodeTree)

        ' Parenting the new nodes under a temporary root gives a TreeNodeCollection that
        ' ResetNodes can walk like the old one.
        nodRoot.Nodes.AddRange(arrNodes)
        nodesNew = nodRoot.Nodes

        ' Painting stays locked until the final LockWindowUpdate(IntPtr.Zero); DoEvents first lets
        ' pending messages run.
        modAPI.LockWindowUpdate(tvw.Handle)
        tvw.BeginUpdate()

        ' prepare nodes
        ResetNodes(nodesNew, nodesOld)

        nodesOld.Clear()
        ' Upper bound of arrNodes gives an array of the same length, so CopyTo fills it exactly.
        ReDim arrNewNodes(arrNodes.GetUpperBound(0))
        ' copy nodes
        nodesNew.CopyTo(arrNewNodes, 0)
        tvw.Nodes.AddRange(arrNewNodes)
        tvw.EndUpdate()

        With tvw
            .SuspendLayout()
            ' we make the work after make the treeview layout
            ' but not re-painting the control
            SetTopNode(tvw, m_arrTopNodeTree)
            ' and finish the treeview layout
            .ResumeLayout(True)
        End With

        Application.DoEvents()
        modAPI.LockWindowUpdate(IntPtr.Zero)
    End Sub

    Public Function RootNodeOf(ByVal node As TreeNode, _
            Optional ByRef nHigherNodesID() As Short = Nothing) As TreeNode
        Dim nodeEnd As TreeNode
        Dim nodeTmp As TreeNode
        Dim nIdx As Short

        ' Returns Nothing and leaves nHigherNodesID untouched, so ReplaceNodes then reuses the
        ' previously recorded path.
        If node Is Nothing Then Exit Function

        nodeEnd = node
        nIdx = -1
        nHigherNodesID = Nothing
        ' Example: a node at index 2 whose parent is root index 1 yields {2, 1} and returns that
        ' root.
        Do
            nIdx = nIdx + 1
            ReDim Preserve nHigherNodesID(nIdx)
            nHigherNodesID(nIdx) = nodeEnd.Index

            nodeTmp = nodeEnd.Parent
            If nodeTmp Is Nothing Then
                ' return the root node
                Return nodeEnd
            Else
                nodeEnd = nodeTmp
            End If
        Loop While True
    End Function

    Private Sub ResetNodes(ByRef nodesNew As TreeNodeCollection, ByRef nodesOld As TreeNodeCollection)

        Dim nIndexNode As Integer
        Dim nodeNew As TreeNode
        Dim nodeOld As TreeNode
        Dim bExists As Boolean
        Dim bAdded As Boolean

        ' Stops at the first text mismatch, or when the old collection runs out and Item throws,
        ' so later new nodes stay collapsed.
        For nIndexNode = 0 To nodesNew.Count - 1
            Try
                nodeNew = nodesNew.Item(nIndexNode)
                nodeOld = nodesOld.Item(nIndexNode)

                If CompareNodes(nodeNew, nodeOld) = False Then
                    bAdded = True
                    Exit For
                Else
                    If nodeOld.IsExpanded Then
                        nodeNew.Expand()
                        If nodeNew.Nodes.Count > 0 Then
                            ResetNodes(nodesNew.Item(nIndexNode).Nodes, _
                                nodesOld.Item(nIndexNode).Nodes)
                        End If
                    End If
                End If
            Catch excepcion As ArgumentOutOfRangeException
                bExists = True
            End Try
            If bAdded Or bExists Then Exit For
        Next nIndexNode

    End Sub

    Private Function CompareNodes(ByVal nodeNew As TreeNode, _
            ByVal nodeOld As TreeNode) As Boolean

        ' Falls through to the default False when the culture-sensitive text comparison differs.
        If nodeNew.Text.CompareTo(nodeOld.Text) = 0 Then Return True

    End Function

    Private Sub SetTopNode(ByRef tvw As TreeView, ByVal arrTopNodeTree() As Short)
        If arrTopNodeTree Is Nothing Then Exit Sub
        Dim nIdxNode As Integer
        Dim nodeParent As TreeNode
        Dim nodeSon As TreeNode

        Dim nMaxLevel As Integer
        nMaxLevel = arrTopNodeTree.GetUpperBound(0)

        Try
            ' this can be cause an error
            nodeParent = tvw.Nodes(arrTopNodeTree(nMaxLevel))
        Catch excepcion As Exception
            If tvw.Nodes.Count > 0 Then
                tvw.Nodes(tvw.Nodes.Count - 1).EnsureVisible()
            End If
            Exit Sub
        End Try

        ' Walks from the root toward the recorded node; a missing level stops at the deepest
        ' ancestor found.
        For nIdxNode = (nMaxLevel - 1) To 0 Step -1
            Try
                nodeSon = nodeParent.Nodes(arrTopNodeTree(nIdxNode))
            Catch excepcion As Exception
                Exit For
            End Try

            nodeParent = nodeSon
        Next nIdxNode

        ' set the top node (TVM_SELECTITEM, TVGN_FIRSTVISIBLE)
        modAPI.SendMessage(tvw.Handle, 4363, 5, nodeParent.Handle)

    End Sub

#End Region

End Class
