Partial Public Class CUIProperties

    ''' <summary>Puts the file at the top of the recent files and of the File menu's list</summary>
    Public Sub AddRecentFile(ByVal sFilePath As String)
        m_RecentFiles = AddRecentItem(MDIFrame.mnuFileRecentFiles, sFilePath, m_MaxRecentFilesCount, _
            AddressOf MDIFrame.mnuFileRecentFile_Clicked)
    End Sub

    ''' <summary>Puts the project folder at the top of the recent projects and of the File menu's list</summary>
    Public Sub AddRecentProject(ByVal sProjectPath As String)
        m_RecentProjs = AddRecentItem(MDIFrame.mnuFileRecentProjs, sProjectPath, m_MaxRecentProjsCount, _
            AddressOf MDIFrame.mnuFileRecentProject_Clicked)
    End Sub

    ''' <summary>
    ''' An item already listed moves to the top, a new one gets the click handler. Items past
    ''' MaxCount are dropped from the bottom. Returns the menu's items, or Nothing when none is left.
    ''' </summary>
    Private Function AddRecentItem(ByVal ParentItem As MenuItem, ByVal ItemText As String, _
            ByVal MaxCount As Byte, ByVal ClickHandler As EventHandler) As MenuItem()
        Dim item As MenuItem
        Dim i As Short = MenuItemExists(ParentItem, ItemText)

        If i > -1 Then
            item = ParentItem.MenuItems(i)
            ParentItem.MenuItems.RemoveAt(i)
        Else
            item = New MenuItem(ItemText)
            AddHandler item.Click, ClickHandler
        End If
        ParentItem.MenuItems.Add(0, item)
        While ParentItem.MenuItems.Count > MaxCount
            ParentItem.MenuItems.RemoveAt(ParentItem.MenuItems.Count - 1)
        End While

        If ParentItem.MenuItems.Count = 0 Then Return Nothing
        Dim items(ParentItem.MenuItems.Count - 1) As MenuItem
        ParentItem.MenuItems.CopyTo(items, 0)
        Return items
    End Function

    ''' <summary>First letter of every keyword upper (True) or lower case</summary>
    Private Sub ChangeKwdDictFirstChars(ByVal bUpper As Boolean)
        For Each dict As Scripting.DictionaryClass In New Scripting.DictionaryClass() {KwdDictSQS, KwdDictEXT, KwdDictCPP}
            If Not dict Is Nothing Then
                ' Keys are the upper-cased keywords, so each value is found again by itself.
                For Each sKwd As String In dict.Items
                    If bUpper Then
                        dict.Item(sKwd) = Char.ToUpper(sKwd.Chars(0)) & sKwd.Substring(1)
                    Else
                        dict.Item(sKwd) = Char.ToLower(sKwd.Chars(0)) & sKwd.Substring(1)
                    End If
                Next
            End If
        Next
    End Sub

End Class
