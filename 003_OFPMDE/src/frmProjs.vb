Public Class frmProjs
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Keeps the caller's collection; each element must be a CProjectHandler.PROJECT_NODE_INFO or
    ''' the load loop throws.
    ''' </summary>
    Public Sub New(ByRef colProjects As Collection)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_Projs = colProjects

    End Sub

#End Region

#Region " Declarations "

    ' local collection of projects
    Private m_Projs As Collection

#End Region

#Region " Control methods "

    Private Sub frmProjs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' strings
        Me.Text = GetRsc("FRM_PROJS_TITLE")
        btnClose.Text = GetRsc("FRM_PROJS_BTN_CLOSE")
        btnCancel.Text = GetRsc("BTN_CANCEL")

        ' fill listbox
        Dim itmX As ListViewItem
        For Each SrcProj As CProjectHandler.PROJECT_NODE_INFO In m_Projs
            itmX = New ListViewItem
            itmX.Text = SrcProj.Text
            ' The Tag keeps the project node so checked items lead back to their projects.
            itmX.Tag = SrcProj
            Me.lvwProjs.Items.Add(itmX)
            itmX = Nothing ' release
        Next

        ' cap form
        If Me.lvwProjs.CheckedItems.Count = 0 Then Me.btnClose.Enabled = False
    End Sub

    Private Sub lvwProjs_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwProjs.ItemCheck
        ' ItemCheck fires before the change, so CheckedItems still holds this item: unchecking the
        ' only checked one gives 1 - 1 = 0, disabling Close.
        If e.NewValue = CheckState.Checked Then
            ' enable control
            Me.btnClose.Enabled = True
        ElseIf e.NewValue = CheckState.Unchecked Then
            ' compare with 1 because the item is not yet really unchecked
            If Me.lvwProjs.CheckedItems.Count - 1 < 1 Then
                ' disable control
                Me.btnClose.Enabled = False
            Else
                Me.btnClose.Enabled = True
            End If
        End If
    End Sub

#End Region

End Class
