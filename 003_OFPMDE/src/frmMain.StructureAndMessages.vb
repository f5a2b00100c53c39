Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
	
	' Image indexes of ilTVWProj used by the structure tree's nodes.
	Private Enum eTreeViewIcons
		''' <summary>
		''' Nodes are told apart only by ImageIndex, so a folder's icon keeps the navigation methods
		''' below from treating it as a class, and FindBaseClass looks only at nodes with the class
		''' icon.
		''' </summary>
		Folder = 2
		[Class] = 16
	End Enum
	
	'Handles open file

	Private Sub StructGotoParentClassNode(ByVal node As TreeNode)
		If node Is Nothing = True Then
            Exit Sub
        End If
        If node.ImageIndex = eTreeViewIcons.Folder Then
            'node is folder
            'we must not select the parent class of a folder
            Exit Sub
        End If
        ' A top-level node has no parent, so the selection stays as it is.
        If node.Parent Is Nothing = False Then
            node.Parent.EnsureVisible()
            tvwStruct.SelectedNode = node.Parent
        End If
    End Sub

    Private Sub StructGotoRootClassNode(ByVal node As TreeNode)
        If node Is Nothing = True Then
            Exit Sub
        End If
        If node.ImageIndex = eTreeViewIcons.Folder Then
            'node is folder
            'we must not select the parent class of a folder
            Exit Sub
        End If
        Dim iMode() As Int16
        Dim xNode As CTreeNodesManager = New CTreeNodesManager()
        Dim xRootNode As TreeNode
        xRootNode = xNode.RootNodeOf(node, iMode)
        xRootNode.EnsureVisible()
        tvwStruct.SelectedNode = xRootNode
    End Sub

    ''' <summary>
    ''' For a node whose text reads "Name : Base", this selects the matching Base class node. It
    ''' first searches the siblings above the node and then the levels above them through
    ''' FindBaseClass. If that finds nothing, it searches the top-level nodes that come before the
    ''' node's root.
    ''' </summary>
    Private Sub StructGotoBaseClassNode(ByVal node As TreeNode)

        If node Is Nothing = True Then
            Exit Sub
        End If
        If node.ImageIndex = eTreeViewIcons.Folder Then
            'node is folder
            'we must not select the parent class of a folder
            Exit Sub
        End If
        Dim index As Integer
        ' For "Derived : Base", " : " is at index 7, so Substring(10) plus Trim gives "Base".
        index = node.Text.IndexOf(" : ")
        If index = -1 Then
            Exit Sub
        End If
        Dim sBaseClassName, sText As String
        Dim node2, nodeBase As TreeNode
        sText = node.Text
        sBaseClassName = sText.Substring(index + 3)
        sBaseClassName = sBaseClassName.Trim
        If node.Parent Is Nothing = False Then
            node2 = node.Parent
            ' The search stops at node.Index - 1, so a base class listed after the derived class
            ' is not found at this level.
            nodeBase = FindBaseClass(node2.Nodes, sBaseClassName, node.Index - 1)
            If nodeBase Is Nothing = True Then
                Dim iMode() As Int16
                Dim xNode As CTreeNodesManager = New CTreeNodesManager()
                Dim xRootNode As TreeNode
                xRootNode = xNode.RootNodeOf(node, iMode)
                If xRootNode.Index > 0 Then
                    nodeBase = FindBaseClass(tvwStruct.Nodes, sBaseClassName, xRootNode.Index - 1)
                End If
            End If

            If nodeBase Is Nothing = False Then
                tvwStruct.SelectedNode = nodeBase
                nodeBase.EnsureVisible()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches indexes 0 to iLastSearchNode, or the whole collection when that argument is -2. It
    ''' looks for a class node whose trimmed text is the name alone or the name followed by a space.
    ''' When nothing matches, the search repeats one level up.
    ''' </summary>
    Private Function FindBaseClass(ByVal nodesParent As TreeNodeCollection, ByVal sBaseClassName As String, Optional ByVal iLastSearchNode As Integer = -2) As TreeNode
        Dim iTreeNodeCount As Integer
        If iLastSearchNode = -2 Then
            iTreeNodeCount = nodesParent.Count - 1
        Else
            iTreeNodeCount = iLastSearchNode
        End If
        Dim i As Integer
        Dim ii As TreeNode
        For i = 0 To iTreeNodeCount
            ii = CType(nodesParent.Item(i), TreeNode)
            If ii.ImageIndex = eTreeViewIcons.[Class] Then
                ' For the name "Base", both "Base" and "Base : Root" match, but "BaseX" is ruled
                ' out by the length and space test.
                If ii.Text.Trim.IndexOf(sBaseClassName) = 0 Then
                    If ii.Text.Trim.Length = sBaseClassName.Length _
                        OrElse ((ii.Text.Trim.Length > sBaseClassName.Length) AndAlso _
                        ii.Text.Trim.IndexOf(sBaseClassName & " ") = 0) Then
                        FindBaseClass = ii
                        Exit Function
                    End If
                End If
            End If
        Next
        ' Item(0).Parent.Parent is the grandparent, whose Nodes hold this collection's owner and
        ' its siblings. An empty range, such as iLastSearchNode -1 or an empty collection, returns
        ' Nothing, and so does a top-level collection.
        If iTreeNodeCount > -1 AndAlso nodesParent.Item(0).Parent Is Nothing = False _
        AndAlso nodesParent.Item(0).Parent.Parent Is Nothing = False Then
            FindBaseClass = FindBaseClass(nodesParent.Item(0).Parent.Parent.Nodes, sBaseClassName, -2)
        Else
            FindBaseClass = Nothing
        End If
    End Function

	Public Sub BringToFront()
		Call SetForegroundWindow(Me.Handle)      'Bring to the front
    End Sub

    ''' <summary>
    ''' A path arrives in three custom messages. 32767 sizes a byte buffer, 32765 writes one byte of
    ''' it, and 32766 decodes the buffer with the default encoding and acts on it. Each accepted
    ''' step sets Result to 1, which the sender receives.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)

        Select Case m.Msg
            Case 32767
                Select Case m.WParam.ToInt32
                    Case 0
                        'Save name
                        If IsValidNameLength(m.LParam.ToInt64) = True Then
                            ' lParam 12 gives indexes 0 to 11, lParam 0 gives an empty array, and
                            ' any earlier contents are dropped.
                            ReDim m_nFileNameBytesIC(CInt(m.LParam.ToInt64) - 1)
                            m.Result = New IntPtr(1)
                        End If
                    Case 1
                    Case 2
                    Case 3
                        If IsValidNameLength(m.LParam.ToInt64) = True Then
                            ReDim m_nFileNameBytesIC(CInt(m.LParam.ToInt64) - 1)
                            m.Result = New IntPtr(1)
                        End If
                    Case Else
                End Select

            ' Both acting branches need a buffer that was filled beforehand. Without one they
            ' return and leave Result unset.
            Case 32766
                Select Case m.WParam.ToInt32
                    Case 0
                        'Open the received file
                        If m_nFileNameBytesIC Is Nothing Then
                            Exit Select
                        End If
                        Dim sFileName As String
                        sFileName = System.Text.Encoding.Default.GetChars(m_nFileNameBytesIC)
                        FileOpen(sFileName, False)
                        ' Clearing the buffer means a repeated open does nothing until a new name
                        ' has been sent.
                        m_nFileNameBytesIC = Nothing
                        If Me.WindowState = FormWindowState.Minimized Then
                            Me.WindowState = FormWindowState.Normal
                        End If
                        Me.BringToFront()
                        m.Result = New IntPtr(1)
                    Case 1
                    Case 2
                    Case 3
                        If m_nFileNameBytesIC Is Nothing Then
                            Exit Select
                        End If
                        ' lParam 0 handles a file and 1 a directory. Any other value leaves Result
                        ' unset, and this branch keeps the buffer.
                        If m.LParam.ToInt32 = 0 Then
                            'File changed
                            Dim sFileName As String
                            sFileName = System.Text.Encoding.Default.GetChars(m_nFileNameBytesIC)
                            m.Result = New IntPtr(1)
                        ElseIf m.LParam.ToInt32 = 1 Then
                            'Directory changed, re-scan folder
                            Dim sDirName As String
                            Dim nNode As TreeNode
                            sDirName = System.Text.Encoding.Default.GetChars(m_nFileNameBytesIC)
                            ' A missing directory, or one with no node in the project tree, is
                            ' skipped but is still answered with 1.
                            If System.IO.Directory.Exists(sDirName) = True Then
                                'Folder exists, find node
                                nNode = ProjectHandler.GetDirNodeFromPath(sDirName, Nothing)
                                If nNode Is Nothing = False Then
                                    'Got node, reload
                                    ProjectHandler.ReloadNode(nNode)
                                End If
                            End If
                            m.Result = New IntPtr(1)
                        End If
                    Case Else
                End Select

            Case 32765
                Dim nIndex As Long = m.WParam.ToInt64
                Dim nValue As Long = m.LParam.ToInt64
                ' With a 12-byte buffer, an index of 12 or a value of 256 is rejected. A write
                ' that comes before any sizing message is rejected too.
                If m_nFileNameBytesIC Is Nothing = False AndAlso nIndex >= 0 _
                    AndAlso nIndex < m_nFileNameBytesIC.Length _
                    AndAlso nValue >= Byte.MinValue AndAlso nValue <= Byte.MaxValue Then
                    m_nFileNameBytesIC(CInt(nIndex)) = CByte(nValue)
                    m.Result = New IntPtr(1)
                End If
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' A negative length would give no valid bound for the ReDim, and a length above
    ''' Integer.MaxValue would overflow CInt.
    ''' </summary>
    Private Shared Function IsValidNameLength(ByVal nLength As Long) As Boolean
        Return nLength >= 0 AndAlso nLength <= Integer.MaxValue
    End Function

End Class
