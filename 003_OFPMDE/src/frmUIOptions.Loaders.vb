' Fills the options form with localized texts, the installed font list and tooltips, and records
' which file types are already associated. Every visible string comes from a `GetRsc` key lookup,
' some passed through `FormatMsg`. `LoadFonts` reads the current font name from `m_TmpUI`, so
' `m_TmpUI` must be set before it runs. `SetToolTips` asks `UI.AssociationExists` who handles each
' file type. When the answer is this program's identifier, it sets the matching flag to True in
' both `m_SysFileAssoc` and `m_FormFileAssoc`. It never clears a flag, so unmatched types keep
' whatever values the two objects already held.
Imports OFPMDE.modGlb

Partial Public Class frmUIOptions
    Inherits System.Windows.Forms.Form

    'Detekce asociace souboru

    Private Sub LoadStrings()
        Me.Text = GetRsc("FRM_UI")
        OFDlg.Title = GetRsc("FRM_UI_OFDLG_TITLE")
        OFDlg.Filter = GetRsc("STR_FT_EXE")

        ' Hlavni uzly
        TreeView1.Nodes(0).Text = GetRsc("FRM_UI_LANGS")
        ' Tree nodes are addressed by fixed position, so the designer tree must hold at least
        ' seven root nodes, with two children under the second one; a missing node makes the
        ' indexer throw.
        TreeView1.Nodes(1).Text = GetRsc("FRM_UI_COMM")
        TreeView1.Nodes(1).Nodes(0).Text = GetRsc("FRM_UI_COMM_FONT")
        TreeView1.Nodes(1).Nodes(1).Text = GetRsc("FRM_UI_COMM_OTHERS")
        TreeView1.Nodes(2).Text = GetRsc("FRM_UI_SH")
        TreeView1.Nodes(3).Text = GetRsc("FRM_UI_CC")
        TreeView1.Nodes(4).Text = GetRsc("FRM_UI_QKM")
        TreeView1.Nodes(5).Text = GetRsc("FRM_UI_ASSOC")
        TreeView1.Nodes(6).Text = GetRsc("FRM_UI_PATHS")

        ' Tlacitka
        btnSaveExit.Text = GetRsc("FRM_UI_BTN_SAVE")
        btnExit.Text = GetRsc("FRM_UI_BTN_EXIT")
        btnDefault.Text = GetRsc("FRM_UI_BTN_DEFAULT")

        ' Tabulka 1
        grpHelps.Text = GetRsc("FRM_UI_LANGS_HELP")

        ' Tabulka 2 popisky
        lblFontName.Text = GetRsc("FRM_UI_COMM_FONT_NAME")
        lblFontSize.Text = GetRsc("FRM_UI_COMM_FONT_SIZE")
        lblFontColor.Text = GetRsc("FRM_UI_COMM_FONT_COLOR")
        lblBckgColor.Text = GetRsc("FRM_UI_COMM_BCKG_COLOR")
        chkVerifyClosingApp.Text = GetRsc("FRM_UI_COMM_VERIFY_CLOSING_APP")
        lblRecentFiles.Text = GetRsc("FRM_UI_COMM_OTHERS_RECENT_FILES")
        lblRecentProjs.Text = GetRsc("FRM_UI_COMM_OTHERS_RECENT_PROJS")
        ' Unlike its neighbours, this text and the keyword colour label below go through
        ' `FormatMsg`, so their resource strings are processed before display rather than shown
        ' raw.
        chkDLGPaths.Text = FormatMsg(GetRsc("FRM_UI_COMM_OTHERS_PATHS"))
        grpInfoHeaders.Text = GetRsc("FRM_UI_COMM_OTHERS_IH")
        chkInfoHeaders.Text = GetRsc("FRM_UI_COMM_OTHERS_IH_ENABLED")
        rbInfoHeadersCZ.Text = GetRsc("FRM_UI_COMM_OTHERS_IH_CZ")
        rbInfoHeadersEN.Text = GetRsc("FRM_UI_COMM_OTHERS_IH_ENG")
        chkSplash.Text = GetRsc("FRM_UI_COMM_OTHERS_SPLASH")

        lblStartupFile.Text = GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE")
        ' `Items.Add` appends without clearing the list, so a second call of `LoadStrings` would
        ' list every startup option twice. The order of these seven adds fixes each option's index
        ' in `cbStartupFile`: 0 for the SQS entry through 6 for the recent entry.
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_SQS"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_SQF"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_EXT"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_CSV"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_CPP"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_NOFILE"))
        cbStartupFile.Items.Add(GetRsc("FRM_UI_COMM_OTHERS_STARTUPFILE_RECENT"))

        ' Tabulka 2 ostatni
        lblColorKwd.Text = FormatMsg(GetRsc("FRM_UI_SH_COLOR_KWD"))
        lblColorComment.Text = GetRsc("FRM_UI_SH_COLOR_COMMENT")
        lblColorQuotes.Text = GetRsc("FRM_UI_SH_COLOR_QUOTES")
        lblColorIncorrect.Text = GetRsc("FRM_UI_SH_COLOR_INCORRECT")
        lblColorLabel.Text = GetRsc("FRM_UI_SH_COLOR_LABEL")
        chkSHCommentsOnly.Text = GetRsc("FRM_UI_SH_COMMENTS_ONLY")

        ' Tabulka 3
        chkUnderlineIncorrect.Text = GetRsc("FRM_UI_CC_UNDERLINE_INCORRECT")
        chkCasing.Text = GetRsc("FRM_UI_CC_KWD_CASING")
        rbCasingNormal.Text = GetRsc("FRM_UI_CC_KWD_CASING_NORMAL")
        rbCasingNoQuotes.Text = GetRsc("FRM_UI_CC_KWD_CASING_NOQUOTES")
        rbCasingAlways.Text = GetRsc("FRM_UI_CC_KWD_CASING_ALWAYS")
        chkFirstCHar.Text = GetRsc("FRM_UI_CC_KWD_FIRST_CHAR")

        rbSignfHandlConvert.Text = GetRsc("FRM_UI_CC_SIGNF_KWD_CONVERT_TO_LOWER")
        rbSignfHandlCheck.Text = GetRsc("FRM_UI_CC_SIGNF_KWD_CHECK_LOWER")

        ' Tabulka 4
        rbQKMDisabled.Text = GetRsc("FRM_UI_QKM_DISABLED")
        rbQKMOneChar.Text = GetRsc("FRM_UI_QKM_ONE_CHAR")
        rbQKMTwoChars.Text = GetRsc("FRM_UI_QKM_TWO_CHARS")
        rbQKMThreeChars.Text = GetRsc("FRM_UI_QKM_THREE_CHARS")
        chkQKMShowInQuotes.Text = GetRsc("FRM_UI_QKM_SHOW_IN_QUOTES")

        ' This checkbox reuses the resource key of `chkFirstCHar`, so both show the same caption.
        chkFirstChar1.Text = GetRsc("FRM_UI_CC_KWD_FIRST_CHAR")

        ' Tabulka 5
        lblAssocTitle.Text = GetRsc("FRM_UI_ASSOC_LABEL_TITLE")

        ' Tabulka 6 - Dostupne cesty
        chkPathsOGG.Text = GetRsc("FRM_UI_STR_USE_DEFAULT")
        ' All four path checkboxes share one caption; only the labels set below tell them apart.
        chkPathsMP3.Text = GetRsc("FRM_UI_STR_USE_DEFAULT")
        chkPathsPAA.Text = GetRsc("FRM_UI_STR_USE_DEFAULT")
        chkPathsJPG.Text = GetRsc("FRM_UI_STR_USE_DEFAULT")

        lblPathsOGG.Text = GetRsc("FRM_UI_PATHS_LBL_OGG")
        lblPathsMP3.Text = GetRsc("FRM_UI_PATHS_LBL_MP3")
        lblPathsPAA.Text = GetRsc("FRM_UI_PATHS_LBL_PAA")
        lblPathsJPG.Text = GetRsc("FRM_UI_PATHS_LBL_JPG")
    End Sub

    ' Nacte fonty
    Private Sub LoadFonts()
        ' Nacti fonty nainstalovane v systemu a jejich podporovane locales
        Dim l As Integer
        Dim inde As Integer
        ' If the collection holds no fonts, the method returns before touching the combo, so its
        ' previous items stay and `ResetUIFont` is not called.
        Dim pom As SHEditBox.GDIFont.LocaleFonts = New SHEditBox.GDIFont.LocaleFonts()
        If pom.Count = 0 Then Return
        cbFonts.BeginUpdate()
        cbFonts.Items.Clear()
        ' Each `Add` returns the position the name took, and that position is kept when the name
        ' equals the stored font name. The comparison is `String.CompareTo`, which is
        ' culture-aware and case-sensitive, so "arial" does not match "Arial". Example: adding
        ' "Arial", "Courier New", "Tahoma" with stored name "Courier New" leaves `inde` at 1.
        For Each s As String In pom.AllKeys()
            l = cbFonts.Items.Add(s)
            If s.CompareTo(m_TmpUI.Font.Name) = 0 Then
                inde = l
            End If
        Next
        ' When no name matched, `inde` keeps its default 0 and the first listed font is selected
        ' instead.
        cbFonts.SelectedIndex = inde
        cbFonts.EndUpdate()
        ' Runs only after the combo has been filled and a selection made.
        ResetUIFont()
    End Sub

    Private Sub SetToolTips()
        ' A new `ToolTip` is created on each call. Delays are in milliseconds: a tip appears after
        ' 0.5 s and stays 10 s. `ReshowDelay` 0 switches tips instantly between controls, and
        ' `ShowAlways` shows them even while the form is inactive.
        m_TTT = New ToolTip()
        m_TTT.AutoPopDelay = 10000
        m_TTT.InitialDelay = 500
        m_TTT.ReshowDelay = 0
        m_TTT.ShowAlways = True

        With m_TTT
            ' These three tooltips pass an extra empty string to `FormatMsg`, while the one for
            ' `GroupBox3` passes none.
            .SetToolTip(grpInfoHeaders, FormatMsg(GetRsc("TTT_UI_OTHERS_IH"), ""))
            .SetToolTip(rbInfoHeadersCZ, FormatMsg(GetRsc("TTT_UI_OTHERS_IH_CZ"), ""))
            .SetToolTip(rbInfoHeadersEN, FormatMsg(GetRsc("TTT_UI_OTHERS_IH_ENG"), ""))
            .SetToolTip(GroupBox3, FormatMsg(GetRsc("TTT_UI_SIGNF_INFO")))
            Dim app As String
            Dim pom As String
            ' `AssociationExists` returns a string or Nothing. Nothing selects the "no
            ' association" tooltip. Otherwise the string is compared with this program's
            ' identifier and, if different, shown in the tooltip as the current handler. The
            ' editor's own types pass Nothing as the second argument; the PBO and path checks pass
            ' an explicit extension.
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.SQS, Nothing)
            pom = ".SQS"
            If Not (app Is Nothing) Then
                ' Only an exact match sets both flags; a different handler leaves the flags
                ' untouched. Example: with .SQS resolving to "Other.File", this branch fails and
                ' the tooltip is built from ".SQS" and "Other.File".
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.SQS = True
                    m_FormFileAssoc.SQS = True
                    .SetToolTip(chkAssocSQS, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocSQS, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocSQS, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' The SQF, SQM, CSV, EXT and CPP blocks repeat the SQS pattern with their own flag
            ' pair and checkbox, so a new editor type needs a block of the same shape.
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.SQF, Nothing)
            pom = ".SQF"
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.SQF = True
                    m_FormFileAssoc.SQF = True
                    .SetToolTip(chkAssocSQF, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocSQF, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocSQF, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            app = UI.AssociationExists(SHEditBox.DOC_TYPES.SQM, Nothing)
            pom = ".SQM"
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.SQM = True
                    m_FormFileAssoc.SQM = True
                    .SetToolTip(chkAssocSQM, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocSQM, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocSQM, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            app = UI.AssociationExists(SHEditBox.DOC_TYPES.CSV, Nothing)
            pom = ".CSV"
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.CSV = True
                    m_FormFileAssoc.CSV = True
                    .SetToolTip(chkAssocCSV, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocCSV, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocCSV, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            app = UI.AssociationExists(SHEditBox.DOC_TYPES.EXT, Nothing)
            pom = ".EXT"
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.EXT = True
                    m_FormFileAssoc.EXT = True
                    .SetToolTip(chkAssocEXT, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocEXT, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocEXT, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            app = UI.AssociationExists(SHEditBox.DOC_TYPES.CPP, Nothing)
            pom = ".CPP"
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    m_SysFileAssoc.CPP = True
                    m_FormFileAssoc.CPP = True
                    .SetToolTip(chkAssocCPP, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocCPP, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocCPP, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' PBO is queried with the CPP document type plus an explicit ".pbo" extension. It is
            ' matched against "PboMng.File" rather than the editor identifier, yet a match still
            ' gets the "associated to me" tooltip and sets the PBO flags.
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.CPP, ".pbo")
            pom = ".PBO"
            If Not (app Is Nothing) Then
                If app.CompareTo("PboMng.File") = 0 Then
                    m_SysFileAssoc.PBO = True
                    m_FormFileAssoc.PBO = True
                    .SetToolTip(chkAssocPBO, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkAssocPBO, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkAssocPBO, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' For the path types, `pom` is assigned before the call because the extension itself
            ' is the query argument. These four blocks set no association flags; they only choose
            ' the tooltip text.
            pom = ".OGG"
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.FILE, pom)
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    .SetToolTip(chkPathsOGG, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkPathsOGG, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkPathsOGG, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' Same pattern as the OGG block, applied to MP3 and the `chkPathsMP3` checkbox.
            pom = ".MP3"
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.FILE, pom)
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    .SetToolTip(chkPathsMP3, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkPathsMP3, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkPathsMP3, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' Same pattern for PAA. Any match still compares against the editor identifier, not an
            ' image handler.
            pom = ".PAA"
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.FILE, pom)
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    .SetToolTip(chkPathsPAA, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkPathsPAA, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkPathsPAA, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

            ' Last path check. After this block `pom` and `app` hold the JPG values, but they are
            ' locals and go out of scope when the method ends.
            pom = ".JPG"
            app = UI.AssociationExists(SHEditBox.DOC_TYPES.FILE, pom)
            If Not (app Is Nothing) Then
                If app.CompareTo("OfpMde.3.File") = 0 Then
                    .SetToolTip(chkPathsJPG, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE_TO_ME"), pom))
                Else
                    .SetToolTip(chkPathsJPG, FormatMsg(GetRsc("TTT_UI_ASSOCIATED_FILE_TYPE"), pom, app))
                End If
            Else
                .SetToolTip(chkPathsJPG, FormatMsg(GetRsc("TTT_UI_ASSOC_NO_ASSOCIATION"), pom))
            End If

        End With
    End Sub

End Class
