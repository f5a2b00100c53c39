Option Explicit On 
Option Strict On

Namespace CPPReader
''' <summary>
''' A class in the tree. Nodes holds nested classes and Items holds members. ParentNode records
''' nesting and BaseClassNode records inheritance.
''' </summary>
Public Class ClassNode
    ''' <summary>
    ''' Me is passed so both collections report this node as their Owner.
    ''' </summary>
    Private m_Nodes As New ClassNodesCollection(Me)
    Private m_Items As New ClassItemsCollection(Me)

    Private m_Name As String

    Public ClassRange As CLASSRANGE

    Public ParentNode As ClassNode
    Public BaseClassNode As ClassNode

    'constructors
    Public Sub New()

    End Sub
    Public Sub New(ByVal parent As ClassNode)
        Me.New()
        Me.ParentNode = parent
    End Sub
    Public Sub New(ByVal parent As ClassNode, ByVal className As String)
        Me.New(parent)
        Me.m_Name = className
    End Sub

    'ReadOnly Props
    Public ReadOnly Property Nodes() As ClassNodesCollection
        Get
            Return m_Nodes
        End Get
    End Property

    Public ReadOnly Property Items() As ClassItemsCollection
        Get
            Return m_Items
        End Get
    End Property


    'Read / Write Props
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    ''' <summary>
    ''' IsDerived follows BaseClassNode. Setting False clears the base, while setting True changes
    ''' nothing.
    ''' </summary>
    Public Property IsDerived() As Boolean
        Get
            If Me.BaseClassNode Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)

            If Value = False Then
                Me.BaseClassNode = Nothing
            End If

        End Set
    End Property


    'ReadOnly Props
    Public ReadOnly Property Text() As String
        Get
            ' A derived class shows as "Name: BaseName", for example "Child: Base". If building
            ' that text throws, the plain name is returned.
            If Me.IsDerived Then
                Try
                    Return Me.m_Name & ": " & Me.BaseClassNode.Name
                Catch
                    Return Me.m_Name
                End Try
            Else
                Return Me.m_Name
            End If

        End Get
    End Property

    ''' <summary>
    ''' Follows ParentNode links only, not BaseClassNode. A node without a parent is its own root.
    ''' </summary>
    Public ReadOnly Property RootClassNode() As ClassNode
        Get
            'if Me.IsDerived = False and Me.ParentNode - nothing it means it is a root node (class)
            'so, until parentnode of the ClassNode object == Nothing, I will look for a root class by checking parents of parents
            Dim Result As ClassNode
            Result = Me
            While Not Result.ParentNode Is Nothing
                Result = Result.ParentNode
            End While
            'Result.ParentNode Is Nothing means that - Result is root class
            Return Result
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.Text
    End Function

End Class
End Namespace
