Imports ExplorerControls

Public Class ComboTests

    ''' <summary>
    ''' Collects each combo entry's path in the combo's own order, so tests can compare positions
    ''' and membership as plain strings.
    ''' </summary>
    Private Shared Function Paths(ByVal browser As Browser) As List(Of String)
        Dim result As New List(Of String)
        For Each item As ExpComboItem In browser.ExpComboItems
            result.Add(item.CShItem.Path)
        Next
        Return result
    End Function

    <Fact>
    Public Sub SelectingAFolderListsItsChain()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            ' SelectFolder returns True for an existing folder, and the combo then holds the whole
            ' chain from the root down to it, each entry one Level deeper than its Parent.
            Assert.True(browser.SelectFolder(tree.Item("sub", "deep")))
            Dim deep As ExpComboItem = browser.SelectedComboItem
            Assert.Equal(tree.Item("sub", "deep"), deep.CShItem.Path)
            Assert.Equal(tree.Item("sub"), deep.Parent.CShItem.Path)
            Assert.Equal(tree.Root, deep.Parent.Parent.CShItem.Path)
            Assert.Equal(deep.Parent.Level + 1, deep.Level)
            Dim items As List(Of String) = Paths(browser)
            ' The selected folder sits directly after its parent: if sub is at index 1, deep is
            ' expected at index 2.
            Assert.Equal(items.IndexOf(tree.Item("sub")) + 1, items.IndexOf(deep.CShItem.Path))

            ' Another branch replaces the chain below the folder they share.
            Assert.True(browser.SelectFolder(tree.Item("other")))
            items = Paths(browser)
            Assert.Contains(tree.Root, items)
            Assert.DoesNotContain(tree.Item("sub"), items)
            Assert.DoesNotContain(tree.Item("sub", "deep"), items)
            Assert.Equal(tree.Item("other"), browser.SelectedComboItem.CShItem.Path)

            ' A path that does not exist and a path to a file are both refused with False rather
            ' than an exception.
            Assert.False(browser.SelectFolder(tree.Item("missing")))
            Assert.False(browser.SelectFolder(tree.Item("a.txt")))
            ' Setting RootDirectory after StartUpDirectory is expected to reset StartUpDirectory
            ' to None, leave no combo entry selected (-1), and put My Documents first in the
            ' combo.
            browser.StartUpDirectory = ExpTree.StartDir.MyComputer
            browser.RootDirectory = ExpTree.StartDir.MyDocuments
            Assert.Equal(ExpTree.StartDir.None, browser.StartUpDirectory)
            Assert.Equal(-1, browser.SelectedComboIndex)
            Assert.Equal(CShItem.GetCShItem(ShellDll.CSIDL.MYDOCUMENTS).Path, Paths(browser)(0))
            ' Once My Documents is the root, the test tree lies outside it, so selecting the
            ' tree's root fails.
            Assert.False(browser.SelectFolder(tree.Root))
        End Using
    End Sub

    <Fact>
    Public Sub BuildComboListsTheSortedSubFolders()
        Using tree As New TestTree
            Directory.CreateDirectory(tree.Item(".secret"))
            Directory.CreateDirectory(tree.Item("Alpha"))
            Dim browser As Browser = tree.ShowBrowser()
            browser.ShowHiddenFiles = False
            ' BuildCombo lists the root followed by its subfolders in name order, leaves no entry
            ' selected, and, with ShowHiddenFiles off, does not list .secret.
            Assert.True(browser.BuildCombo(CShItem.GetCShItem(tree.Root)))
            Assert.Equal({tree.Root, tree.Item("Alpha"), tree.Item("other"), tree.Item("sub")}, Paths(browser))
            Assert.Equal(-1, browser.SelectedComboIndex)
            browser.ShowHiddenFiles = True
            ' Rebuilding with ShowHiddenFiles on lists .secret as well.
            Assert.True(browser.BuildCombo(CShItem.GetCShItem(tree.Root), False))
            Assert.Contains(tree.Item(".secret"), Paths(browser))
            ' A file is not a folder, so BuildCombo refuses it with False.
            Assert.False(browser.BuildCombo(CShItem.GetCShItem(tree.Item("a.txt"))))
        End Using
    End Sub

    <Fact>
    Public Sub BackForwardAndUpOneWalkTheHistory()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            browser.SelectFolder(tree.Item("sub"))
            browser.SelectFolder(tree.Item("sub", "deep"))
            ' Back walks the visits in reverse: deep, then sub, then root; after two steps Forward
            ' becomes available.
            browser.Back()
            Assert.Equal(tree.Item("sub"), browser.SelectedComboItem.CShItem.Path)
            browser.Back()
            Assert.Equal(tree.Root, browser.SelectedComboItem.CShItem.Path)
            Assert.True(browser.btnFoward.Enabled)
            browser.Foward()
            browser.Foward()
            Assert.Equal(tree.Item("sub", "deep"), browser.SelectedComboItem.CShItem.Path)
            ' Back at the newest visit, there is nothing left to step forward to.
            Assert.False(browser.btnFoward.Enabled)

            ' UpOne selects the parent and lists it, which is why the first list item's parent is
            ' sub.
            browser.UpOne()
            Assert.Equal(tree.Item("sub"), browser.SelectedComboItem.CShItem.Path)
            Assert.Equal(tree.Item("sub"), tree.Browser.expLV.Items(0).CShItem.Parent.Path)

            ' Going elsewhere drops "deep" from the combo, and Back then drops the history.
            browser.SelectFolder(tree.Item("sub", "deep"))
            browser.SelectFolder(tree.Item("other"))
            ' The earlier visits point at entries that are no longer in the combo, so Back is
            ' expected to keep other selected and disable itself.
            browser.Back()
            Assert.Equal(tree.Item("other"), browser.SelectedComboItem.CShItem.Path)
            Assert.False(browser.btnBack.Enabled)

            ' Folders visited twice, both staying in the combo: each step moves the last visit,
            ' not the first.
            browser.BuildCombo(CShItem.GetCShItem(tree.Root))
            ' Trace: the visits are other, sub, other, sub. Three Backs reach the first other, and
            ' two Forwards reach the second other, the third visit.
            For Each folder As String In {"other", "sub", "other", "sub"}
                browser.SelectFolder(tree.Item(folder))
            Next
            browser.Back()
            browser.Back()
            browser.Back()
            browser.Foward()
            browser.Foward()
            Assert.Equal(tree.Item("other"), browser.SelectedComboItem.CShItem.Path)
        End Using
    End Sub

End Class
