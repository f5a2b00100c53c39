' Handles the main window's menus, toolbar, side panes and tree or list context menus, mostly by
' acting on the editor of the current document, Docs(giCurDoc).RTB, once IsAnyDocOpen has returned
' true. Select and Popup handlers run just before a menu opens and set each item's Enabled,
' Visible or Checked from the current state: open documents, undo history, selection, clipboard
' contents, whether a project node's path is a folder or a file, and whether the structure tree
' has been built. Click handlers then carry out the action. Project-tree work goes to
' ProjectHandler, and PBO work goes to an external PBO manager through OpenPBOManager and a window
' message. Toolbar buttons are matched by Tag to the same routines the menus use, and
' tvwStruct.Tag holds the previously selected structure node for the "last item" command.
Option Strict Off
Option Explicit On
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
	
	Private Sub mnuEdit_Select(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdit.Select
		
		Dim ctl As MenuItem
		' The whole Edit menu depends on one check: with no document open every item is disabled,
		' because each action needs Docs(giCurDoc).
		Dim bEnableEditMnu As Boolean = IsAnyDocOpen()
		
		If bEnableEditMnu = True Then
			For Each ctl In mnuEdit.MenuItems
				ctl.Enabled = True
			Next 
			
			' Every item is enabled first and only then are some switched off, so Paste, Select
			' All and Find/Replace stay enabled whenever a document is open.
			If (Not Docs(giCurDoc).RTB.CanUndo) Then
				mnuEditUndo.Enabled = False
			End If
			If (Not Docs(giCurDoc).RTB.CanRedo) Then
				mnuEditRedo.Enabled = False
			End If
			' With an empty selection there is nothing to copy or cut; for example, a caret with
			' SelectionLength 0 disables both items.
			If (Docs(giCurDoc).RTB.SelectionLength = 0) Then
				mnuEditCopy.Enabled = False
				mnuEditCut.Enabled = False
			End If
		Else
			For Each ctl In mnuEdit.MenuItems
				ctl.Enabled = False
			Next 
		End If
		
		' Clearing the clipboard needs no document, so this item is re-enabled even after the loop
		' above disabled everything.
		mnuEdiClearClpbrd.Enabled = True
		
	End Sub
	
	Private Sub mnuEditUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditUndo.Click
		' Each editor command checks IsAnyDocOpen first, so Docs(giCurDoc) is read only while a
		' document exists.
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Undo()
	End Sub
	
	Private Sub mnuEditRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditRedo.Click
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Redo()
	End Sub
	
	Private Sub mnuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCopy.Click
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Copy()
	End Sub
	
	Private Sub mnuEditCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCut.Click
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Cut()
	End Sub
	
	Private Sub mnuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditPaste.Click
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Paste()
	End Sub
	
	Private Sub mnuEdiClearClpbrd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdiClearClpbrd.Click
		System.Windows.Forms.Clipboard.Clear()
	End Sub
	
	Private Sub mnuEditSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditSelectAll.Click
		If IsAnyDocOpen() Then Docs(giCurDoc).RTB.SelectAll()
	End Sub
	
	Private Sub mnuEditFindReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditFindReplace.Click
		
		If Not IsAnyDocOpen() Then Exit Sub
		
		' One Find/Replace window is created on first use and kept in FindReplaceDlg, so later
		' calls show the same instance instead of building another.
		If IsNothing(FindReplaceDlg) Then
			FindReplaceDlg = New frmFindReplace
		End If
		
		FindReplaceDlg.Show()
		
	End Sub
	
	Private Sub mnuView_Select(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuView.Select
		
		Dim bEnableViewMnu As Boolean = IsAnyDocOpen()
		' The left pane is left out here, so it can be toggled even with no document open.
		mnuViewRightPane.Enabled = bEnableViewMnu
		mnuViewBottomPane.Enabled = bEnableViewMnu
		
	End Sub
	
	Private Sub mnuViewLeftPane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewLeftPane.Click
		
		' Flips the pane and records whether the user turned it off; the flag is cleared again
		' when the pane is shown.
		ShowLeftPane = Not ShowLeftPane
		UI.LeftPaneOffByUser = Not ShowLeftPane
		
	End Sub
	
	Private Sub mnuViewRightPane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewRightPane.Click
		
		ShowRightPane = Not ShowRightPane
		UI.RightPaneOffByUser = Not ShowRightPane
		
	End Sub
	
	Private Sub mnuViewBottomPane_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewBottomPane.Click
		
		ShowBottomPane = Not ShowBottomPane
		UI.BottomPaneOffByUser = Not ShowBottomPane
		
	End Sub
	
	Private Sub mnuToolsDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsDebug.Click
		
		' Errors are suppressed, so a missing resource string or a failure to start dcmng.exe ends
		' the handler without a message.
		On Error Resume Next
		
		Dim sTmp As String
		
		sTmp = GetRsc("MSG_DC_WARNING")
		
		' The warning is shown before the tool is launched, and the user cannot cancel it because
		' the result is ignored.
		MsgBox(modGlb.FormatMsg(sTmp, ""), MsgBoxStyle.Exclamation, "OFPMDE")
		
		System.Diagnostics.Process.Start("dcmng.exe")
	End Sub
	
	Private Sub mnuToolsPBO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsPBO.Click
		
		On Error Resume Next
		
		' A non-zero handle means the PBO manager is available, and only then is its main window
		' shown and brought to the front.
		If Not OpenPBOManager(Nothing).Equals(IntPtr.Zero) Then
			ShowWindow(PBOManager.MainWindowHandle, 10)
			SetForegroundWindow(PBOManager.MainWindowHandle)
		End If
		
	End Sub
	
	Private Sub mnuToolsColorCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsColorCalc.Click
		
		On Error Resume Next
		
		System.Diagnostics.Process.Start("colorCalc.exe")
		
	End Sub
	
	Private Sub mnuToolsOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuToolsOptions.Click
		' A new options dialog is created each time and shown modally, so the handler waits until
		' it closes.
		UIOptions = New frmUIOptions
		UIOptions.ShowDialog()
	End Sub
	
	Private Sub mnuHelpOFP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpOFP.Click
		
		Try
			' Any exception from OpenDocument, for example a missing help file, is reported in a
			' message box instead of being thrown.
			OpenDocument(Application.StartupPath & "\Help\" & "OFPEditorHelpCZ.chm")
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, "OFPMDE")
		End Try
		
	End Sub
	
	Private Sub mnuHelpBIS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpBIS.Click
		
		Try
			OpenDocument(Application.StartupPath & "\Help\ComRef\comref.html")
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, "OFPMDE")
		End Try
		
	End Sub
	
	Private Sub mnuHelpMDE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpMDE.Click
		
		Try
			' Only a language value equal to "cs" selects the CS help file; any other value, such
			' as "en", opens the EN file.
			If UI.Language.CompareTo("cs") = 0 Then
				OpenDocument(Application.StartupPath & "\Help\OfpMdeCS.chm")
			Else
				OpenDocument(Application.StartupPath & "\Help\OfpMdeEN.chm")
			End If
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Exclamation, "OFPMDE")
		End Try
		
	End Sub
	
	Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
		
		Dim ctrl As New frmAbout
		
		ctrl.ShowDialog()
		
	End Sub
	
	Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
		
		Dim tbb As System.Windows.Forms.ToolBarButton
		
		tbb = e.Button

		' Each case compares the clicked button's Tag with a known button's Tag and exits once it
		' has handled the click; a Tag that matches no case does nothing.
		Select Case tbb.Tag
			
			Case tbBtnFileNew.Tag
				' Opens an empty SQF document and moves focus to its editor; the Try ignores a
				' failure to focus, for example when no document was created.
				FileOpenEmpty(SHEditBox.DOC_TYPES.SQF)
				Try
					Docs(giCurDoc).Focus()
					Docs(giCurDoc).RTB.Focus()
				Catch ex As Exception
				End Try
				Exit Sub
				
			Case tbBtnFileOpen.Tag
				FileOpen("", True)
				Exit Sub
				
			Case tbBtnFileSave.Tag
				If IsAnyDocOpen() Then FileSave(-1)
				Exit Sub
				
			Case tbBtnProjNew.Tag
				' Reuses the File menu handler so the toolbar and the menu create projects in the
				' same way.
				mnuFileNewProj_Click(sender, New System.EventArgs())
				Exit Sub
				
			Case tbBtnProjOpen.Tag
				ProjectHandler.CreateProject(Nothing)
				Exit Sub
				
			Case tbBtnProjSave.Tag
				ProjectHandler.CloseProjects()
				Exit Sub
				
			Case tbBtnCopy.Tag
				If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Copy()
				Exit Sub
				
			Case tbBtnPaste.Tag
				If IsAnyDocOpen() Then Docs(giCurDoc).RTB.Paste()
				Exit Sub
				
			Case tbBtnFind.Tag
				mnuEditFindReplace_Click(Nothing, New System.EventArgs())
				Exit Sub
				
			Case tbBtnOptions.Tag
				UIOptions = New frmUIOptions
				UIOptions.ShowDialog()
				Exit Sub
				
			Case tbBtnDebug.Tag
				' The toolbar's event arguments are passed on unchanged; the Tools handlers do not
				' read them.
				mnuToolsDebug_Click(sender, e)
				Exit Sub
				
			Case tbBtnPBO.Tag
				mnuToolsPBO_Click(sender, e)
				Exit Sub
				
			Case tbBtnColorCalc.Tag
				Try
					' Same launch as the Tools menu, but errors are caught here instead of being
					' suppressed with On Error.
					System.Diagnostics.Process.Start("colorCalc.exe")
				Catch ex As Exception
				End Try
				Exit Sub
				
		End Select
		
	End Sub
	
	Private Sub btnLeftClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLeftClose.Click
		
		' The user flag is set before visibility is flipped, so it stays True whatever the flip
		' produces.
		UI.LeftPaneOffByUser = True
		
		ShowLeftPane = Not ShowLeftPane
		
	End Sub
	
	Private Sub btnRightClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRightClose.Click
		' Unlike the left close button, this one sets visibility to False outright instead of
		' toggling it.
		UI.RightPaneOffByUser = True
		ShowRightPane = False
	End Sub
	
	Private Sub lvwLabels_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwLabels.DoubleClick
		
		On Error Resume Next
		' The label's Tag holds a line number that is passed to the editor's two-argument
		' GetFirstCharIndexOfLine; if no item is selected, Item(0) fails and On Error skips the
		' jump.
		Docs(giCurDoc).RTB.GetFirstCharIndexOfLine(lvwLabels.SelectedItems.Item(0).Tag, True)
		Docs(giCurDoc).RTB.Focus()
		
	End Sub
	
	Private Sub tvwStruct_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvwStruct.DoubleClick
		
		Dim nodX As System.Windows.Forms.TreeNode
		
		nodX = tvwStruct.SelectedNode
		
		' A structure node's Tag holds a character offset, so this moves the caret to where that
		' class starts.
		Docs(giCurDoc).RTB.SelectionStart = nodX.Tag
		Docs(giCurDoc).RTB.Focus()
		
		nodX = Nothing
		
	End Sub
	
	Private Sub tvwStruct_BeforeSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwStruct.BeforeSelect
		
		' Runs before the selection changes, so SelectedNode is still the old node; it is saved so
		' mnucClassesLastItem can return to it.
		tvwStruct.Tag = tvwStruct.SelectedNode
		
	End Sub
	
	Private Sub tvwStruct_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwStruct.MouseDown
		
		' A TreeView does not select a node on right-click, so the node under the mouse is
		' selected here and the context menu acts on it; this also fires BeforeSelect, which saves
		' the prior node.
		Dim nodTmp As TreeNode = tvwStruct.GetNodeAt(e.X, e.Y)
		
		If Not (nodTmp Is Nothing) Then
			If e.Button = MouseButtons.Right Then
				tvwStruct.SelectedNode = nodTmp
			End If
		End If
		
	End Sub
	
	Private Sub tvwTemplates_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvwTemplates.DoubleClick
		
		Dim nodX As System.Windows.Forms.TreeNode
		
		nodX = tvwTemplates.SelectedNode
		
		' Only leaf templates are inserted; for example, a node "FOO" tagged "1" inserts "#define
		' FOO", a tab, "1" and then a newline at the caret, because the second assignment lands
		' after the first inserted text.
		If nodX.Nodes.Count = 0 Then
			Docs(giCurDoc).RTB.SelectedText = "#define " & nodX.Text & Chr(9) & nodX.Tag
			Docs(giCurDoc).RTB.SelectedText = vbNewLine
		End If
		
		Docs(giCurDoc).RTB.Focus()
		
		nodX = Nothing
	End Sub
	
	Private Sub tabEXT_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabEXT.SelectedIndexChanged
		
		On Error Resume Next
		' Every tab change resets the right pane caption to the structure title, whichever tab was
		' chosen.
		btnRightCaption.Text = GetRsc("FRM_L_TITLE_STRUCT")
		
	End Sub
	
	Private Sub tvwTemplates_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwTemplates.MouseMove
		
		Dim nodTmp As TreeNode = tvwTemplates.GetNodeAt(e.X, e.Y)
		
		' Group nodes have no Tag and clear the tooltip; the tooltip joins name and value with a
		' space, where the inserted text uses a tab.
		If Not (nodTmp Is Nothing) AndAlso Not (nodTmp.Tag Is Nothing) Then
			TTT.SetToolTip(Me.tvwTemplates, "#define " & nodTmp.Text & " " & nodTmp.Tag)
		Else
			TTT.SetToolTip(Me.tvwTemplates, String.Empty)
		End If
		
	End Sub
	
	Private Sub lvwErrors_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwErrors.SizeChanged
		' Keeps the single column 20 pixels narrower than the list; for example, a width of 300
		' gives a column of 280.
		lvwErrors.Columns(0).Width = Me.lvwErrors.Size.Width - 20
	End Sub
	
	Private Sub lvwErrors_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwErrors.DoubleClick
		
		' What an error item's Tag means depends on the document type: a line number for SQF and
		' SQS, a character position for the other listed types; any other type only gets focus.
		On Error Resume Next
		
		' Type of document
		Select Case Docs(giCurDoc).RTB.m_DocType
			Case SHEditBox.DOC_TYPES.SQF, SHEditBox.DOC_TYPES.SQS  ' For SQF and SQS select line
				Docs(giCurDoc).RTB.GetFirstCharIndexOfLine(lvwErrors.SelectedItems.Item(0).Tag, True)
			Case SHEditBox.DOC_TYPES.EXT, SHEditBox.DOC_TYPES.SQM, SHEditBox.DOC_TYPES.CPP, SHEditBox.DOC_TYPES.HPP  ' select line at a specific position
				Docs(giCurDoc).RTB.SelectionStart = lvwErrors.SelectedItems.Item(0).Tag
		End Select
		Docs(giCurDoc).RTB.Focus()
		
	End Sub
	
	Private Sub mnucProjects_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjects.Popup
		
		Dim ctrl As MenuItem
		Dim types As SHEditBox.DOC_TYPES
		Dim fiTmp As IO.FileInfo
		Dim ido As System.Windows.Forms.IDataObject
		
		' With no project node selected, every context item is hidden and disabled.
		If tvwProj.SelectedNode Is Nothing Then
			For Each ctrl In Me.mnucProjects.MenuItems
				ctrl.Visible = False
				ctrl.Enabled = False
			Next 
		Else
			Dim nodTmp As System.Windows.Forms.TreeNode = tvwProj.SelectedNode
			Dim sPath As String = nodTmp.Tag
			
			For Each ctrl In Me.mnucProjects.MenuItems
				ctrl.Visible = True
				ctrl.Enabled = True
			Next 
			
			' Check CLIPBOARD paste candidate (Mono gives Nothing for an empty clipboard)
			ido = If(Clipboard.GetDataObject(), New DataObject)
			ido.GetDataPresent(DataFormats.FileDrop)
			
			' Paste is offered for the FileInfo and DirectoryInfo formats that mnucProjsCopy
			' writes, or for a standard file-drop list.
			If ido.GetDataPresent("System.IO.FileInfo", True) _
				OrElse ido.GetDataPresent("System.IO.DirectoryInfo", True) _
				OrElse ido.GetDataPresent(DataFormats.FileDrop, True) Then
				mnucProjsPaste.Enabled = True
			Else
				mnucProjsPaste.Enabled = False
			End If
			
			If IO.Directory.Exists(sPath) Then
				' Project root folders keep Pack and Paste, but they cannot be renamed, deleted,
				' duplicated or copied; other folders keep every item enabled.
				If (ProjectHandler.IsProjNode(nodTmp)) Then
					mnucProjsRename.Enabled = False
					mnucProjsDelete.Enabled = False
					mnucProjsDuplicate.Enabled = False
					mnucProjsCopy.Enabled = False
				End If
				
				mnucProjsUnpack.Visible = False
				mnucProjsPack.Visible = True
				mnucProjsDecode.Visible = False
				mnucProjsOpen.Visible = False
				mnucProjsSep1.Visible = False
				
			ElseIf IO.File.Exists(sPath) Then
				' File nodes cannot hold new items, so Paste is forced off here even if the
				' clipboard check above enabled it.
				mnucProjsNewFile.Visible = False
				mnucProjsPack.Visible = False
				mnucProjsPaste.Enabled = False
				mnucProjsNewFolder.Visible = False
				
				fiTmp = New IO.FileInfo(sPath)
				types = GetTypeFromExt(fiTmp.Extension)
				
				' Open is enabled for a file that is not yet open and whose type is known or
				' handled externally; a file that is already open disables Open and shows a check
				' only when its type is known.
				If Not IsFileOpened(sPath, -1) Then
					If types = SHEditBox.DOC_TYPES.UNKNOWN Then
						If IsExternalyHandledFile(fiTmp.Extension) Then
							mnucProjsOpen.Enabled = True
						Else
							mnucProjsOpen.Enabled = False
						End If
					Else
						mnucProjsOpen.Enabled = True
					End If
					mnucProjsOpen.Checked = False
				Else
					mnucProjsOpen.Enabled = False
					If types <> SHEditBox.DOC_TYPES.UNKNOWN Then
						mnucProjsOpen.Checked = True
					Else
						mnucProjsOpen.Checked = False
					End If
				End If
				
				' ToUpper makes the extension test case-insensitive, so both "a.pbo" and "a.PBO"
				' show Unpack.
				If fiTmp.Extension.ToUpper.CompareTo(".PBO") = 0 Then
					mnucProjsUnpack.Visible = True
				Else
					mnucProjsUnpack.Visible = False
				End If
				
				If fiTmp.Extension.ToUpper.CompareTo(".BIN") = 0 Then
					mnucProjsDecode.Visible = True
				Else
					mnucProjsDecode.Visible = False
				End If
				
			Else
				' If the path is neither a folder nor a file, for example after it was deleted on
				' disk, every item is hidden.
				For Each ctrl In Me.mnucProjects.MenuItems
					ctrl.Visible = False
				Next 
			End If
		End If
		
	End Sub
	
	Private Sub mnucProjsUnpack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsUnpack.Click
		' Do unpack of PBO
		Dim bRes As Boolean
		Dim sPath As String = tvwProj.SelectedNode.Tag
		
		' Check PBOMngr
		If Not OpenPBOManager(sPath).Equals(IntPtr.Zero) Then
			bRes = SendFileOrDirNameToWndProc(PBOManager.MainWindowHandle, sPath, OFPMDE_INTERCOMM_TYPES.FILE_SEND)
			ShowWindow(PBOManager.MainWindowHandle, 10)
			SetForegroundWindow(PBOManager.MainWindowHandle)
		End If
	End Sub
	
	Private Sub mnucProjsPack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsPack.Click
		' Do pack of Dir to PBO file
		Dim bRes As Boolean
		Dim sPath As String = tvwProj.SelectedNode.Tag
		
		' Check PBOMngr
		If Not OpenPBOManager(sPath).Equals(IntPtr.Zero) Then
			bRes = SendFileOrDirNameToWndProc(PBOManager.MainWindowHandle, sPath, OFPMDE_INTERCOMM_TYPES.DIR_SEND)
			ShowWindow(PBOManager.MainWindowHandle, 10)
			SetForegroundWindow(PBOManager.MainWindowHandle)
		End If
	End Sub
	
	Private Sub mnucProjsDecode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsDecode.Click
		
		'Extract files from a BIN file
		Dim ext As Packager.Extractor
		Dim sp As String = tvwProj.SelectedNode.Tag
		Dim fi As New IO.FileInfo(sp)
		
		' If the file is gone, the handler stops before the wait cursor is shown.
		If Not fi.Exists Then Exit Sub
		
		Me.Cursor = Cursors.WaitCursor
		' DoEvents lets the wait cursor appear before the decode blocks the UI thread.
		Application.DoEvents()
		
		ext = New Packager.Extractor(sp)
		
		Try
			' A False result and an exception both show the same decoding error message.
			If Not ext.DecodeBIN(sp, False) Then
				MsgBox(FormatMsg(GetRsc("ERR_DECODING_BIN"), sp), MsgBoxStyle.Exclamation, "OFPMDE")
			End If
			ext = Nothing
			
			' reload treenode containing decoded data
			ProjectHandler.ReloadNode(tvwProj.SelectedNode.Parent)
		Catch e1 As Exception
			Me.Cursor = Cursors.Default
			MsgBox(FormatMsg(GetRsc("ERR_DECODING_BIN"), sp), MsgBoxStyle.Exclamation, "OFPMDE")
		End Try
		
		Me.Cursor = Cursors.Default
		GC.Collect()
		
	End Sub
	
	Private Sub mnucProjsOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsOpen.Click
		
		Dim fi As New IO.FileInfo(tvwProj.SelectedNode.Tag)
		' Externally handled extensions are passed to OpenExternalyHandledFile; any other file
		' opens in the editor, and the new current document gets focus.
		If IsExternalyHandledFile(fi.Extension) Then
			OpenExternalyHandledFile(fi)
		Else
			FileOpen(fi.FullName, True)
			Docs(giCurDoc).Focus()
		End If
	End Sub
	
	Private Sub mnucProjsRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsRename.Click
		' Rename Node
		tvwProj.LabelEdit = True
		tvwProj.SelectedNode.BeginEdit()
	End Sub
	
	Private Sub mnucProjsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsDelete.Click
		' Delete selected node PHYSICALLY
		
		Dim nodX As TreeNode
		Dim dir As IO.DirectoryInfo
		Dim fi As IO.FileInfo
		
		nodX = tvwProj.SelectedNode
		' Project root nodes are never deleted from here.
		If (ProjectHandler.IsProjNode(nodX)) Then Exit Sub
		
		' Both objects are built from the same path, and whichever reports Exists chooses the
		' branch; if neither exists, nothing is deleted.
		dir = New IO.DirectoryInfo(nodX.Tag)
		fi = New IO.FileInfo(nodX.Tag)
		
		' Check if exists
		If dir.Exists Then
			
			' Check content of dir
			If dir.GetFiles.GetLength(0) > 0 OrElse dir.GetDirectories.GetLength(0) > 0 Then
				' ask user
				If MsgBox(FormatMsg(GetRsc("MNUC_PROJ_CONFIRM_DELETE_DIR"), nodX.Tag), MsgBoxStyle.YesNo + MsgBoxStyle.Question, GetRsc("APP_TITLE_SHORT")) = MsgBoxResult.Yes Then
					ProjectHandler.DeleteNode(nodX)
				End If
			Else
				ProjectHandler.DeleteNode(nodX)
			End If 
			
		ElseIf fi.Exists() Then
			' Check existence of the file
			
			If MsgBox(FormatMsg(GetRsc("MNUC_PROJ_CONFIRM_DELETE_FILE"), nodX.Tag), MsgBoxStyle.YesNo + MsgBoxStyle.Question, GetRsc("APP_TITLE_SHORT")) = MsgBoxResult.Yes Then
				ProjectHandler.DeleteNode(nodX)
			End If
			
		End If
		
	End Sub
	
	Private Sub mnucProjsDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsDuplicate.Click
		
		' Duplicating is refused for project roots, matching the items the popup disables.
		If ProjectHandler.IsProjNode(tvwProj.SelectedNode) = False Then
			ProjectHandler.DuplicateNode(tvwProj.SelectedNode)
		End If
		
	End Sub
	
	Private Sub mnucProjsNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsNewFolder.Click
		
		ProjectHandler.CreateNewFolderNode(tvwProj.SelectedNode, "")
		
	End Sub
	
	Private Sub mnucProjsNewFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsNewFile.Click
		Dim nodTmp As System.Windows.Forms.TreeNode
		Dim nodPrj As System.Windows.Forms.TreeNode
		Dim NewFile As frmNewProjFile
		
		nodTmp = tvwProj.SelectedNode
		' The new-file dialog opens with the project that contains the selected node preselected,
		' and the dialog is disposed once it closes.
		nodPrj = ProjectHandler.GetProjNodeOfNode(nodTmp)
		
		NewFile = New frmNewProjFile
		With NewFile
			.m_StartupProject = ProjectHandler.GetProjID(nodPrj)
			.ShowDialog()
			.Dispose()
		End With
		
		NewFile = Nothing
	End Sub
	
	Private Sub mnucProjsCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsCopy.Click
		Dim ido As System.Windows.Forms.DataObject
		Dim p As String = tvwProj.SelectedNode.Tag
		
		' The clipboard gets a DirectoryInfo or FileInfo stored under its type name, the same
		' formats the project popup checks before enabling Paste.
		If IO.Directory.Exists(p) Then
			ido = New DataObject()
			ido.SetData("System.IO.DirectoryInfo", True, New IO.DirectoryInfo(p))
			Clipboard.SetDataObject(ido)
		ElseIf IO.File.Exists(p) Then
			ido = New System.Windows.Forms.DataObject()
			ido.SetData("System.IO.FileInfo", True, New IO.FileInfo(p))
			Clipboard.SetDataObject(ido)
		End If
	End Sub
	
	Private Sub mnucProjsPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucProjsPaste.Click
		ProjectHandler.Paste()
	End Sub
	
	Private Sub mnucClasses_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucClasses.Popup
		
		Dim bTreeViewStructHasData As Boolean
		Dim ctrl As MenuItem
		'Enable menu only if the tree is built.
		If tvwStruct.Nodes.Count > 0 Then
			bTreeViewStructHasData = True
		End If
		For Each ctrl In Me.mnucClasses.MenuItems
			ctrl.Enabled = bTreeViewStructHasData
		Next ctrl
		
		If Not bTreeViewStructHasData Then Exit Sub
		
		Dim nodTmp As TreeNode = tvwStruct.SelectedNode
		
		' With no selection, or a node whose ImageIndex is 17, only the "last item" command stays
		' enabled.
		If nodTmp Is Nothing OrElse nodTmp.ImageIndex = 17 Then
			For Each ctrl In Me.mnucClasses.MenuItems
				If ctrl IsNot Me.mnucClassesLastItem Then ctrl.Enabled = False
			Next ctrl
		ElseIf nodTmp.Text.IndexOf(" : ") = -1 AndAlso nodTmp.Parent Is Nothing Then
			For Each ctrl In Me.mnucClasses.MenuItems
				If Not ctrl Is Me.mnucClassesLastItem Then ctrl.Enabled = False
			Next ctrl
		ElseIf nodTmp.Text.IndexOf(" : ") = -1 Then
			Me.mnucClassesBase.Enabled = False
			Exit Sub
		End If
		
	End Sub
	
	Private Sub mnucClassesBase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucClassesBase.Click
		
		StructGotoBaseClassNode(tvwStruct.SelectedNode)
		
	End Sub
	
	Private Sub mnucClassesParent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucClassesParent.Click
		
		StructGotoParentClassNode(tvwStruct.SelectedNode)
		
	End Sub
	
	Private Sub mnucClassesRoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucClassesRoot.Click
		
		StructGotoRootClassNode(tvwStruct.SelectedNode)
		
	End Sub
	
	Private Sub mnucClassesLastItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnucClassesLastItem.Click
		Dim nodTmp As TreeNode
		' Tag holds the node saved by BeforeSelect; selecting it fires BeforeSelect again and
		' stores the current node, so using this twice moves back and forth between the same two
		' nodes.
		If Not tvwStruct.Tag Is Nothing Then
			nodTmp = tvwStruct.Tag
			tvwStruct.SelectedNode = nodTmp
			nodTmp.EnsureVisible()
		End If
	End Sub
	
End Class
