Imports System.ComponentModel
Imports ExplorerControls

Public Class ListGroupsMenusAndEditingTests

    ''' <summary>
    ''' Returns the Name, not the Header, of the group the listed item was put in.
    ''' </summary>
    Private Shared Function GroupOf(ByVal tree As TestTree, ByVal name As String) As String
        Return tree.ListItem(name).Group.Name
    End Function

    <Fact>
    Public Sub GroupsBySizeDateAndHandler()
        Using tree As New TestTree
            ' The zero-byte file is for the Zero band. The dates are set so that b.log falls in
            ' Yesterday, and picture.png and empty in ALongTimeAgo.
            File.WriteAllText(tree.Item("empty"), "")
            File.SetLastWriteTime(tree.Item("b.log"), Date.Today.AddDays(-1))
            File.SetLastWriteTime(tree.Item("picture.png"), New Date(2001, 1, 1))
            File.SetLastWriteTime(tree.Item("empty"), New Date(2001, 1, 1))
            Dim browser As Browser = tree.ShowBrowser()
            ' Groups follow the sort column. Columns(1) is Size, so the groups are size bands in
            ' ascending order, with the folders in Folder last.
            browser.SortByColumn(browser.Columns(1), SortOrder.Ascending)
            browser.Grouped = True
            Assert.True(browser.expLV.ShowGroups)
            Assert.Equal({"Zero", "Tiny", "Small", "Folder"}, browser.ExpListGroups.Cast(Of ListViewGroup).Select(Function(g) g.Name))
            Assert.Equal("Tiny", GroupOf(tree, "a.txt"))
            Assert.Equal("Small", GroupOf(tree, "b.log"))
            Assert.Equal("Folder", GroupOf(tree, "sub"))
            Assert.Equal(Global.ExplorerControls.My.Resources.ControlStrings.Zero, browser.ExpListGroups("Zero").Header)

            ' Sorting by Columns(3) regroups by modification date without Grouped being set again.
            browser.SortByColumn(browser.Columns(3), SortOrder.Ascending)
            Assert.Equal("Today", GroupOf(tree, "a.txt"))
            Assert.Equal("Yesterday", GroupOf(tree, "b.log"))
            Assert.Equal("ALongTimeAgo", GroupOf(tree, "picture.png"))
            browser.RefreshBrowser()
            Assert.Equal("ALongTimeAgo", GroupOf(tree, "empty"))

            ' With CustomGrouping on, the Group event gets the built-in group name and may replace
            ' it: "Today" becomes New, and every other name becomes Old.
            browser.Columns(3).CustomGrouping = True
            AddHandler browser.Group, Sub(sender, e) e.GroupName = If(e.GroupName = "Today", "New", "Old")
            browser.RefreshBrowser()
            Assert.Equal("New", GroupOf(tree, "a.txt"))
            Assert.Equal("Old", GroupOf(tree, "b.log"))

            ' Turning grouping off hides the groups and also empties ExpListGroups.
            browser.Grouped = False
            Assert.False(browser.expLV.ShowGroups)
            Assert.Empty(browser.ExpListGroups)
        End Using
    End Sub

    <Fact>
    Public Sub DefaultMenuAndRightClicks()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim menu As ContextMenuStrip = browser.DefaultContextMenu
            Dim view As ToolStripMenuItem = CType(menu.Items(0), ToolStripMenuItem)
            Dim groups As ToolStripMenuItem = CType(menu.Items(2), ToolStripMenuItem)
            ' Raising OnOpening updates the check marks. In the five-entry view submenu only the
            ' third entry is checked for the browser's starting view.
            TestTree.Raise(menu, "OnOpening", New CancelEventArgs)
            Assert.Equal({False, False, True, False, False}, view.DropDownItems.Cast(Of ToolStripMenuItem).Select(Function(i) i.Checked))
            ' The second top-level entry has one sub-entry per column.
            Assert.Equal(browser.Columns.Count, CType(menu.Items(1), ToolStripMenuItem).DropDownItems.Count)
            Assert.True(menu.Items(5).Enabled)
            view.DropDownItems(3).PerformClick()
            Assert.Equal(ExpListView.Thumbnail, browser.View)
            groups.PerformClick()
            TestTree.Raise(menu, "OnOpening", New CancelEventArgs)
            Assert.True(groups.Checked And browser.Grouped)
            ' After the browser moves to My Computer, menu entry 5 is expected to be disabled,
            ' where it was enabled in the test folder.
            browser.SelectFolder(ExpTree.StartDir.MyComputer)
            TestTree.Raise(menu, "OnOpening", New CancelEventArgs)
            Assert.False(menu.Items(5).Enabled)

            ' WM_CONTEXTMENU carries the screen point: on the header the column menu opens, below it
            ' the default menu.
            browser.View = ExpListView.Details
            Dim list As ExpList = browser.expLV
            For Each y As Integer In {5, 60}
                Dim point As Point = list.PointToScreen(New Point(20, y))
                ' &H7B is WM_CONTEXTMENU. lParam packs the screen point with Y in the high 16 bits
                ' and X in the low 16: the point (300, 200) gives 200 << 16 Or 300. y = 5 falls on
                ' the header and y = 60 below it.
                Dim message As Message = Message.Create(list.Handle, &H7B, list.Handle, New IntPtr(point.Y << 16 Or point.X))
                ' WndProc is protected, so reflection calls it directly with the built message.
                list.GetType().GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, New Object() {message})
            Next
            ' Both menus are still open after the loop; closing them keeps them from lingering
            ' after the test.
            Assert.True(list.columnContextMenu.Visible)
            Assert.True(menu.Visible)
            list.columnContextMenu.Close()
            menu.Close()
        End Using
    End Sub

    <Fact>
    Public Sub NewFolderTwice()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim made As New List(Of String)
            AddHandler browser.NewFolder, Sub(sender, e) made.Add(e.Item.CShItem.Path)
            browser.AllowRename = False
            browser.expLV.CreateNewFolder()
            browser.expLV.CreateNewFolder()
            ' The second folder gets " (2)" because "New Folder" already exists, and the newest
            ' folder is the only item selected.
            Assert.Equal({tree.Item("New Folder"), tree.Item("New Folder (2)")}, made)
            Assert.True(Directory.Exists(tree.Item("New Folder (2)")))
            Assert.Equal("New Folder (2)", browser.SelectedListItems(0).Text)
            Assert.Equal(1, browser.SelectedListItems.Count)
            ' With AllowNewFolders off, CreateNewFolder makes nothing and raises no NewFolder
            ' event.
            browser.AllowNewFolders = False
            browser.expLV.CreateNewFolder()
            Assert.Equal(2, made.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RenamingOnDiskAndRefused()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim list As ExpList = browser.expLV
            Dim index As Integer = list.Items.IndexOf(tree.ListItem("a.txt"))
            ' A label edit renames the file on disk and updates the item at the same index to the
            ' new path.
            TestTree.Raise(list, "OnAfterLabelEdit", New LabelEditEventArgs(index, "renamed.txt"))
            Assert.True(File.Exists(tree.Item("renamed.txt")))
            Assert.Equal(tree.Item("renamed.txt"), list.Items(index).CShItem.Path)

            Dim caption As String = Nothing
            ' Renaming onto b.log, which already exists, shows an error box. The timer records its
            ' caption and closes it, and the edit is then cancelled.
            Dim closer As Timer = TestTree.WhenModal(Sub()
                                                         Dim box As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                                         caption = box.Text
                                                         box.Close()
                                                     End Sub)
            Dim refused As New LabelEditEventArgs(index, "b.log")
            TestTree.Raise(list, "OnAfterLabelEdit", refused)
            closer.Dispose()
            Assert.True(refused.CancelEdit)
            Assert.Equal(Global.ExplorerControls.My.Resources.ControlStrings._Error, caption)
            Assert.True(File.Exists(tree.Item("renamed.txt")))

            browser.AllowRename = False
            Dim edit As New LabelEditEventArgs(index)
            ' With AllowRename off, an edit is cancelled before it starts.
            TestTree.Raise(list, "OnBeforeLabelEdit", edit)
            Assert.True(edit.CancelEdit)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageChangesTheTexts()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Try
                ' Language changes column headers and menu texts. Finally puts back
                ' OperatingSystem so the texts expected by other tests are unchanged.
                browser.Language = Language.Deutsch
                Assert.Equal({"Name", "Größe", "Typ", "Geändert"}, browser.Columns.Cast(Of ExpListColumn).Select(Function(c) c.Text))
                Assert.Equal("Ansicht", browser.DefaultContextMenu.Items(0).Text)
                browser.Language = Language.English
                Assert.Equal({"Name", "Size", "Type", "Modified"}, browser.Columns.Cast(Of ExpListColumn).Select(Function(c) c.Text))
                Assert.Equal("View", browser.DefaultContextMenu.Items(0).Text)
            Finally
                browser.Language = Language.OperatingSystem
            End Try
        End Using
    End Sub

End Class
