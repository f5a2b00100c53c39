' Keeps the options form's settings panels in step with a working copy of the settings, m_TmpUI.
' SwitchPanel picks the current panel, m_CurPanel, and fills its controls from m_TmpUI, and each
' control handler writes its change straight back into m_TmpUI. LoadDefaults resets only the
' current panel's values, then calls SwitchPanel to show them. File associations are held apart in
' m_FormFileAssoc and compared with m_SysFileAssoc. SaveUserSettings drops paths to missing files,
' rebuilds the global UI from the working copy and persists it. ResetApplication reads the global
' UI, so it reflects new settings only after SaveUserSettings has run.
Option Strict On
Option Explicit On 

Imports System.IO
Imports SHEditBox

Partial Public Class frmUIOptions
    Inherits Form

#Region "Common private methods"
    ''' <summary>
    ''' Switches current UI panel to panel specified or if panel is not specified, last panel set in
    ''' temporary UI properties
    ''' </summary>
    ''' <param name="panel">Panel to switch to, when ommited, the last panel in temporary properties is considered</param>
    Private Sub SwitchPanel(Optional ByVal panel As Panel = Nothing)
        ' SuspendLayout is paired with the ResumeLayout at the end, so the many control updates
        ' below are laid out once rather than once per control.
        SuspendLayout()
        ' A given panel becomes current. With no argument, the current panel is shown again, so
        ' SwitchPanel() refreshes its controls after m_TmpUI changes. If both are Nothing, the
        ' stored LastUIPanel name alone picks the panel in the Select below.
        If (panel IsNot Nothing) Then
            m_CurPanel = panel
            m_CurPanel.BringToFront()
            m_TmpUI.LastUIPanel = m_CurPanel.Name
            ' The panel name goes into the global UI directly as well as into the working copy, so
            ' it does not wait for SaveUserSettings.
            UI.LastUIPanel = m_TmpUI.LastUIPanel
        Else
            If (m_CurPanel IsNot Nothing) Then
                panel = m_CurPanel
                m_TmpUI.LastUIPanel = panel.Name
                UI.LastUIPanel = m_TmpUI.LastUIPanel
            End If
        End If

        ' The panel is matched by control name. A name that matches no case leaves every control
        ' unchanged and m_CurPanel as it was. Setting Checked or Value here raises the controls'
        ' changed handlers, which write the same values back into m_TmpUI.
        Select Case m_TmpUI.LastUIPanel
            Case pnlLangs.Name
                m_CurPanel = pnlLangs
                ' Any language code other than "cs" or "de" is shown as English.
                Select Case m_TmpUI.Language
                    Case "cs"
                        rbCZ.Checked = True
                    Case "de"
                        rbD.Checked = True
                    Case Else
                        rbENG.Checked = True
                End Select

                ' A help system other than BIS or RUPRT leaves both radio buttons as they were.
                Select Case m_TmpUI.HelpSystem
                    Case CUIProperties.HELP_SYSTEM.BIS
                        rbHelpBIS.Checked = True
                    Case CUIProperties.HELP_SYSTEM.RUPRT
                        rbHelpCZ.Checked = True
                End Select
            Case pnlCommon.Name
                m_CurPanel = pnlCommon

                lblFontPreview.Font = m_TmpUI.Font
                btnFontColor.BackColor = m_TmpUI.Colors.Text
                btnBckgColor.BackColor = m_TmpUI.BackColor
                chkVerifyClosingApp.Checked = m_TmpUI.VerifyClosingApp
            Case pnlOthers.Name
                m_CurPanel = pnlOthers
                ' Changing Value raises the ValueChanged handler below, which clamps the count to
                ' 0..8 and stores it back into m_TmpUI.
                udRecentFiles.Value = m_TmpUI.m_MaxRecentFilesCount
                udRecentProjs.Value = m_TmpUI.m_MaxRecentProjsCount
                chkDLGPaths.Checked = m_TmpUI.SeparatePaths
                chkInfoHeaders.Checked = m_TmpUI.InsertInfoHeaders.Enabled
                ' The header language buttons are usable only while headers are enabled, the same
                ' rule that chkInfoHeaders_CheckedChanged applies.
                If (m_TmpUI.InsertInfoHeaders.Enabled) Then
                    rbInfoHeadersCZ.Enabled = True
                    rbInfoHeadersEN.Enabled = True
                Else
                    rbInfoHeadersCZ.Enabled = False
                    rbInfoHeadersEN.Enabled = False
                End If
                ' Any header language other than "cs" is shown as English.
                If m_TmpUI.InsertInfoHeaders.Language.CompareTo("cs") = 0 Then
                    rbInfoHeadersCZ.Checked = True
                Else
                    rbInfoHeadersEN.Checked = True
                End If
                chkSplash.Checked = m_TmpUI.ShowSplash
                ' The enum value is used directly as the combo index, and
                ' cbStartupFile_SelectedIndexChanged casts the index back. The combo items must
                ' therefore stay in enum order.
                cbStartupFile.SelectedIndex = CInt(m_TmpUI.FileOnStartup)
            Case pnlSH.Name
                m_CurPanel = pnlSH

                pbColorKwd.BackColor = m_TmpUI.Colors.Keywords
                pbColorComment.BackColor = m_TmpUI.Colors.Comments
                pbColorQuotes.BackColor = m_TmpUI.Colors.Quotes
                pbColorIncorrect.BackColor = m_TmpUI.Colors.Incorrect
                pbColorLabel.BackColor = m_TmpUI.Colors.Label
                chkSHCommentsOnly.Checked = m_TmpUI.SHCommentsOnly

            Case pnlCC.Name
                m_CurPanel = pnlCC

                ' All dependent casing controls are enabled first. Only the NEVER case
                ' disables them again below.
                Dim arrCASINGControls() As Control = {rbCasingNormal, rbCasingNoQuotes, rbCasingAlways, _
                                                      chkFirstCHar, rbSignfHandlConvert, rbSignfHandlCheck}
                For Each ctrl As Control In arrCASINGControls
                    ctrl.Enabled = True
                Next
                chkUnderlineIncorrect.Checked = m_TmpUI.UnderlineIncorrectCode
                ' When chkCasing.Checked really changes here, its handler runs. That handler
                ' rewrites KwdCasing to NEVER or NORMAL and calls SwitchPanel again.
                Select Case m_TmpUI.KwdCasing
                    Case KWD_CASING_TYPES.NEVER
                        chkCasing.Checked = False
                        ' In NEVER every dependent casing control is cleared, and then all of them
                        ' are disabled.
                        rbCasingNormal.Checked = False
                        rbCasingNoQuotes.Checked = False
                        rbCasingAlways.Checked = False
                        chkFirstCHar.Checked = False
                        rbSignfHandlConvert.Checked = False
                        rbSignfHandlCheck.Checked = False
                        For Each ctrl As Control In arrCASINGControls
                            ctrl.Enabled = False
                        Next
                    Case KWD_CASING_TYPES.NORMAL
                        chkCasing.Checked = True
                        rbCasingNormal.Checked = True
                        rbCasingNoQuotes.Checked = False
                        rbCasingAlways.Checked = False
                        chkFirstCHar.Checked = m_TmpUI.KwdFirstCharUpper
                        ' Exactly one of the two radio buttons is checked when
                        ' KwdSignfHandling is CONVERT_TO_LOWER or CHECK_LOWER. Any other value leaves both
                        ' unchecked.
                        rbSignfHandlConvert.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER, True, False))
                        rbSignfHandlCheck.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CHECK_LOWER, True, False))
                    ' QUOTES is shown with the rbCasingNoQuotes button.
                    Case KWD_CASING_TYPES.QUOTES
                        chkCasing.Checked = True
                        rbCasingNormal.Checked = False
                        rbCasingNoQuotes.Checked = True
                        rbCasingAlways.Checked = False
                        chkFirstCHar.Checked = m_TmpUI.KwdFirstCharUpper
                        rbSignfHandlConvert.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER, True, False))
                        rbSignfHandlCheck.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CHECK_LOWER, True, False))
                    Case KWD_CASING_TYPES.ALWAYS
                        chkCasing.Checked = True
                        rbCasingNormal.Checked = False
                        rbCasingNoQuotes.Checked = False
                        rbCasingAlways.Checked = True
                        chkFirstCHar.Checked = m_TmpUI.KwdFirstCharUpper
                        rbSignfHandlConvert.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER, True, False))
                        rbSignfHandlCheck.Checked = CBool(IIf(m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CHECK_LOWER, True, False))
                End Select
            Case pnlQKM.Name
                m_CurPanel = pnlQKM

                Select Case m_TmpUI.QKMStyle
                    Case QKM_STYLES.DISABLED
                        rbQKMDisabled.Checked = True
                    Case QKM_STYLES.ONECHAR
                        rbQKMOneChar.Checked = True
                    Case QKM_STYLES.TWOCHARS
                        rbQKMTwoChars.Checked = True
                    Case QKM_STYLES.THREECHARS
                        rbQKMThreeChars.Checked = True
                End Select
                chkQKMShowInQuotes.Checked = m_TmpUI.QKMShowInQuotes
                ' chkFirstChar1 shows the same KwdFirstCharUpper flag as chkFirstCHar on the
                ' code-correction panel.
                chkFirstChar1.Checked = m_TmpUI.KwdFirstCharUpper

            Case pnlAssoc.Name
                m_CurPanel = pnlAssoc

                ' Association boxes show the form's pending choices in m_FormFileAssoc, not
                ' m_TmpUI. ResetApplication compares those choices with m_SysFileAssoc.
                chkAssocSQS.Checked = m_FormFileAssoc.SQS
                chkAssocSQF.Checked = m_FormFileAssoc.SQF
                chkAssocSQM.Checked = m_FormFileAssoc.SQM
                chkAssocCSV.Checked = m_FormFileAssoc.CSV
                chkAssocEXT.Checked = m_FormFileAssoc.EXT
                chkAssocCPP.Checked = m_FormFileAssoc.CPP
                chkAssocPBO.Checked = m_FormFileAssoc.PBO

            Case pnlPaths.Name
                m_CurPanel = pnlPaths

                ' A Nothing path checks the path box. The text box is not cleared in that case, so
                ' it keeps whatever text it already had.
                If m_TmpUI.ExternalPrograms.OGG Is Nothing Then
                    chkPathsOGG.Checked = True
                Else
                    tbPathsOGG.Text = m_TmpUI.ExternalPrograms.OGG
                End If
                If m_TmpUI.ExternalPrograms.MP3 Is Nothing Then
                    chkPathsMP3.Checked = True
                Else
                    tbPathsMP3.Text = m_TmpUI.ExternalPrograms.MP3
                End If
                If m_TmpUI.ExternalPrograms.PAA Is Nothing Then
                    chkPathsPAA.Checked = True
                Else
                    tbPathsPAA.Text = m_TmpUI.ExternalPrograms.PAA
                End If
                If m_TmpUI.ExternalPrograms.JPG Is Nothing Then
                    chkPathsJPG.Checked = True
                Else
                    tbPathsJPG.Text = m_TmpUI.ExternalPrograms.JPG
                End If
        End Select

        ' This repeats the bring-to-front and name recording for the no-argument path, where
        ' m_CurPanel was chosen by the Select above.
        If (m_CurPanel IsNot Nothing) Then
            m_CurPanel.BringToFront()
            m_TmpUI.LastUIPanel = m_CurPanel.Name
            UI.LastUIPanel = m_TmpUI.LastUIPanel
        End If
        ResumeLayout()
    End Sub

    ''' <summary>
    ''' Loads default settings in current UI properties panel
    ''' </summary>
    Private Sub LoadDefaults()

        ' Only the current panel's settings are reset. m_CurPanel must already be set, because its
        ' Name is read here.
        Select Case m_CurPanel.Name
            Case pnlLangs.Name
                ' For this panel, defaults are set through the radio buttons, whose handlers store
                ' "en" and BIS in m_TmpUI.
                rbENG.Checked = True
                rbHelpBIS.Checked = True
            Case pnlCommon.Name
                m_TmpUI.SetDefaultFont()
                LoadFonts()
                m_TmpUI.Colors.Text = Color.Black
                m_TmpUI.BackColor = Color.White
                m_TmpUI.VerifyClosingApp = True
            Case pnlOthers.Name
                ' A default of 8 matches the upper bound that the udRecentFiles and udRecentProjs
                ' handlers clamp to.
                m_TmpUI.m_MaxRecentFilesCount = 8
                m_TmpUI.m_MaxRecentProjsCount = 8
                m_TmpUI.SeparatePaths = True
                m_TmpUI.InsertInfoHeaders.Enabled = True
                ' The default header language follows the current thread's culture: "cs" for a
                ' Czech culture and "en" for any other.
                If System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName.CompareTo("cs") = 0 Then
                    m_TmpUI.InsertInfoHeaders.Language = "cs"
                Else
                    m_TmpUI.InsertInfoHeaders.Language = "en"
                End If
                m_TmpUI.ShowSplash = True
                m_TmpUI.FileOnStartup = CUIProperties.STARTUP_FILE.SQS
            Case pnlSH.Name
                ' The whole colors object is replaced with a new CSH_COLORS. This also resets
                ' Colors.Text, which the Common panel shows.
                Dim col As New CSH_COLORS
                m_TmpUI.Colors = col
                m_TmpUI.SHCommentsOnly = False
            Case pnlCC.Name
                m_TmpUI.UnderlineIncorrectCode = True
                m_TmpUI.KwdCasing = KWD_CASING_TYPES.NORMAL
                ' KwdFirstCharUpper is shared with the QKM panel, so defaulting either panel sets
                ' it for both.
                m_TmpUI.KwdFirstCharUpper = True
                m_TmpUI.KwdSignfHandling = SHEditBox.SIGNIFICANT_KWD_HANDLING.CONVERT_TO_LOWER
            Case pnlQKM.Name
                m_TmpUI.QKMStyle = QKM_STYLES.TWOCHARS
                m_TmpUI.QKMShowInQuotes = False
                m_TmpUI.KwdFirstCharUpper = True
            ' Only the pending choices change here. Registry associations are applied later, in
            ' ResetApplication.
            Case pnlAssoc.Name
                m_FormFileAssoc.SQS = True
                m_FormFileAssoc.SQF = True
                m_FormFileAssoc.SQM = True
                m_FormFileAssoc.CSV = False
                m_FormFileAssoc.EXT = False
                m_FormFileAssoc.CPP = False
                m_FormFileAssoc.PBO = False
            Case pnlPaths.Name
                ' Nothing marks each external program as unset, so SwitchPanel then checks the
                ' matching path boxes.
                m_TmpUI.ExternalPrograms.OGG = Nothing
                m_TmpUI.ExternalPrograms.MP3 = Nothing
                m_TmpUI.ExternalPrograms.PAA = Nothing
                m_TmpUI.ExternalPrograms.JPG = Nothing
        End Select

        SwitchPanel()
    End Sub

    ''' <summary>
    ''' Checks paths in user settings and if some points to non-existing file, clears it
    ''' </summary>
    Private Sub CheckPathsBeforeSave()
        ' Each path is kept only if File.Exists finds it, and a Nothing path is left alone. For
        ' example, a path to a deleted file becomes Nothing and later shows as a checked path box.
        If m_TmpUI.ExternalPrograms.OGG IsNot Nothing Then
            If Not File.Exists(m_TmpUI.ExternalPrograms.OGG) Then
                m_TmpUI.ExternalPrograms.OGG = Nothing
            End If
        End If
        If m_TmpUI.ExternalPrograms.MP3 IsNot Nothing Then
            If Not File.Exists(m_TmpUI.ExternalPrograms.MP3) Then
                m_TmpUI.ExternalPrograms.MP3 = Nothing
            End If
        End If
        If m_TmpUI.ExternalPrograms.PAA IsNot Nothing Then
            If Not File.Exists(m_TmpUI.ExternalPrograms.PAA) Then
                m_TmpUI.ExternalPrograms.PAA = Nothing
            End If
        End If
        If m_TmpUI.ExternalPrograms.JPG IsNot Nothing Then
            If Not File.Exists(m_TmpUI.ExternalPrograms.JPG) Then
                m_TmpUI.ExternalPrograms.JPG = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves current settings to UI object and lets it save them
    ''' </summary>
    Private Sub SaveUserSettings()
        'Full copy settings to global UI object
        CheckPathsBeforeSave()
        ' The global UI is dropped and rebuilt from the working copy by CloneMe, then written out
        ' with SaveSettings.
        UI = Nothing
        m_TmpUI.CloneMe(UI)
        UI.SaveSettings()
    End Sub

    ''' <summary>
    ''' Reloads new settings and resets application UI
    ''' </summary>
    Private Sub ResetApplication()

        Dim bModified As Boolean
        ' When Docs is Nothing, an empty array is used instead, so the loop simply does nothing.
        For Each fd As frmDoc In If(Docs, New frmDoc() {})
            If Not fd Is Nothing Then
                ' Reloading settings and rechecking the text change Modified. The flag is
                ' captured first and restored, so documents the user never edited are not
                ' reported as unsaved. A document that was already modified stays modified.
                bModified = fd.RTB.Modified
                fd.LoadUISettings()
                fd.RTB.RecheckWholeDocument()
                fd.RTB.Modified = bModified
                ' The flag is cleared before the next document, though each pass reads it again
                ' anyway.
                bModified = False
            End If
        Next

        ' The frame reloads its strings after the documents, so text for a changed language is
        ' picked up.
        MDIFrame.LoadStrings()

        ' This call runs before any associate or deassociate call below.
        UI.CreateProgIDRegKey()

        'User wants to deassociate SQS file type
        If m_SysFileAssoc.SQS = True And m_FormFileAssoc.SQS = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.SQS), False)
        ElseIf m_SysFileAssoc.SQS = False And m_FormFileAssoc.SQS = True Then
            'User wants to associate SQS file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.SQS), False)
        End If

        'User wants to deassociate SQF file type
        If m_SysFileAssoc.SQF = True And m_FormFileAssoc.SQF = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.SQF), False)
        ElseIf m_SysFileAssoc.SQF = False And m_FormFileAssoc.SQF = True Then
            'User wants to associate SQF file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.SQF), False)
        End If

        'User wants to deassociate SQM file type
        If m_SysFileAssoc.SQM = True And m_FormFileAssoc.SQM = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.SQM), False)
        ElseIf m_SysFileAssoc.SQM = False And m_FormFileAssoc.SQM = True Then
            'User wants to associate SQM file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.SQM), False)
        End If

        'User wants to deassociate EXT file type
        If m_SysFileAssoc.EXT = True And m_FormFileAssoc.EXT = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.EXT), False)
        ElseIf m_SysFileAssoc.EXT = False And m_FormFileAssoc.EXT = True Then
            'User wants to associate EXT file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.EXT), False)
        End If

        'User wants to deassociate CSV file type
        If m_SysFileAssoc.CSV = True And m_FormFileAssoc.CSV = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.CSV), False)
        ElseIf m_SysFileAssoc.CSV = False And m_FormFileAssoc.CSV = True Then
            'User wants to associate CSV file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.CSV), False)
        End If

        'User wants to deassociate CPP file type
        If m_SysFileAssoc.CPP = True And m_FormFileAssoc.CPP = False Then
            UI.DeassociateFileType(GetExtFromType(DOC_TYPES.CPP), False)
        ElseIf m_SysFileAssoc.CPP = False And m_FormFileAssoc.CPP = True Then
            'User wants to associate CPP file type
            UI.AssociateFileType(GetExtFromType(DOC_TYPES.CPP), False)
        End If

        'User wants to deassociate PBO file type
        If m_SysFileAssoc.PBO = True And m_FormFileAssoc.PBO = False Then
            ' PBO is handled differently from the other types. It passes the literal ".pbo" with
            ' True as the second argument, instead of using GetExtFromType with False.
            UI.DeassociateFileType(".pbo", True)
        ElseIf m_SysFileAssoc.PBO = False And m_FormFileAssoc.PBO = True Then
            'User wants to associate PBO file type
            UI.AssociateFileType(".pbo", True)
        End If
    End Sub

    ''' <summary>
    ''' Resets current application UI font settings
    ''' </summary>
    Private Sub ResetUIFont()
        Dim lf As GDIFont.LocaleFonts = New GDIFont.LocaleFonts()
        Dim strSelectedFont As String = CStr(cbFonts.SelectedItem)
        ' With no font selected, the method leaves before anything is disposed, so the current
        ' font stays in use.
        If strSelectedFont Is Nothing Then Exit Sub
        ' The old font is disposed before it is replaced, so m_TmpUI.Font must not be Nothing at
        ' this point.
        m_TmpUI.Font.Dispose()
        m_TmpUI.Font = Nothing
        ' The new font is built from the selected name and m_TmpUI.FontSize.
        ' nudFontSize_ValueChanged updates FontSize before calling this method.
        m_TmpUI.Font = lf.GetFontByName(strSelectedFont, m_TmpUI.FontSize)
        ' The label shows a resource text only for fixed-pitch fonts, and is emptied for all
        ' others.
        If lf.IsFixedPitchFont(strSelectedFont) Then
            lblFixedPitch.Text = GetRsc("FRM_UI_COMM_FONT_FIXED_PITCH")
        Else
            lblFixedPitch.Text = String.Empty
        End If
        ' Refreshing the current panel puts the new font on lblFontPreview.
        SwitchPanel(m_CurPanel)
    End Sub
#End Region

#Region "Langs"
    Private Sub rbCZ_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCZ.CheckedChanged
        ' The handler acts only on the button becoming checked. Unchecking the previous button
        ' also raises CheckedChanged, and must not overwrite the language.
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.Language = "cs"
        End If
    End Sub

    Private Sub rbENG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbENG.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.Language = "en"
        End If
    End Sub

    Private Sub rbD_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbD.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.Language = "de"
        End If
    End Sub

    Private Sub rbHelpCZ_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbHelpCZ.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.HelpSystem = CUIProperties.HELP_SYSTEM.RUPRT
        End If
    End Sub

    Private Sub rbHelpBIS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbHelpBIS.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.HelpSystem = CUIProperties.HELP_SYSTEM.BIS
        End If
    End Sub
#End Region

#Region "Common"
    Private Sub cbFonts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFonts.SelectedIndexChanged
        ' Font changes are ignored while m_bLoading is set, so filling the controls does not
        ' rebuild the font.
        If m_bLoading Then Exit Sub
        ResetUIFont()
    End Sub

    Private Sub nudFontSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudFontSize.ValueChanged
        If m_bLoading Then Exit Sub
        ' Convert.ToInt32 rounds the decimal value before it is stored as the font size.
        m_TmpUI.FontSize = Convert.ToInt32(DirectCast(sender, NumericUpDown).Value)
        ResetUIFont()
    End Sub

    Private Sub btnFontColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFontColor.Click

        ColorDlg.Color = m_TmpUI.Colors.Text
        ' Pending window messages are processed before the modal color dialog opens.
        Application.DoEvents()
        ' Cancelling the dialog leaves both the stored color and the button color unchanged.
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            m_TmpUI.Colors.Text = ColorDlg.Color
            btnFontColor.BackColor = m_TmpUI.Colors.Text
        End If
    End Sub

    Private Sub btnBckgColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBckgColor.Click

        ColorDlg.Color = m_TmpUI.BackColor
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            m_TmpUI.BackColor = ColorDlg.Color
            btnBckgColor.BackColor = m_TmpUI.BackColor
        End If
    End Sub

    Private Sub chkVerifyClosingApp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVerifyClosingApp.CheckedChanged
        m_TmpUI.VerifyClosingApp = DirectCast(sender, CheckBox).Checked
    End Sub
#End Region

#Region "Others"
    Private Sub udRecentFiles_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udRecentFiles.ValueChanged
        ' Clamps to 0..8 before Convert.ToByte, which rounds the decimal value. For example,
        ' 12 is stored as 8.
        If DirectCast(sender, NumericUpDown).Value > 8 Then
            DirectCast(sender, NumericUpDown).Value = 8
        ElseIf DirectCast(sender, NumericUpDown).Value < 0 Then
            DirectCast(sender, NumericUpDown).Value = 0
        End If

        m_TmpUI.m_MaxRecentFilesCount = Convert.ToByte(DirectCast(sender, NumericUpDown).Value)
    End Sub

    ''' <summary>
    ''' Same clamp to 0..8 as recent files. Setting Value inside the handler raises ValueChanged
    ''' again, and that nested pass stores the clamped value.
    ''' </summary>
    Private Sub udRecentProjs_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udRecentProjs.ValueChanged
        If DirectCast(sender, NumericUpDown).Value > 8 Then
            DirectCast(sender, NumericUpDown).Value = 8
        ElseIf DirectCast(sender, NumericUpDown).Value < 0 Then
            DirectCast(sender, NumericUpDown).Value = 0
        End If

        m_TmpUI.m_MaxRecentProjsCount = Convert.ToByte(DirectCast(sender, NumericUpDown).Value)
    End Sub

    Private Sub chkDLGPaths_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDLGPaths.CheckedChanged
        m_TmpUI.SeparatePaths = DirectCast(sender, CheckBox).Checked
    End Sub

    Private Sub chkInfoHeaders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInfoHeaders.CheckedChanged
        ' The enable and disable rule matches the one SwitchPanel applies when it fills the Others
        ' panel.
        m_TmpUI.InsertInfoHeaders.Enabled = DirectCast(sender, CheckBox).Checked
        If DirectCast(sender, CheckBox).Checked Then
            rbInfoHeadersCZ.Enabled = True
            rbInfoHeadersEN.Enabled = True
        Else
            rbInfoHeadersCZ.Enabled = False
            rbInfoHeadersEN.Enabled = False
        End If
    End Sub

    Private Sub rbInfoHeadersCZ_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbInfoHeadersCZ.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.InsertInfoHeaders.Language = "cs"
        End If
    End Sub

    Private Sub rbInfoHeadersEN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbInfoHeadersEN.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.InsertInfoHeaders.Language = "en"
        End If
    End Sub

    Private Sub chkSplash_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSplash.CheckedChanged
        m_TmpUI.ShowSplash = DirectCast(sender, CheckBox).Checked
    End Sub

    Private Sub cbStartupFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStartupFile.SelectedIndexChanged
        ' The selected index is cast to the enum as it is. With nothing selected, the stored value
        ' is the index -1.
        m_TmpUI.FileOnStartup = CType(DirectCast(sender, ComboBox).SelectedIndex, CUIProperties.STARTUP_FILE)
    End Sub
#End Region

#Region "Syntax"
    Private Sub pbColorKwd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColorKwd.Click

        ColorDlg.Color = m_TmpUI.Colors.Keywords
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            ' The picture box color and the stored keyword color both come from the dialog's
            ' result. The sender is the clicked box, which this handler is bound to.
            DirectCast(sender, PictureBox).BackColor = ColorDlg.Color
            m_TmpUI.Colors.Keywords = DirectCast(sender, PictureBox).BackColor
        End If

    End Sub

    Private Sub pbColorComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColorComment.Click

        ColorDlg.Color = m_TmpUI.Colors.Comments
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            DirectCast(sender, PictureBox).BackColor = ColorDlg.Color
            m_TmpUI.Colors.Comments = DirectCast(sender, PictureBox).BackColor
        End If

    End Sub

    Private Sub pbColorQuotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColorQuotes.Click

        ColorDlg.Color = m_TmpUI.Colors.Quotes
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            DirectCast(sender, PictureBox).BackColor = ColorDlg.Color
            m_TmpUI.Colors.Quotes = DirectCast(sender, PictureBox).BackColor
        End If

    End Sub

    Private Sub pbColorIncorrect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColorIncorrect.Click

        ColorDlg.Color = m_TmpUI.Colors.Incorrect
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            DirectCast(sender, PictureBox).BackColor = ColorDlg.Color
            m_TmpUI.Colors.Incorrect = DirectCast(sender, PictureBox).BackColor
        End If
    End Sub

    Private Sub pbColorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbColorLabel.Click

        ColorDlg.Color = m_TmpUI.Colors.Label
        Application.DoEvents()
        If ColorDlg.ShowDialog() = DialogResult.OK Then
            DirectCast(sender, PictureBox).BackColor = ColorDlg.Color
            m_TmpUI.Colors.Label = DirectCast(sender, PictureBox).BackColor
        End If

    End Sub

    Private Sub chkSHCommentsOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSHCommentsOnly.CheckedChanged
        m_TmpUI.SHCommentsOnly = DirectCast(sender, CheckBox).Checked
    End Sub
#End Region

#Region "Code correction"
    Private Sub chkUnderlineIncorrect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUnderlineIncorrect.CheckedChanged
        m_TmpUI.UnderlineIncorrectCode = DirectCast(sender, CheckBox).Checked
    End Sub

    Private Sub chkCasing_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCasing.CheckedChanged
        ' Unchecking selects NEVER. Checking always selects NORMAL, whatever style
        ' was chosen before. SwitchPanel then enables or disables the dependent controls to
        ' match.
        m_TmpUI.KwdCasing = CType(IIf(Not DirectCast(sender, CheckBox).Checked, KWD_CASING_TYPES.NEVER, KWD_CASING_TYPES.NORMAL), KWD_CASING_TYPES)
        SwitchPanel()

    End Sub

    ''' <summary>
    ''' The radio button sets only the casing type and does not refresh the panel. Unchecking is
    ''' ignored for the same reason as in the language buttons.
    ''' </summary>
    Private Sub rbCasingNormal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCasingNormal.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            m_TmpUI.KwdCasing = KWD_CASING_TYPES.NORMAL
        End If
    End Sub
#End Region


End Class
