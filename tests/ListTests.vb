Imports ExplorerControls

Public Class ListTests

    <Fact>
    Public Sub ListingShowsTheFolderWithColumnTexts()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim changed As Integer = 0
            Dim added As ExpListItem() = Nothing
            ' SelectedFolderChanged is counted once per selection, and ItemsAdded carries the
            ' items that were added to the list.
            AddHandler browser.SelectedFolderChanged, Sub() changed += 1
            AddHandler browser.ItemsAdded, Sub(sender, e) added = e.Items
            browser.SelectFolder(tree.Item("sub"))
            Assert.Equal(1, changed)
            Assert.Equal({"deep"}, tree.Texts())
            Assert.Single(added)

            browser.SelectFolder(tree.Root)
            ' .hidden is listed because the browser shows hidden files by default here.
            Assert.Equal({".hidden", "a.txt", "b.log", "other", "picture.png", "sub"}, tree.Texts().OrderBy(Function(n) n))
            Dim columns As String() = {"Name", "Size", "Type", "LastModified"}
            For i As Integer = 0 To columns.Length - 1
                Assert.Equal(columns(i), browser.Columns(i).Name)
            Next
            Dim a As ExpListItem = tree.ListItem("a.txt")
            ' "g" is the current culture's short date and time pattern, the same text the Modified
            ' column shows.
            Dim modified As String = File.GetLastWriteTime(tree.Item("a.txt")).ToString("g")
            ' Sizes are shown in KB (a.txt "1 KB", b.log "20 KB"). A folder has an empty size and
            ' the type "File Folder".
            Assert.Equal({"a.txt", "1 KB", "TXT File", modified}, a.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
            Assert.Equal("20 KB", tree.ListItem("b.log").SubItems(1).Text)
            Assert.Equal({"sub", "", "File Folder"}, tree.ListItem("sub").SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(3).Select(Function(s) s.Text))
        End Using
    End Sub

    <Fact>
    Public Sub ActivatingAFolderOpensItAndAFileRaisesFileActivate()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim activated As New List(Of String)
            AddHandler browser.FolderActivate, Sub(sender, e) activated.Add("folder " & e.Item.Text)
            AddHandler browser.FileActivate, Sub(sender, e) activated.Add("file " & e.Item.Text)
            browser.FileOpenOnActivate = False
            tree.ListItem("a.txt").Selected = True
            ' Activation acts on the selected item: a file raises FileActivate, and a folder
            ' raises FolderActivate and is opened in both combo and list.
            TestTree.Raise(browser.expLV, "OnItemActivate", EventArgs.Empty)
            tree.ListItem("a.txt").Selected = False
            tree.ListItem("sub").Selected = True
            TestTree.Raise(browser.expLV, "OnItemActivate", EventArgs.Empty)
            Assert.Equal({"file a.txt", "folder sub"}, activated)
            Assert.Equal(tree.Item("sub"), browser.SelectedComboItem.CShItem.Path)
            Assert.Equal({"deep"}, tree.Texts())
        End Using
    End Sub

    <Fact>
    Public Sub EachView()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim list As ListView = browser.expLV
            ' These five values cast one to one onto the WinForms View values.
            For Each view As ExpListView In {ExpListView.LargeIcon, ExpListView.SmallIcon, ExpListView.List, ExpListView.Details, ExpListView.Tile}
                browser.View = view
                Assert.Equal(CType(view, View), list.View)
            Next
            ' Thumbnail has no WinForms counterpart. The list runs as LargeIcon with a 96x96 image
            ' list holding one image per item, and leaving Thumbnail puts the shared system large
            ' list back.
            browser.View = ExpListView.Thumbnail
            Assert.Equal(ExpListView.Thumbnail, browser.View)
            Assert.Equal(View.LargeIcon, list.View)
            Assert.Equal(New Size(96, 96), list.LargeImageList.ImageSize)
            Assert.Equal(browser.ExpListItems.Count, list.LargeImageList.Images.Count)
            browser.View = ExpListView.Details
            Assert.Same(SystemImageListManager.LargeImageList, list.LargeImageList)
        End Using
    End Sub

    <Fact>
    Public Sub HidingAndShowingColumns()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            Dim menu As ToolStripItemCollection = browser.expLV.columnContextMenu.Items
            ' The column menu has six entries, and the first one is disabled.
            Assert.Equal(6, menu.Count)
            Assert.False(menu(0).Enabled)
            Dim size As ToolStripMenuItem = CType(menu(1), ToolStripMenuItem)
            Dim path As ToolStripMenuItem = CType(menu(4), ToolStripMenuItem)
            Assert.True(size.Checked)
            Assert.False(path.Checked)

            ' Hiding Size removes it from Columns and shifts the subitems left, so the type text
            ' moves to index 1.
            size.PerformClick()
            Assert.False(size.Checked)
            Assert.Equal(3, browser.Columns.Count)
            Assert.Equal("TXT File", tree.ListItem("a.txt").SubItems(1).Text)
            ' Path is added after Name, Type and LastModified, at index 3, and shows the full
            ' path.
            path.PerformClick()
            Assert.True(path.Checked)
            Assert.Equal("Path", browser.Columns(3).Name)
            Assert.Equal(tree.Item("a.txt"), tree.ListItem("a.txt").SubItems(3).Text)
            ' Making a column that is already visible visible again adds no duplicate: the count
            ' stays at 4.
            CType(path.Tag, ExpListColumn).Visible = True
            Assert.Equal(4, browser.Columns.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SortingByNameSizeAndDate()
        Using tree As New TestTree
            File.SetLastWriteTime(tree.Item("b.log"), New Date(2001, 1, 1))
            File.SetLastWriteTime(tree.Item(".hidden"), New Date(2002, 1, 1))
            File.SetLastWriteTime(tree.Item("picture.png"), New Date(2003, 1, 1))
            File.SetLastWriteTime(tree.Item("a.txt"), New Date(2004, 1, 1))
            ' c.dat is 3000 bytes, shown as 3 KB, against b.log's 20 KB. The dates give a modified
            ' order of c.dat, b.log, .hidden, picture.png, a.txt.
            File.WriteAllBytes(tree.Item("c.dat"), New Byte(2999) {})
            File.SetLastWriteTime(tree.Item("c.dat"), New Date(2000, 1, 1))
            Dim browser As Browser = tree.ShowBrowser()
            Dim sorts As New List(Of String)
            AddHandler browser.BeforeSort, Sub(sender, e) sorts.Add("before " & e.Column.Name & " " & e.Order.ToString())
            AddHandler browser.AfterSort, Sub(sender, e) sorts.Add("after " & e.Column.Name)

            ' A first click sorts ascending, with folders first and then files by name. "." sorts
            ' before letters, so .hidden comes before a.txt. BeforeSort and AfterSort bracket the
            ' sort.
            TestTree.Raise(browser.expLV, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal({"other", "sub", ".hidden", "a.txt", "b.log", "c.dat", "picture.png"}, tree.Texts())
            Assert.Equal({"before Name Ascending", "after Name"}, sorts)
            ' A second click on the same column reverses the whole order, which puts the folders
            ' last.
            TestTree.Raise(browser.expLV, "OnColumnClick", New ColumnClickEventArgs(0))
            Assert.Equal(SortOrder.Descending, browser.SortOrder)
            Assert.Equal({"picture.png", "c.dat", "b.log", "a.txt", ".hidden", "sub", "other"}, tree.Texts())

            ' By bytes, not by the text "3 KB" against "20 KB"; folders have no size text, so they go
            ' last in either order.
            browser.SortByColumn(browser.Columns(1), SortOrder.Ascending)
            Assert.Equal({"c.dat", "b.log"}, tree.Texts().Skip(3).Take(2))
            browser.SortByColumn(browser.Columns(1), SortOrder.Descending)
            Assert.Equal({"b.log", "c.dat"}, tree.Texts().Take(2))
            Assert.Equal({"other", "sub"}, tree.Texts().Skip(5).OrderBy(Function(n) n))

            browser.SortByColumn(browser.Columns(3), SortOrder.Ascending)
            ' Sorting by date keeps the two folders first, then lists the files oldest first by
            ' the dates set above.
            Assert.Equal({"c.dat", "b.log", ".hidden", "picture.png", "a.txt"}, tree.Texts().Skip(2))
            Assert.Same(browser.Columns(3), browser.SortColumn)
            ' The sort column and order survive RefreshBrowser.
            browser.RefreshBrowser()
            Assert.Equal({"c.dat", "b.log", ".hidden", "picture.png", "a.txt"}, tree.Texts().Skip(2))
            ' The comparer returns y's length minus x's, so longer names come first: picture.png,
            ' with 11 characters, leads.
            browser.Columns(3).ExpListItemSorter = Comparer(Of Object).Create(Function(x, y) CType(y, ListViewItem).Text.Length - CType(x, ListViewItem).Text.Length)
            browser.SortByColumn(browser.Columns(3), SortOrder.Ascending)
            Assert.Equal("picture.png", tree.Texts()(0))
        End Using
    End Sub

    <Fact>
    Public Sub FilterAndHiddenFiles()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            ' .hidden is listed in the Normal state.
            Assert.Equal(ExpListItemState.Normal, tree.ListItem(".hidden").State)
            ' Patterns match without regard to case, and the leading space in " *.png" does not
            ' stop it matching. Folders stay listed whatever the filter.
            browser.Filter = {"*.TXT", " *.png"}
            browser.RefreshBrowser()
            Assert.Equal({"a.txt", "other", "picture.png", "sub"}, tree.Texts().OrderBy(Function(n) n))
            browser.Filter = {""}
            ' With hidden files off, only .hidden is left out, and b.log is listed again.
            browser.ShowHiddenFiles = False
            browser.RefreshBrowser()
            Assert.Equal({"a.txt", "b.log", "other", "picture.png", "sub"}, tree.Texts().OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub StateComesBackThroughXmlDataSetAndRegistry()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            browser.View = ExpListView.Tile
            ' Items(1) hides Size and Items(5) shows Created, so the saved columns are Name, Type,
            ' LastModified, Created. Columns(1) is Type once Size is hidden.
            browser.expLV.columnContextMenu.Items(1).PerformClick()
            browser.expLV.columnContextMenu.Items(5).PerformClick()
            browser.SelectFolder(tree.Item("sub"))
            browser.SortByColumn(browser.Columns(1), SortOrder.Descending)
            browser.Grouped = True
            Dim xml As String = tree.Item("state.xml")
            browser.SaveState(xml)
            Dim saved As Data.DataSet = browser.SaveState()
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ExplorerControls.Tests")
            browser.SaveState(key)

            ' Each loader reads one store (XML file, DataSet or registry key) into a new Browser
            ' and returns the saved Size, which must equal the original browser's.
            Dim loaders As Func(Of Browser, Size)() = {Function(b) b.LoadState(xml), Function(b) b.LoadState(saved, True), Function(b) b.LoadState(key, True)}
            For Each load As Func(Of Browser, Size) In loaders
                Using form As New Form
                    Dim other As New Browser
                    form.Controls.Add(other)
                    form.Show()
                    Assert.Equal(browser.Size, load(other))
                    Assert.Equal(ExpListView.Tile, other.View)
                    Assert.Equal({"Name", "Type", "LastModified", "Created"}, other.Columns.Cast(Of ExpListColumn).Select(Function(c) c.Name))
                    Assert.Equal(tree.Item("sub"), other.SelectedComboItem.CShItem.Path)
                    Assert.Equal("Type", other.SortColumn.Name)
                    Assert.Equal(SortOrder.Descending, other.SortOrder)
                    Assert.True(other.Grouped)
                End Using
            Next
            ' The key is closed before the test subtree is deleted.
            key.Close()
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\ExplorerControls.Tests")
        End Using
    End Sub

    <Fact>
    Public Sub DecodeURLUndoesEscapes()
        ' %20 becomes a space and %25 a percent sign. The result is decoded only once, so "%/" is
        ' left as it is, and text without escapes comes back unchanged.
        Assert.Equal("file:///tmp/a b%/c", ExpList.DecodeURL("file:///tmp/a%20b%25/c"))
        Assert.Equal("C:\plain path", ExpList.DecodeURL("C:\plain path"))
    End Sub

End Class
