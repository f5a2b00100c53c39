' Records the options dialog's choices into a working copy, m_TmpUI, and the file-association
' flags into m_FormFileAssoc. Only the save button's handler calls SaveUserSettings and
' ResetApplication before closing; the exit button closes without those calls. Each external
' program has a path text box and a "no path" checkbox that are kept in step. Checking the box
' clears the text and the stored path, while typing a path or browsing to a file unchecks the box
' and stores the text. A tree view holds one Panel in each node's Tag, and selecting a node
' switches to that panel, which is also how the form opens on the panel in m_CurPanel.
Option Strict On
Option Explicit On

Partial Public Class frmUIOptions
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

#Region " UI - GENERAL - Casing"
    ''' <summary>
    ''' Option Strict On is why every handler casts sender with CType. CheckedChanged fires for the
    ''' button being cleared as well as for the one being set, so the Checked test lets only the
    ''' newly checked button write KwdCasing.
    ''' </summary>
    Private Sub rbCasingNoQuotes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCasingNoQuotes.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.KwdCasing = SHEditBox.KWD_CASING_TYPES.QUOTES
    End Sub
    Private Sub rbCasingAlways_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCasingAlways.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.KwdCasing = SHEditBox.KWD_CASING_TYPES.ALWAYS
    End Sub
    ''' <summary>
    ''' chkFirstChar1 on the edit-box panel writes the same KwdFirstCharUpper field, so whichever of
    ''' the two boxes changed last decides the value.
    ''' </summary>
    Private Sub chkFirstCHar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFirstCHar.CheckedChanged
        m_TmpUI.KwdFirstCharUpper = CType(sender, CheckBox).Checked
    End Sub

#End Region

#Region " UI - GENERAL - Significant Keywords"
    ''' <summary>
    ''' As with the casing buttons, only the button becoming checked assigns KwdSignfHandling. This
    ''' keeps the button being cleared from overwriting the new choice.
    ''' </summary>
    Private Sub rbSignfHandlConvert_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSignfHandlConvert.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER
    End Sub
    Private Sub rbSignfHandlCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbSignfHandlCheck.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CHECK_LOWER
    End Sub
#End Region

#Region " UI - GENERAL - QKM styles"
    ''' <summary>
    ''' Each of the four QKM buttons maps to exactly one QKM_STYLES value, and the button being
    ''' unchecked is ignored.
    ''' </summary>
    Private Sub rbQKMDisabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbQKMDisabled.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.QKMStyle = QKM_STYLES.DISABLED
    End Sub
    Private Sub rbQKMOneChar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbQKMOneChar.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.QKMStyle = QKM_STYLES.ONECHAR
    End Sub
    Private Sub rbQKMTwoChars_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbQKMTwoChars.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.QKMStyle = QKM_STYLES.TWOCHARS
    End Sub
    Private Sub rbQKMThreeChars_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbQKMThreeChars.CheckedChanged
        If CType(sender, RadioButton).Checked Then m_TmpUI.QKMStyle = QKM_STYLES.THREECHARS
    End Sub
    Private Sub chkQKMShowInQuotes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkQKMShowInQuotes.CheckedChanged
        m_TmpUI.QKMShowInQuotes = CType(sender, CheckBox).Checked
    End Sub
#End Region

#Region " UI - EDITBOXES - Classes & Keywords"
    Private Sub chkFirstChar1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFirstChar1.CheckedChanged
        m_TmpUI.KwdFirstCharUpper = CType(sender, CheckBox).Checked
    End Sub
#End Region

#Region " FILES MANAGEMENT - File Association "
    ''' <summary>
    ''' Holds one flag per association checkbox. Each handler in this region copies its box's state
    ''' straight into the matching field of m_FormFileAssoc.
    ''' </summary>
    Private Structure FILES_ASSOCIATION
        Public SQS As Boolean
        Public SQF As Boolean
        Public SQM As Boolean
        Public EXT As Boolean
        Public CSV As Boolean
        Public CPP As Boolean
        Public PBO As Boolean
    End Structure
    Private Sub chkAssocSQS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocSQS.CheckedChanged
        m_FormFileAssoc.SQS = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocSQF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocSQF.CheckedChanged
        m_FormFileAssoc.SQF = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocSQM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocSQM.CheckedChanged
        m_FormFileAssoc.SQM = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocEXT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocEXT.CheckedChanged
        m_FormFileAssoc.EXT = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocCSV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocCSV.CheckedChanged
        m_FormFileAssoc.CSV = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocCPP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocCPP.CheckedChanged
        m_FormFileAssoc.CPP = CType(sender, CheckBox).Checked
    End Sub
    Private Sub chkAssocPBO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssocPBO.CheckedChanged
        m_FormFileAssoc.PBO = CType(sender, CheckBox).Checked
    End Sub

#End Region

#Region " EXTERNAL PRGMS - OGG Vorbis Encoder "
    ''' <summary>
    ''' Checking the box means no encoder path, so the text box is cleared and the path becomes
    ''' Nothing. If clearing changes the text, tbPathsOGG_TextChanged sees an empty box and sets
    ''' Checked to True again. Since that value is unchanged, no second CheckedChanged event
    ''' follows. Unchecking the box does nothing here, and a path is stored only once text is
    ''' entered.
    ''' </summary>
    Private Sub chkPathsOGG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPathsOGG.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            Me.tbPathsOGG.Clear()
            m_TmpUI.ExternalPrograms.OGG = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The chosen file name goes into the text box, and tbPathsOGG_TextChanged then stores it and
    ''' unchecks the box. Cancelling the dialog changes nothing. OFDlg is shared by all four browse
    ''' buttons.
    ''' </summary>
    Private Sub btnPathsOGG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPathsOGG.Click
        If Me.OFDlg.ShowDialog() = DialogResult.OK Then
            Me.tbPathsOGG.Text = Me.OFDlg.FileName
        End If
    End Sub
    ''' <summary>
    ''' An empty box means no program, so the "none" box gets checked. Otherwise that box is
    ''' unchecked first, which does nothing in chkPathsOGG_CheckedChanged, and the text is stored as
    ''' the path. Each keystroke stores the text typed so far, so typing "ab" stores "a" and then
    ''' "ab".
    ''' </summary>
    Private Sub tbPathsOGG_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPathsOGG.TextChanged
        If CType(sender, TextBox).TextLength = 0 Then
            Me.chkPathsOGG.Checked = True
        Else
            Me.chkPathsOGG.Checked = False
            m_TmpUI.ExternalPrograms.OGG = CType(sender, TextBox).Text
        End If
    End Sub
#End Region

#Region " EXTERNAL PRGMS - MP3 Audition "
    ''' <summary>
    ''' The MP3, PAA and JPG groups follow the same pattern as the OGG group, each with its own text
    ''' box, checkbox and ExternalPrograms field.
    ''' </summary>
    Private Sub chkPathsMP3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPathsMP3.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            Me.tbPathsMP3.Clear()
            m_TmpUI.ExternalPrograms.MP3 = Nothing
        End If
    End Sub
    Private Sub btnPathsMP3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPathsMP3.Click
        If Me.OFDlg.ShowDialog() = DialogResult.OK Then
            Me.tbPathsMP3.Text = Me.OFDlg.FileName
        End If
    End Sub
    Private Sub tbPathsMP3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPathsMP3.TextChanged
        If CType(sender, TextBox).TextLength = 0 Then
            Me.chkPathsMP3.Checked = True
        Else
            Me.chkPathsMP3.Checked = False
            m_TmpUI.ExternalPrograms.MP3 = CType(sender, TextBox).Text
        End If
    End Sub
#End Region

#Region " EXTERNAL PRGMS - PAAView "
    Private Sub chkPathsPAA_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPathsPAA.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            Me.tbPathsPAA.Clear()
            m_TmpUI.ExternalPrograms.PAA = Nothing
        End If
    End Sub
    Private Sub btnPathsPAA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPathsPAA.Click
        If Me.OFDlg.ShowDialog() = DialogResult.OK Then
            Me.tbPathsPAA.Text = Me.OFDlg.FileName
        End If
    End Sub
    Private Sub tbPathsPAA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPathsPAA.TextChanged
        If CType(sender, TextBox).TextLength = 0 Then
            Me.chkPathsPAA.Checked = True
        Else
            Me.chkPathsPAA.Checked = False
            m_TmpUI.ExternalPrograms.PAA = CType(sender, TextBox).Text
        End If
    End Sub
#End Region

#Region " EXTERNAL PRGMS - JPGView "
    Private Sub chkPathsJPG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPathsJPG.CheckedChanged
        If CType(sender, CheckBox).Checked Then
            Me.tbPathsJPG.Clear()
            m_TmpUI.ExternalPrograms.JPG = Nothing
        End If
    End Sub
    Private Sub btnPathsJPG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPathsJPG.Click
        If Me.OFDlg.ShowDialog() = DialogResult.OK Then
            Me.tbPathsJPG.Text = Me.OFDlg.FileName
        End If
    End Sub
    Private Sub tbPathsJPG_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPathsJPG.TextChanged
        If CType(sender, TextBox).TextLength = 0 Then
            Me.chkPathsJPG.Checked = True
        Else
            Me.chkPathsJPG.Checked = False
            m_TmpUI.ExternalPrograms.JPG = CType(sender, TextBox).Text
        End If
    End Sub
#End Region

#Region "Form Handlers"

    ''' <summary>
    ''' m_CurPanel names the panel to open on, and it is matched by Name against the Panel in each
    ''' of the first seven root nodes' Tags. Setting SelectedNode raises AfterSelect, which calls
    ''' SwitchPanel. The cases are evaluated in order until one matches, so every root node checked
    ''' up to the match must exist and carry a Panel, or the Item lookup or the cast throws. When
    ''' m_CurPanel is Nothing, no node is selected here.
    ''' </summary>
    Private Sub frmUIOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sPanelName As String
        If Not m_CurPanel Is Nothing Then
            sPanelName = m_CurPanel.Name
            Select Case sPanelName
                Case CType(Me.TreeView1.Nodes.Item(0).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(0)
                Case CType(Me.TreeView1.Nodes.Item(1).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(1)
                Case CType(Me.TreeView1.Nodes.Item(2).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(2)
                Case CType(Me.TreeView1.Nodes.Item(3).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(3)
                Case CType(Me.TreeView1.Nodes.Item(4).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(4)
                Case CType(Me.TreeView1.Nodes.Item(5).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(5)
                Case CType(Me.TreeView1.Nodes.Item(6).Tag, System.Windows.Forms.Panel).Name
                    Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(6)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Settings are saved and ResetApplication runs while the form is still open, and m_TmpUI is
    ''' set to Nothing only after Close returns.
    ''' </summary>
    Private Sub btnSaveExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveExit.Click
        Me.SaveUserSettings()
        Me.ResetApplication()
        Me.Close()
        Me.m_TmpUI = Nothing
    End Sub
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Closes without saving, so every change made in the dialog is discarded. The keyword
        ' dictionaries, which the first-letter boxes change at once, are set back first.
        Me.m_TmpUI.KwdFirstCharUpper = UI.KwdFirstCharUpper
        Me.Close()
        Me.m_TmpUI = Nothing
    End Sub
    Private Sub btnDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        Me.LoadDefaults()
    End Sub

#End Region

#Region "Sublists Collapse / Expand Management"

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   FUNCTION:   TreeView1_BeforeExpand
    '   PARAM isIN: sender, e
    '
    '   DESCRIPTION: Used for changing the image of a node when being expanded
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub TreeView1_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand
        ' Expanding shows image 2 and collapsing shows image 1. SelectedImageIndex is set too,
        ' because a TreeView draws SelectedImageIndex for the selected node, so the icon would
        ' otherwise differ while the node is selected.
        e.Node.ImageIndex = 2
        e.Node.SelectedImageIndex = 2
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   FUNCTION:   TreeView1_BeforeCollapse
    '   PARAM isIN: sender, e
    '
    '   DESCRIPTION: Used for changing the image of a node when being collapsed
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub TreeView1_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeCollapse
        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   FUNCTION:   TreeView1_AfterSelect
    '   PARAM isIN: sender, e
    '
    '   DESCRIPTION: Used for changing the panel when a Tree item is selected
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Every node's Tag must hold a Panel: any other object makes CType throw
        ' InvalidCastException, while a node with no Tag passes Nothing to SwitchPanel.
        SwitchPanel(CType(e.Node.Tag, System.Windows.Forms.Panel))
    End Sub

#End Region

End Class
