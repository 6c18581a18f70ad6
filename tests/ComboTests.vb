Imports ExplorerControls

Public Class ComboTests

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
            Assert.True(browser.SelectFolder(tree.Item("sub", "deep")))
            Dim deep As ExpComboItem = browser.SelectedComboItem
            Assert.Equal(tree.Item("sub", "deep"), deep.CShItem.Path)
            Assert.Equal(tree.Item("sub"), deep.Parent.CShItem.Path)
            Assert.Equal(tree.Root, deep.Parent.Parent.CShItem.Path)
            Assert.Equal(deep.Parent.Level + 1, deep.Level)
            Dim items As List(Of String) = Paths(browser)
            Assert.Equal(items.IndexOf(tree.Item("sub")) + 1, items.IndexOf(deep.CShItem.Path))

            ' Another branch replaces the chain below the folder they share.
            Assert.True(browser.SelectFolder(tree.Item("other")))
            items = Paths(browser)
            Assert.Contains(tree.Root, items)
            Assert.DoesNotContain(tree.Item("sub"), items)
            Assert.DoesNotContain(tree.Item("sub", "deep"), items)
            Assert.Equal(tree.Item("other"), browser.SelectedComboItem.CShItem.Path)

            Assert.False(browser.SelectFolder(tree.Item("missing")))
            Assert.False(browser.SelectFolder(tree.Item("a.txt")))
            browser.RootDirectory = ExpTree.StartDir.MyDocuments
            Assert.Equal(ExpTree.StartDir.None, browser.StartUpDirectory)
            Assert.Equal(CShItem.GetCShItem(ShellDll.CSIDL.MYDOCUMENTS).Path, browser.SelectedComboItem.CShItem.Path)
            Assert.False(browser.SelectFolder(tree.Root))
        End Using
    End Sub

    <Fact>
    Public Sub BackForwardAndUpOneWalkTheHistory()
        Using tree As New TestTree
            Dim browser As Browser = tree.ShowBrowser()
            browser.SelectFolder(tree.Item("sub"))
            browser.SelectFolder(tree.Item("sub", "deep"))
            browser.Back()
            Assert.Equal(tree.Item("sub"), browser.SelectedComboItem.CShItem.Path)
            browser.Back()
            Assert.Equal(tree.Root, browser.SelectedComboItem.CShItem.Path)
            Assert.True(browser.btnFoward.Enabled)
            browser.Foward()
            browser.Foward()
            Assert.Equal(tree.Item("sub", "deep"), browser.SelectedComboItem.CShItem.Path)
            Assert.False(browser.btnFoward.Enabled)

            browser.UpOne()
            Assert.Equal(tree.Item("sub"), browser.SelectedComboItem.CShItem.Path)
            Assert.Equal(tree.Item("sub"), tree.Browser.expLV.Items(0).CShItem.Parent.Path)

            ' Going elsewhere drops "deep" from the combo, and Back then drops the history.
            browser.SelectFolder(tree.Item("sub", "deep"))
            browser.SelectFolder(tree.Item("other"))
            browser.Back()
            Assert.Equal(tree.Item("other"), browser.SelectedComboItem.CShItem.Path)
            Assert.False(browser.btnBack.Enabled)
        End Using
    End Sub

End Class
