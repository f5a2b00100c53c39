''' <summary>
''' Shows one tab per open document in a strip docked at the top of the MDI frame, and each tab's
''' Tag holds that document's ID, which is its index into Docs. Adding, removing, selecting and
''' looking up tabs all work by comparing that Tag with an ID. Any change of the selected tab runs
''' ctlTab_SelectedIndexChanged, which stores the outgoing document's state and then makes the tab's
''' document current through giCurDoc.
''' </summary>
Public Class frmTabs

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub AddTab(ByVal iDocID As Integer)
        Dim oNewTab As New System.Windows.Forms.TabPage()

        oNewTab.Text = Docs(iDocID).FileName + " "
        oNewTab.Tag = iDocID
        ctlTab.TabPages.Add(oNewTab)
        ' Selecting the new last tab raises SelectedIndexChanged whenever the index actually
        ' changes, and that handler makes this document the current one.
        ctlTab.SelectedIndex = ctlTab.TabPages.Count - 1
        oNewTab = Nothing
    End Sub

    Public Sub RemoveTab(ByVal iDocID As Integer)
        Dim i As Integer
        Dim iPos As Integer
        Dim iTabDocID As Integer
        For i = 0 To ctlTab.TabPages.Count - 1
            iTabDocID = CInt(Me.ctlTab.TabPages.Item(i).Tag)
            If iTabDocID = iDocID Then
                ctlTab.TabPages.RemoveAt(i)
                Exit For
            End If
            ' iPos trails one tab behind the match: removing ID 9 from tabs tagged 5, 7, 9 leaves
            ' iPos at 1, so the tab tagged 7 gets selected; removing the first tab leaves iPos at
            ' 0.
            iPos = i
        Next i
        Dim x As Integer = Me.ctlTab.TabPages.Count
        If x = 0 Then
            Me.Visible = False
            giCurDoc = 0
        ElseIf x = 1 Then
            ctlTab.SelectedIndex = 0
        ElseIf x > 0 Then
            ctlTab.SelectedIndex = iPos
        End If
    End Sub

    Public Sub SelectTab(ByVal iDocID As Integer)
        Dim i As Integer
        Dim iPos As Integer
        With Me.ctlTab
            For i = 0 To Me.ctlTab.TabPages.Count - 1
                iPos = CInt(Me.ctlTab.TabPages.Item(i).Tag)
                If iPos = iDocID Then
                    Me.ctlTab.SelectedIndex = i
                    Exit For
                End If
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Returns Nothing when no tab carries the ID, because the loop then ends without a Return.
    ''' </summary>
    Public Function GetTab(ByVal iDocID As Integer) As TabPage
        Dim i As Integer
        Dim iPos As Integer
        With Me.ctlTab
            For i = 0 To Me.ctlTab.TabPages.Count - 1
                iPos = CInt(Me.ctlTab.TabPages.Item(i).Tag)
                If iPos = iDocID Then
                    Return Me.ctlTab.TabPages.Item(i)
                End If
            Next i
        End With
    End Function

    Private Sub frmTabs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MdiParent = MDIFrame
        Me.Dock = System.Windows.Forms.DockStyle.Top
    End Sub

    Private Sub ctlTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlTab.SelectedIndexChanged
        If Docs Is Nothing Then Exit Sub
        Try
            ' giCurDoc still names the outgoing document here, so it saves its code-tab index and
            ' info before giCurDoc moves to the new tab's ID. Any exception raised during the
            ' switch is swallowed.
            Docs(giCurDoc).SelCodeTabID = MDIFrame.tabEXT.SelectedIndex
            Docs(giCurDoc).StoreInfos()

            giCurDoc = CInt(Me.ctlTab.TabPages.Item(ctlTab.SelectedIndex).Tag)
            MDIFrame.RefreshSB(-1, False)
            Docs(giCurDoc).Focus()
            Application.DoEvents()

            MDIFrame.SetupCodeTabs(Docs(giCurDoc).RTB.m_DocType)
            Docs(giCurDoc).RTB.Focus()

            If Docs(giCurDoc).HasCodeInfo Then
                Docs(giCurDoc).RestoreInfos()
            End If
        Catch oE As Exception
        End Try
    End Sub
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        FileClose(giCurDoc, True)
    End Sub
End Class
