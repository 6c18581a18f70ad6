Imports ExplorerControls
Imports ExplorerControls.ShellDll

Public Class ShellTests

    <Fact>
    Public Sub ItemsOfAFolderTree()
        Using tree As New TestTree
            ' Runs ln -s with both paths quoted, then waits for the process to exit so that the
            ' link exists before it is looked up below.
            Process.Start("ln", "-s """ & tree.Item("a.txt") & """ """ & tree.Item("link") & """").WaitForExit()
            Dim file As CShItem = CShItem.GetCShItem(tree.Item("a.txt"))
            Assert.Equal("a.txt", file.DisplayName)
            Assert.Equal("TXT File", file.TypeName)
            ' Ten bytes, matching the ten-character a.txt that TestTree writes.
            Assert.Equal(10L, file.Length)
            ' Or does not short-circuit on Booleans, so all four flags are read and every one must
            ' be False.
            Assert.False(file.IsFolder Or file.IsHidden Or file.IsLink Or file.IsDisk)
            Assert.Equal(tree.Root, file.Parent.Path)

            ' The path is passed with a trailing separator, but the next line expects Path to come
            ' back without it.
            Dim folder As CShItem = CShItem.GetCShItem(tree.Item("sub") & Path.DirectorySeparatorChar)
            Assert.Equal(tree.Item("sub"), folder.Path)
            Assert.True(folder.IsFolder)
            Assert.Equal(0L, folder.Length)
            ' TestTree sets no attribute on .hidden, so this check rests on the leading dot of the
            ' name alone.
            Assert.True(CShItem.GetCShItem(tree.Item(".hidden")).IsHidden)
            Assert.True(CShItem.GetCShItem(tree.Item("link")).IsLink)

            Dim root As CShItem = CShItem.GetCShItem(tree.Root)
            ' OrderBy makes the check independent of listing order; only direct children count, so
            ' sub\deep is absent.
            Assert.Equal({"other", "sub"}, root.GetFolders().ConvertAll(Function(i) i.DisplayName).OrderBy(Function(n) n))
            ' The hidden file and the symbolic link are listed as files, and no folder appears.
            Assert.Equal({".hidden", "a.txt", "b.log", "link", "picture.png"}, root.GetFiles().ConvertAll(Function(i) i.DisplayName).OrderBy(Function(n) n))
            Assert.Empty(folder.GetFiles())
            ' A path that does not exist gives Nothing instead of an exception.
            Assert.Null(CShItem.GetCShItem(tree.Item("missing")))
        End Using
    End Sub

    <Fact>
    Public Sub VirtualFoldersAndTheirParents()
        Dim desktop As CShItem = CShItem.GetCShItem(CSIDL.DESKTOP)
        Dim computer As CShItem = CShItem.GetCShItem(CSIDL.DRIVES)
        Dim network As CShItem = CShItem.GetCShItem(CSIDL.NETWORK)
        Assert.Null(desktop.Parent)
        Assert.Equal(CShItem.strSystemFolder, computer.TypeName)
        Assert.Equal(desktop.Path, computer.Parent.Path)
        Assert.Equal(desktop.Path, network.Parent.Path)
        ' Same checks reference identity: a second lookup by the computer's path must return that
        ' exact string object, not just an equal one.
        Assert.Same(computer.Path, CShItem.GetCShItem(computer.Path).Path)
        ' GetRange(0, 3) throws if the desktop has fewer than three folders, and their order is
        ' asserted.
        Assert.Equal({CShItem.GetCShItem(CSIDL.MYDOCUMENTS).Path, computer.Path, network.Path}, _
                     desktop.GetFolders().GetRange(0, 3).ConvertAll(Function(i) i.Path))

        ' The first folder under the computer is taken to be a drive.
        Dim drive As CShItem = computer.GetFolders()(0)
        Assert.True(drive.IsDisk And drive.IsFolder)
        Assert.Equal(computer.Path, drive.Parent.Path)
        ' Path.GetPathRoot of the temp path gives its drive root, whose parent must be the
        ' computer folder.
        Assert.Equal(computer.Path, CShItem.GetCShItem(Path.GetPathRoot(Path.GetTempPath())).Parent.Path)
        Assert.Empty(network.GetFolders())
        Dim recent As CShItem = CShItem.GetCShItem(CSIDL.RECENT)
        Assert.True(Directory.Exists(recent.Path))
    End Sub

    <Fact>
    Public Sub ThumbnailsAndIcons()
        Using tree As New TestTree
            Dim thumbnail As Image = ExplorerControls.Thumbnail.ExtractThumbNail(CShItem.GetCShItem(tree.Item("picture.png")))
            ' The 8x4 picture is scaled by twelve to 96x48, which keeps its 2:1 shape.
            Assert.Equal(New Size(96, 48), thumbnail.Size)
            Dim item As New ExpListItem(CShItem.GetCShItem(tree.Item("a.txt")))
            Assert.Null(item.Thumbnail)
            ' Setting CShItem recomputes Thumbnail, so the text item that had none now gets one.
            item.CShItem = CShItem.GetCShItem(tree.Item("picture.png"))
            Assert.NotNull(item.Thumbnail)
            File.Delete(tree.Item("picture.png"))
            Assert.Null(ExplorerControls.Thumbnail.ExtractThumbNail(CShItem.GetCShItem(tree.Item("a.txt"))))
            File.Copy(tree.Item("a.txt"), tree.Item("text.png"))
            ' A text file copied under a .png name yields no thumbnail, so the extension alone is
            ' not enough.
            Assert.Null(ExplorerControls.Thumbnail.ExtractThumbNail(CShItem.GetCShItem(tree.Item("text.png"))))

            File.WriteAllText(tree.Item("c.txt"), "c")
            Dim text As Integer = SystemImageListManager.GetIconIndex(CShItem.GetCShItem(tree.Item("a.txt")), False, False)
            ' A second .txt file gets the same icon index, while a .log file and a folder get
            ' different ones.
            Assert.Equal(text, SystemImageListManager.GetIconIndex(CShItem.GetCShItem(tree.Item("c.txt")), False, False))
            Assert.NotEqual(text, SystemImageListManager.GetIconIndex(CShItem.GetCShItem(tree.Item("b.log")), False, False))
            Assert.NotEqual(text, SystemImageListManager.GetIconIndex(CShItem.GetCShItem(tree.Item("sub")), False, False))
            ' One index serves both image lists: 32x32 in the large list and 16x16 in the small
            ' one.
            Assert.Equal(New Size(32, 32), SystemImageListManager.LargeImageList.Images(text).Size)
            Assert.Equal(New Size(16, 16), SystemImageListManager.SmallImageList.Images(text).Size)
        End Using
    End Sub

End Class
