Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports ExplorerControls.ShellDll

''' <summary>
''' The file list of a Browser: the children of the folder selected in its ExpCombo, with views,
''' columns, sorting, groups and a default context menu.
''' </summary>
Public Class ExpList
    Inherits ListView

#Region "Events"

    ''' <summary>
    ''' Each handler type passes the list as sender together with one of the nested EventArgs
    ''' classes below.
    ''' </summary>
    Public Delegate Sub FileActivateEventHandler(ByVal sender As Object, ByVal e As ExpListItemEventArgs)
    Public Delegate Sub FolderActivateEventHandler(ByVal sender As Object, ByVal e As ExpListItemEventArgs)
    Public Delegate Sub BeforeSortEventHandler(ByVal sender As Object, ByVal e As ExpListSortEventArgs)
    Public Delegate Sub AfterSortEventHandler(ByVal sender As Object, ByVal e As ExpListSortEventArgs)
    Public Delegate Sub GroupEventHandler(ByVal sender As Object, ByVal e As ExpListGroupEventArgs)
    Public Delegate Sub NewFolderEventHandler(ByVal sender As Object, ByVal e As ExpListItemEventArgs)
    Public Delegate Sub ItemsAddedEventHandler(ByVal sender As Object, ByVal e As ExpListItemsAddedEventArgs)

    ''' <summary>
    ''' FileActivate and FolderActivate come from OnItemActivate, before the file opens or the
    ''' folder is selected. BeforeSort and AfterSort wrap SortByColumn. Group is raised per item in
    ''' SortItems, only for a column with CustomGrouping. NewFolder comes from CreateNewFolder.
    ''' ItemsAdded and then SelectedFolderChanged close each RefreshList.
    ''' </summary>
    Public Event FileActivate As FileActivateEventHandler
    Public Event FolderActivate As FolderActivateEventHandler
    Public Event BeforeSort As BeforeSortEventHandler
    Public Event AfterSort As AfterSortEventHandler
    Public Event Group As GroupEventHandler
    Public Event NewFolder As NewFolderEventHandler
    Public Event ItemsAdded As ItemsAddedEventHandler
    ''' <summary>
    ''' It carries EventArgs.Empty and is raised after the new items are sorted and grouped.
    ''' </summary>
    Public Event SelectedFolderChanged As EventHandler

    Public Class ExpListItemEventArgs
        Inherits EventArgs
        Public Sub New(ByVal item As ExpListItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As ExpListItem
    End Class

    ''' <summary>
    ''' One instance goes to both BeforeSort and AfterSort, holding the column and order asked for.
    ''' </summary>
    Public Class ExpListSortEventArgs
        Inherits EventArgs
        Public Sub New(ByVal column As ExpListColumn, ByVal order As SortOrder)
            Me.Column = column
            Me.Order = order
        End Sub
        Public ReadOnly Property Column As ExpListColumn
        Public ReadOnly Property Order As SortOrder
    End Class

    ''' <summary>
    ''' GroupName starts as the list's own group for the item; a handler may name another.
    ''' </summary>
    Public Class ExpListGroupEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' SortItems reads GroupName back after raising Group, so a handler moves the item by
        ''' assigning it. A name that is no ControlStrings key becomes its own header through
        ''' GroupHeader.
        ''' </summary>
        Public Sub New(ByVal item As ExpListItem, ByVal column As ExpListColumn, ByVal groupName As String)
            Me.Item = item
            Me.Column = column
            Me.GroupName = groupName
        End Sub
        Public ReadOnly Property Item As ExpListItem
        Public ReadOnly Property Column As ExpListColumn
        Public Property GroupName As String
    End Class

    Public Class ExpListItemsAddedEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The array holds the items of one RefreshList, folders then files, in listing order
        ''' before sorting. Hidden and filtered-out children are already gone.
        ''' </summary>
        Public Sub New(ByVal items As ExpListItem())
            Me.Items = items
        End Sub
        Public ReadOnly Property Items As ExpListItem()
    End Class

#End Region

#Region "Collections"

    ''' <summary>
    ''' A typed view of one of the ListView's own collections.
    ''' </summary>
    Public Class ExpListCollection(Of T)
        Implements IEnumerable

        ''' <summary>
        ''' The wrapped list is the ListView's own collection, so Add, Remove and Clear here change
        ''' the control directly.
        ''' </summary>
        Private m_list As IList

        Friend Sub New(ByVal list As IList)
            m_list = list
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                ' Entries are cast to T, so the collection expects the underlying list to hold
                ' only T items.
                Return CType(m_list(index), T)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        ''' <summary>
        ''' The item goes straight into the ListView, and its column texts are not set here;
        ''' RefreshList calls SetItemTexts before adding.
        ''' </summary>
        Public Sub Add(ByVal item As T)
            m_list.Add(item)
        End Sub

        Public Sub Remove(ByVal item As T)
            m_list.Remove(item)
        End Sub

        Public Function IndexOf(ByVal item As T) As Integer
            Return m_list.IndexOf(item)
        End Function

        Public Function Contains(ByVal item As T) As Boolean
            Return m_list.Contains(item)
        End Function

        Public Sub Clear()
            m_list.Clear()
        End Sub

        ''' <summary>
        ''' Enumeration is untyped, so the For Each loops in ExpList name the element type and rely
        ''' on every entry being of it.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' These subclasses give Items, SelectedItems and Columns named types, and only ExpList can
    ''' build them through the Friend constructor.
    ''' </summary>
    Public Class ExpListItemCollection
        Inherits ExpListCollection(Of ExpListItem)
        Friend Sub New(ByVal list As IList)
            MyBase.New(list)
        End Sub
    End Class

    Public Class SelectedExpListItemCollection
        Inherits ExpListCollection(Of ExpListItem)
        Friend Sub New(ByVal list As IList)
            MyBase.New(list)
        End Sub
    End Class

    Public Class ExpListColumnCollection
        Inherits ExpListCollection(Of ExpListColumn)
        Friend Sub New(ByVal list As IList)
            MyBase.New(list)
        End Sub
    End Class

#End Region

#Region "Fields"

    ''' <summary>
    ''' WithEvents lets the combo's SelectedIndexChanged drive RefreshList, and OnItemActivate uses
    ''' the combo to open folders.
    ''' </summary>
    Private WithEvents m_combo As ExpCombo
    ''' <summary>
    ''' This is the folder listed, taken from the combo's selected item. While it is Nothing,
    ''' RefreshList and CreateNewFolder do nothing.
    ''' </summary>
    Private m_folder As CShItem
    Private m_items As ExpListItemCollection
    Private m_selectedItems As SelectedExpListItemCollection
    Private m_columns As ExpListColumnCollection
    ''' <summary>
    ''' The constructor sets it, and SortItems groups by it when no sort column is set.
    ''' </summary>
    Private m_nameColumn As ExpListColumn
    Private m_view As ExpListView = ExpListView.LargeIcon
    ''' <summary>
    ''' It stays Nothing until SortByColumn is called. While it is Nothing or hidden, SortItems
    ''' keeps the order as listed.
    ''' </summary>
    Private m_sortColumn As ExpListColumn
    Private m_sortOrder As SortOrder = SortOrder.None
    Private m_grouped As Boolean = False
    Private m_filter As String()
    Private m_showHidden As Boolean = True
    Private m_fileOpen As Boolean = True
    Private m_folderOpen As Boolean = True
    Private m_allowColumnChanges As Boolean = True
    Private m_allowRename As Boolean = True
    Private m_allowNewFolders As Boolean = True
    Private m_language As Language = Language.OperatingSystem
    Private m_backgroundImage As String = ""
    Private m_backgroundImagePosition As ContentAlignment = ContentAlignment.MiddleCenter

    ''' <summary>
    ''' Holds each column's contextMenuItem, checked while the column is shown.
    ''' </summary>
    Friend columnContextMenu As New ContextMenuStrip
    Private WithEvents m_defaultMenu As New ContextMenuStrip
    ''' <summary>
    ''' The constructor creates these items, and SetMenuTexts gives them their texts.
    ''' </summary>
    Private WithEvents mnuView, mnuSortBy, mnuGroups, mnuRefresh, mnuNewFolder, mnuSelectAll As ToolStripMenuItem

    ''' <summary>
    ''' Windows sends this message for a right-click or the menu key, and WndProc reads the screen
    ''' point from it.
    ''' </summary>
    Private Const WM_CONTEXTMENU As Integer = &H7B

#End Region

    Public Sub New()
        ' The wrappers hold the base collections for the control's whole life, so Items and
        ' MyBase.Items always show the same entries.
        m_items = New ExpListItemCollection(MyBase.Items)
        m_selectedItems = New SelectedExpListItemCollection(MyBase.SelectedItems)
        m_columns = New ExpListColumnCollection(MyBase.Columns)
        ' Both views share the system image lists, so an item's ImageIndex is a system icon index
        ' until SetThumbnails swaps LargeImageList.
        SmallImageList = SystemImageListManager.SmallImageList
        LargeImageList = SystemImageListManager.LargeImageList

        ' The six columns are made in this order, which is also the order of the column menu. The
        ' handlers are attached before Visible is set, so any ColumnAdded or ColumnRemoved that
        ' the setting raises already reaches Column_VisibleChanged.
        For Each type As ExpListColumnType In New ExpListColumnType() {ExpListColumnType.Name, ExpListColumnType.Size, _
                ExpListColumnType.Type, ExpListColumnType.LastModified, ExpListColumnType.Path, ExpListColumnType.Created}
            Dim column As New ExpListColumn(Me, type)
            column.Name = type.ToString()
            columnContextMenu.Items.Add(column.contextMenuItem)
            AddHandler column.ColumnAdded, AddressOf Column_VisibleChanged
            AddHandler column.ColumnRemoved, AddressOf Column_VisibleChanged
            column.Visible = type <> ExpListColumnType.Path And type <> ExpListColumnType.Created
            If type = ExpListColumnType.Name Then m_nameColumn = column
        Next
        ' Column 0 carries the item's text, so the Name column stays.
        m_nameColumn.contextMenuItem.Enabled = False

        ' The view items get no text here, only their ExpListView in Tag. SetMenuTexts fills them
        ' by position, so its array must keep this order: LargeIcon, List, Details, Thumbnail,
        ' Tile.
        mnuView = New ToolStripMenuItem(Nothing, My.Resources.Images.viewMenu)
        For Each view As ExpListView In New ExpListView() {ExpListView.LargeIcon, ExpListView.List, ExpListView.Details, ExpListView.Thumbnail, ExpListView.Tile}
            Dim viewItem As New ToolStripMenuItem()
            viewItem.Tag = view
            ' A click sets the View property rather than MyBase.View, so Thumbnail gets its
            ' pictures.
            AddHandler viewItem.Click, Sub(sender, e) Me.View = CType(CType(sender, ToolStripItem).Tag, ExpListView)
            mnuView.DropDownItems.Add(viewItem)
        Next
        mnuSortBy = New ToolStripMenuItem()
        mnuGroups = New ToolStripMenuItem()
        mnuRefresh = New ToolStripMenuItem(Nothing, My.Resources.Images.refresh)
        mnuNewFolder = New ToolStripMenuItem(Nothing, My.Resources.Images.newFolder)
        mnuSelectAll = New ToolStripMenuItem()
        m_defaultMenu.Items.AddRange(New ToolStripItem() {mnuView, mnuSortBy, mnuGroups, New ToolStripSeparator, _
                                                          mnuRefresh, mnuNewFolder, mnuSelectAll})
        ' Texts come last, because SetMenuTexts writes to every menu item and to the view entries
        ' made above.
        SetMenuTexts()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' The ExpCombo whose selected folder the list shows.
    ''' </summary>
    <DefaultValue(CStr(Nothing))> _
    Public Property ExplorerCombo() As ExpCombo
        Get
            Return m_combo
        End Get
        Set(ByVal value As ExpCombo)
            ' Only the field changes. The list shows a folder on the combo's next
            ' SelectedIndexChanged, not on assignment.
            m_combo = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows only hides the base member, so code that holds the control as a plain ListView still
    ''' reaches the base collection.
    ''' </summary>
    <Browsable(False)> _
    Public Shadows ReadOnly Property Items() As ExpListItemCollection
        Get
            Return m_items
        End Get
    End Property

    <Browsable(False)> _
    Public Shadows ReadOnly Property SelectedItems() As SelectedExpListItemCollection
        Get
            Return m_selectedItems
        End Get
    End Property

    <Browsable(False)> _
    Public Shadows ReadOnly Property Columns() As ExpListColumnCollection
        Get
            Return m_columns
        End Get
    End Property

    ''' <summary>
    ''' Thumbnail is LargeIcon with a 96x96 picture of each item.
    ''' </summary>
    <DefaultValue(GetType(ExpListView), "LargeIcon")> _
    Public Shadows Property View() As ExpListView
        Get
            Return m_view
        End Get
        Set(ByVal value As ExpListView)
            ' Thumbnail keeps MyBase.View at LargeIcon and swaps LargeImageList for the pictures
            ' made by SetThumbnails. Leaving Thumbnail restores the system list and each item's
            ' system icon index, because SetThumbnails had set ImageIndex to positions 0, 1, 2...
            ' in its own list.
            Dim wasThumbnail As Boolean = m_view = ExpListView.Thumbnail
            m_view = value
            If value = ExpListView.Thumbnail Then
                SetThumbnails()
                MyBase.View = Windows.Forms.View.LargeIcon
                Exit Property
            End If
            If wasThumbnail Then
                LargeImageList = SystemImageListManager.LargeImageList
                For Each item As ExpListItem In Items
                    item.ImageIndex = SystemImageListManager.GetIconIndex(item.CShItem, False, False)
                Next
            End If
            ' Every other value converts directly because ExpListView takes the Windows.Forms.View
            ' values.
            MyBase.View = CType(value, Windows.Forms.View)
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SortColumn() As ExpListColumn
        Get
            Return m_sortColumn
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SortOrder() As SortOrder
        Get
            Return m_sortOrder
        End Get
    End Property

    ''' <summary>
    ''' Shows the items in groups made from the sort column, or the Name column when no sort is set.
    ''' </summary>
    <DefaultValue(False)> _
    Public Property Grouped() As Boolean
        Get
            Return m_grouped
        End Get
        Set(ByVal value As Boolean)
            m_grouped = value
            ' SortItems sorts, rebuilds the groups and sets ShowGroups, so a toggle applies at
            ' once to the items already listed.
            SortItems()
        End Set
    End Property

    ''' <summary>
    ''' Patterns such as "*.txt" that the files must match; Nothing or {""} lists all. Folders are
    ''' always listed. It applies from the next listing.
    ''' </summary>
    <DefaultValue(CStr(Nothing))> _
    Public Property Filter() As String()
        Get
            Return m_filter
        End Get
        Set(ByVal value As String())
            m_filter = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden items are listed with State Cut, or left out. It applies from the next listing.
    ''' </summary>
    <DefaultValue(True)> _
    Public Property ShowHiddenFiles() As Boolean
        Get
            Return m_showHidden
        End Get
        Set(ByVal value As Boolean)
            m_showHidden = value
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property FileOpenOnActivate() As Boolean
        Get
            Return m_fileOpen
        End Get
        Set(ByVal value As Boolean)
            m_fileOpen = value
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property FolderOpenOnActivate() As Boolean
        Get
            Return m_folderOpen
        End Get
        Set(ByVal value As Boolean)
            m_folderOpen = value
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property AllowColumnChanges() As Boolean
        Get
            Return m_allowColumnChanges
        End Get
        Set(ByVal value As Boolean)
            m_allowColumnChanges = value
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property AllowRename() As Boolean
        Get
            Return m_allowRename
        End Get
        Set(ByVal value As Boolean)
            m_allowRename = value
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property AllowNewFolders() As Boolean
        Get
            Return m_allowNewFolders
        End Get
        Set(ByVal value As Boolean)
            m_allowNewFolders = value
        End Set
    End Property

    ''' <summary>
    ''' The language of the column, menu and group texts.
    ''' </summary>
    <DefaultValue(GetType(Language), "OperatingSystem")> _
    Public Property Language() As Language
        Get
            Return m_language
        End Get
        Set(ByVal value As Language)
            m_language = value
            ' Culture is shared by the resource class, so the change reaches every ExpList in the
            ' program. Column, menu and group texts are then set again, so what is already shown
            ' follows.
            Select Case value
                Case Language.English
                    My.Resources.ControlStrings.Culture = New CultureInfo("en")
                Case Language.Deutsch
                    My.Resources.ControlStrings.Culture = New CultureInfo("de")
                Case Else
                    My.Resources.ControlStrings.Culture = CultureInfo.CurrentCulture
            End Select
            ' The cast expects every item of columnContextMenu to hold its ExpListColumn in Tag.
            For Each item As ToolStripItem In columnContextMenu.Items
                CType(item.Tag, ExpListColumn).SetText()
            Next
            SetMenuTexts()
            ' Group names are ControlStrings keys or plain texts, so each header is looked up
            ' again in the new culture.
            For Each group As ListViewGroup In Groups
                group.Header = GroupHeader(group.Name)
            Next
        End Set
    End Property

    <DefaultValue(""), Description("A file path or URL of the picture behind the items; """" for none.")> _
    Public Shadows Property BackgroundImage() As String
        Get
            Return m_backgroundImage
        End Get
        Set(ByVal value As String)
            ' Before the handle exists SetBackgroundImage does nothing, and OnHandleCreated sends
            ' the picture later.
            m_backgroundImage = value
            SetBackgroundImage()
        End Set
    End Property

    <DefaultValue(GetType(ContentAlignment), "MiddleCenter")> _
    Public Property BackgroundImagePosition() As ContentAlignment
        Get
            Return m_backgroundImagePosition
        End Get
        Set(ByVal value As ContentAlignment)
            m_backgroundImagePosition = value
            SetBackgroundImage()
        End Set
    End Property

    ''' <summary>
    ''' The context menu that opens among the items unless ContextMenu or ContextMenuStrip is set.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property DefaultContextMenu() As ContextMenuStrip
        Get
            Return m_defaultMenu
        End Get
    End Property

    ''' <summary>
    ''' Where the items begin below the column header of the Details view.
    ''' </summary>
    Private ReadOnly Property HeaderHeight() As Integer
        Get
            ' With no items there is no row to measure, so the header is taken as the font height
            ' plus 5 pixels. Otherwise the top item's upper edge marks where the header ends.
            If IsNothing(TopItem) Then Return Font.Height + 5
            Return TopItem.Bounds.Top
        End Get
    End Property

    Private ReadOnly Property IsMyComputer() As Boolean
        Get
            ' The comparison is against a new My Computer item, whose path is a "::" name, so a
            ' disk folder never matches.
            Return Not IsNothing(m_folder) AndAlso m_folder.Path = CShItem.GetCShItem(CSIDL.DRIVES).Path
        End Get
    End Property

#End Region

#Region "Listing"

    Private Sub m_combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_combo.SelectedIndexChanged
        ' ExpCombo.SelectFolder sets the index to -1 while it rebuilds its chain. That state is
        ' ignored, so the old folder stays listed until the new one is selected.
        If m_combo.SelectedIndex < 0 Then Exit Sub
        m_folder = CType(m_combo.SelectedItem, ExpComboItem).CShItem
        RefreshList()
    End Sub

    ''' <summary>
    ''' Lists the folder shown again, with the current Filter and ShowHiddenFiles, keeping its sort.
    ''' </summary>
    Public Sub RefreshList()
        If IsNothing(m_folder) Then Exit Sub
        BeginUpdate()
        ' Sort column, order and grouping live in fields, so SortItems applies them again to the
        ' new items.
        MyBase.Items.Clear()
        Dim added As New List(Of ExpListItem)
        ' Folders come before files; for the Desktop, GetFolders starts with My Documents, My
        ' Computer and My Network Places.
        Dim children As List(Of CShItem) = m_folder.GetFolders()
        children.AddRange(m_folder.GetFiles())
        For Each child As CShItem In children
            If child.IsHidden And Not m_showHidden Then Continue For
            ' Folders pass any Filter, and only files are matched.
            If Not child.IsFolder AndAlso Not MatchesFilter(child) Then Continue For
            Dim item As New ExpListItem(child)
            SetItemTexts(item)
            added.Add(item)
        Next
        MyBase.Items.AddRange(added.ToArray())
        For Each item As ExpListItem In added
            ' Cut is set after AddRange, once the items belong to the list.
            If item.CShItem.IsHidden Then item.State = ExpListItemState.Cut
        Next
        ' New items carry system icon indices, so Thumbnail view needs its pictures made again.
        If m_view = ExpListView.Thumbnail Then SetThumbnails()
        SortItems()
        EndUpdate()
        RaiseEvent ItemsAdded(Me, New ExpListItemsAddedEventArgs(added.ToArray()))
        RaiseEvent SelectedFolderChanged(Me, EventArgs.Empty)
    End Sub

    Private Function MatchesFilter(ByVal item As CShItem) As Boolean
        ' Patterns use Like on trimmed, lower-cased text, so case is ignored and *, ?, # and [...]
        ' work. {"*.TXT"} keeps "Notes.txt". A blank pattern matches everything, while an empty
        ' array matches nothing and leaves every file out.
        If IsNothing(m_filter) Then Return True
        For Each pattern As String In m_filter
            If pattern.Trim = "" OrElse item.DisplayName.ToLower Like pattern.Trim.ToLower Then Return True
        Next
        Return False
    End Function

    Private Sub SetItemTexts(ByVal item As ExpListItem)
        For Each column As ExpListColumn In Columns
            SetItemText(item, column)
        Next
    End Sub

    ''' <summary>
    ''' Sets the item's text in the column: Size in KB, dates as the current culture writes them.
    ''' </summary>
    Friend Sub SetItemText(ByVal item As ExpListItem, ByVal column As ExpListColumn)
        ' A hidden column has no index, so it gets no text; Column_VisibleChanged rewrites all
        ' texts after columns change.
        Dim index As Integer = Columns.IndexOf(column)
        If index < 0 Then Exit Sub
        ' SubItems are padded with blanks up to the column's index, so a column shown at index 4
        ' finds its slot.
        Do While item.SubItems.Count <= index
            item.SubItems.Add("")
        Loop
        Dim text As String = ""
        Select Case column.ColumnType
            Case ExpListColumnType.Name
                text = item.CShItem.DisplayName
            Case ExpListColumnType.Path
                text = item.CShItem.Path
            Case ExpListColumnType.Type
                text = item.CShItem.TypeName
            Case ExpListColumnType.Size
                ' The size rounds up to whole kilobytes with group separators: 1 byte gives "1
                ' KB", 1025 bytes give "2 KB" and an empty file "0 KB". Folders stay blank.
                If Not item.CShItem.IsFolder Then text = Math.Ceiling(item.CShItem.Length / 1024).ToString("N0") & " KB"
            Case ExpListColumnType.LastModified
                text = DateText(item.CShItem.LastWriteTime)
            Case ExpListColumnType.Created
                text = DateText(item.CShItem.CreationTime)
        End Select
        item.SubItems(index).Text = text
    End Sub

    Private Shared Function DateText(ByVal value As Date) As String
        ' CShItem gives Date.MinValue for an item not on disk, so such items show no date. "g" is
        ' the current culture's short date and short time.
        If value = Date.MinValue Then Return ""
        Return value.ToString("g")
    End Function

    Private Sub Column_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' One handler serves both added and removed, and whether Columns now holds the column sets
        ' the check mark. Every item's texts are then rewritten, because a removed column shifts
        ' the indices of those after it.
        CType(sender, ExpListColumn).contextMenuItem.Checked = Columns.Contains(CType(sender, ExpListColumn))
        For Each item As ExpListItem In Items
            SetItemTexts(item)
        Next
    End Sub

    ''' <summary>
    ''' Gives each item a 96x96 picture: its thumbnail, or else its large icon, centred.
    ''' </summary>
    Private Sub SetThumbnails()
        ' A new 32-bit ImageList keeps icons' alpha, with square images of side Thumbnail.Size.
        Dim pictures As New ImageList
        pictures.ColorDepth = ColorDepth.Depth32Bit
        pictures.ImageSize = New Size(Thumbnail.Size, Thumbnail.Size)
        For Each item As ExpListItem In Items
            Dim picture As Image = item.Thumbnail
            ' Without a thumbnail, the system large icon at the item's current ImageIndex is used.
            If IsNothing(picture) Then picture = SystemImageListManager.LargeImageList.Images(item.ImageIndex)
            Dim square As New Bitmap(Thumbnail.Size, Thumbnail.Size)
            Using g As Graphics = Graphics.FromImage(square)
                ' The picture is centred by integer halving: a 32-pixel icon in a 96-pixel square
                ' goes at (32, 32).
                g.DrawImage(picture, (Thumbnail.Size - picture.Width) \ 2, (Thumbnail.Size - picture.Height) \ 2, picture.Width, picture.Height)
            End Using
            pictures.Images.Add(square)
            ' ImageIndex now points into this list, which the View setter undoes when Thumbnail is
            ' left.
            item.ImageIndex = pictures.Images.Count - 1
        Next
        LargeImageList = pictures
    End Sub

#End Region

    ''' <summary>
    ''' Undoes the %-escapes of a URL-style path; a plain path comes back unchanged.
    ''' </summary>
    Public Shared Function DecodeURL(ByVal url As String) As String
        ' For example, "C:/My%20Files" comes back as "C:/My Files".
        Return Uri.UnescapeDataString(url)
    End Function

#Region "Activating"

    ''' <summary>
    ''' A folder raises FolderActivate and opens in the combo, a file raises FileActivate and opens
    ''' with its program.
    ''' </summary>
    Protected Overrides Sub OnItemActivate(ByVal e As EventArgs)
        MyBase.OnItemActivate(e)
        ' Only the first selected item is acted on, even when several are selected.
        If SelectedItems.Count < 1 Then Exit Sub
        Dim item As ExpListItem = SelectedItems(0)
        If item.CShItem.IsFolder Then
            RaiseEvent FolderActivate(Me, New ExpListItemEventArgs(item))
            ' SelectFolder changes the combo's selection, and its SelectedIndexChanged then lists
            ' the new folder.
            If m_folderOpen Then m_combo.SelectFolder(item.CShItem)
        Else
            RaiseEvent FileActivate(Me, New ExpListItemEventArgs(item))
            ' Process.Start with a path opens it with the program the shell associates with it.
            If m_fileOpen Then Process.Start(item.CShItem.Path)
        End If
    End Sub

#End Region

#Region "Sorting and groups"

    Public Sub SortByColumn(ByVal column As ExpListColumn, ByVal order As SortOrder)
        ' BeforeSort handlers still see the old SortColumn and SortOrder. AfterSort handlers see
        ' the new ones and the sorted items.
        Dim e As New ExpListSortEventArgs(column, order)
        RaiseEvent BeforeSort(Me, e)
        m_sortColumn = column
        m_sortOrder = order
        SortItems()
        RaiseEvent AfterSort(Me, e)
    End Sub

    ''' <summary>
    ''' Header clicks follow the rule of the column's sort menu item.
    ''' </summary>
    Protected Overrides Sub OnColumnClick(ByVal e As ColumnClickEventArgs)
        MyBase.OnColumnClick(e)
        ' Columns(e.Column) is the shown column at that header position. Clicking its sortMenuItem
        ' runs that item's Click, so the header and the Sort By menu behave alike.
        Columns(e.Column).sortMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Sorts by the sort column while it is shown, with its own ExpListItemSorter where it has one,
    ''' then makes the groups again.
    ''' </summary>
    Private Sub SortItems()
        BeginUpdate()
        ' A sort column that is hidden stays in m_sortColumn but is not used until it is shown
        ' again.
        If Not IsNothing(m_sortColumn) AndAlso Columns.Contains(m_sortColumn) Then
            ' The column's own ExpListItemSorter wins. Otherwise an ExpListComparer gets the
            ' column, the order, whether My Computer is listed and whether groups are on.
            ListViewItemSorter = If(m_sortColumn.ExpListItemSorter, New ExpListComparer(m_sortColumn, m_sortOrder, IsMyComputer, m_grouped))
            Sort()
            ListViewItemSorter = Nothing
        End If
        ' Every item leaves its group before Groups.Clear, and the groups are rebuilt from
        ' scratch, so no old group lingers.
        For Each item As ListViewItem In MyBase.Items
            item.Group = Nothing
        Next
        Groups.Clear()
        ShowGroups = m_grouped
        If m_grouped Then
            ' With no sort column, groups come from the Name column, which gives first-letter
            ' groups.
            Dim column As ExpListColumn = If(m_sortColumn, m_nameColumn)
            For Each item As ExpListItem In Items
                Dim name As String = GroupName(item.CShItem, column.ColumnType)
                If column.CustomGrouping Then
                    Dim e As New ExpListGroupEventArgs(item, column, name)
                    RaiseEvent Group(Me, e)
                    name = e.GroupName
                End If
                ' Groups are keyed by name, and the first item of a name creates the group. Groups
                ' therefore appear in the order their first items have after sorting.
                If IsNothing(Groups(name)) Then Groups.Add(name, GroupHeader(name))
                item.Group = Groups(name)
            Next
        End If
        EndUpdate()
    End Sub

    ''' <summary>
    ''' The group of an item under a column type; the names of ControlStrings, the TypeName, or the
    ''' first letter of the name.
    ''' </summary>
    Private Function GroupName(ByVal item As CShItem, ByVal type As ExpListColumnType) As String
        ' The names returned are ControlStrings keys where one exists, and GroupHeader turns them
        ' into text.
        Select Case type
            Case ExpListColumnType.Type
                If Not IsMyComputer Then Return item.TypeName
                ' The ranks of ExpListComparer's My Computer order.
                If item.IsRemovable Then Return "Removable"
                ' Disks split into removable, then network, then local. A folder that is not a
                ' system folder counts as stored on this computer.
                If item.IsDisk Then Return If(item.IsNetworkDrive, "NetworkShare", "LocalDisk")
                If item.IsFolder And item.TypeName <> CShItem.strSystemFolder Then Return "FilesStoredOnThisComputer"
                Return "Other"
            Case ExpListColumnType.Size
                ' Sizes are banded in bytes: 5,000 is Tiny (under 10,240), 50,000 Small, 500,000
                ' Medium, 5,000,000 Large and 50,000,000 Huge. From 134,217,728 on, a file is
                ' Gigantic, and 0 has its own group.
                If item.IsFolder Then Return "Folder"
                Select Case item.Length
                    Case 0 : Return "Zero"
                    Case Is < 10 * 1024 : Return "Tiny"
                    Case Is < 100 * 1024 : Return "Small"
                    Case Is < 1024 * 1024 : Return "Medium"
                    Case Is < 16 * 1024 * 1024 : Return "Large"
                    Case Is < 128 * 1024 * 1024 : Return "Huge"
                    Case Else : Return "Gigantic"
                End Select
            Case ExpListColumnType.LastModified
                Return DateGroup(item.LastWriteTime)
            Case ExpListColumnType.Created
                Return DateGroup(item.CreationTime)
        End Select
        ' Other column types group by the first letter in upper case; an empty name gives an empty
        ' group name.
        Return item.DisplayName.Substring(0, Math.Min(1, item.DisplayName.Length)).ToUpper
    End Function

    Private Shared Function DateGroup(ByVal value As Date) As String
        If value = Date.MinValue Then Return "Unspecified"
        Dim today As Date = Date.Today
        Dim day As Date = value.Date
        ' weekStart is the last day on or before today that falls on the culture's first day of
        ' the week. With Sunday first and today a Wednesday (3), it goes back (7 + 3 - 0) Mod 7 =
        ' 3 days.
        Dim weekStart As Date = today.AddDays(-((7 + today.DayOfWeek - CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek) Mod 7))
        ' This counts calendar months and ignores days: 31 January to 1 March gives 2.
        Dim months As Integer = (today.Year - day.Year) * 12 + today.Month - day.Month
        ' Cases are tried in order, so the week groups come before the month groups. A day of last
        ' month that falls in last week is LastWeek.
        Select Case True
            Case day = today : Return "Today"
            Case day = today.AddDays(-1) : Return "Yesterday"
            Case day = today.AddDays(-2) : Return "TwoDaysAgo"
            Case day >= weekStart : Return "EarlierThisWeek"
            Case day >= weekStart.AddDays(-7) : Return "LastWeek"
            Case day >= weekStart.AddDays(-14) : Return "TwoWeeksAgo"
            Case months = 0 : Return "EarlierThisMonth"
            Case months = 1 : Return "LastMonth"
            Case months = 2 : Return "TwoMonthsAgo"
            Case day.Year = today.Year : Return "EarlierThisYear"
            Case day.Year = today.Year - 1 : Return "LastYear"
            Case day.Year = today.Year - 2 : Return "TwoYearsAgo"
        End Select
        ' Only days from before the start of the year two years back reach this line.
        Return "ALongTimeAgo"
    End Function

    ''' <summary>
    ''' The ControlStrings text of a group name, or the name itself where there is none.
    ''' </summary>
    Private Shared Function GroupHeader(ByVal name As String) As String
        ' The name is looked up in the culture set by Language, and names that are no resource key
        ' fall back to themselves.
        Dim text As String = My.Resources.ControlStrings.ResourceManager.GetString(name, My.Resources.ControlStrings.Culture)
        Return If(text, name)
    End Function

#End Region

#Region "New folder and renaming"

    ''' <summary>
    ''' Makes a folder named NewFolder (or "NewFolder (2)", ...) in the folder shown, selects it,
    ''' starts editing its name when AllowRename, and raises NewFolder.
    ''' </summary>
    Public Sub CreateNewFolder()
        ' Virtual folders have "::" paths and no directory to create in.
        If Not m_allowNewFolders OrElse IsNothing(m_folder) OrElse m_folder.Path.StartsWith("::") Then Exit Sub
        Dim newPath As String = Path.Combine(m_folder.Path, My.Resources.ControlStrings.NewFolder)
        Dim number As Integer = 1
        ' Both folders and files block a name. If the plain name and its " (2)" form exist, the
        ' loop stops at " (3)", because numbering starts at 2.
        Do While Directory.Exists(newPath) Or File.Exists(newPath)
            number += 1
            newPath = Path.Combine(m_folder.Path, My.Resources.ControlStrings.NewFolder & " (" & number & ")")
        Loop
        Try
            Directory.CreateDirectory(newPath)
        Catch ex As Exception
            MessageBox.Show(My.Resources.ControlStrings.CouldNotCreateFolder & vbCrLf & ex.Message, My.Resources.ControlStrings._Error, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        ' The item is added directly rather than through RefreshList, so it is not sorted or put
        ' in a group until SortItems runs again.
        Dim item As New ExpListItem(CShItem.GetCShItem(newPath))
        SetItemTexts(item)
        MyBase.Items.Add(item)
        SelectedIndices.Clear()
        item.Selected = True
        item.EnsureVisible()
        ' Editing starts after the item is selected and scrolled into view, and the rename then
        ' goes through OnBeforeLabelEdit and OnAfterLabelEdit.
        If m_allowRename Then item.BeginEdit()
        RaiseEvent NewFolder(Me, New ExpListItemEventArgs(item))
    End Sub

    Protected Overrides Sub OnBeforeLabelEdit(ByVal e As LabelEditEventArgs)
        Dim item As CShItem = Items(e.Item).CShItem
        ' Drives and virtual folders cannot be renamed. The check runs before the base class, so
        ' BeforeLabelEdit handlers see CancelEdit already set.
        If Not m_allowRename Or item.IsDisk Or item.Path.StartsWith("::") Then e.CancelEdit = True
        MyBase.OnBeforeLabelEdit(e)
    End Sub

    ''' <summary>
    ''' Renames the file or folder on disk; a name that cannot be used cancels the edit and says why.
    ''' </summary>
    Protected Overrides Sub OnAfterLabelEdit(ByVal e As LabelEditEventArgs)
        MyBase.OnAfterLabelEdit(e)
        Dim item As ExpListItem = Items(e.Item)
        ' A Label of Nothing means the edit was left without a change, and an unchanged name needs
        ' no move.
        If e.CancelEdit OrElse IsNothing(e.Label) OrElse e.Label = item.Text Then Exit Sub
        Dim oldPath As String = item.CShItem.Path
        ' The new path keeps the old parent: renaming C:\a\b.txt to c.txt moves it to C:\a\c.txt.
        Dim newPath As String = Path.Combine(Path.GetDirectoryName(oldPath), e.Label)
        Try
            If item.CShItem.IsFolder Then
                Directory.Move(oldPath, newPath)
            Else
                File.Move(oldPath, newPath)
            End If
            ' A fresh CShItem for the new path updates Path, TypeName and the column texts.
            item.CShItem = CShItem.GetCShItem(newPath)
            SetItemTexts(item)
        Catch ex As Exception
            ' Cancelling puts the old label back, which matches the unchanged file.
            e.CancelEdit = True
            MessageBox.Show(ex.Message, My.Resources.ControlStrings._Error, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Menus"

    Private Sub SetMenuTexts()
        mnuView.Text = My.Resources.ControlStrings.View
        ' These texts follow the order in which the constructor added the view items.
        Dim texts As String() = {My.Resources.ControlStrings.Icons, My.Resources.ControlStrings.List, _
            My.Resources.ControlStrings.Details, My.Resources.ControlStrings.Thumbnails, My.Resources.ControlStrings.Tiles}
        For i As Integer = 0 To texts.Length - 1
            mnuView.DropDownItems(i).Text = texts(i)
        Next
        mnuSortBy.Text = My.Resources.ControlStrings.SortBy
        mnuGroups.Text = My.Resources.ControlStrings.ShowInGroups
        mnuRefresh.Text = My.Resources.ControlStrings.Refresh
        mnuNewFolder.Text = My.Resources.ControlStrings.NewFolder
        mnuSelectAll.Text = My.Resources.ControlStrings.SelectAll
    End Sub

    ''' <summary>
    ''' Checks the current view and Show in Groups, and lists the shown columns under Sort By.
    ''' </summary>
    Private Sub m_defaultMenu_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles m_defaultMenu.Opening
        For Each viewItem As ToolStripMenuItem In mnuView.DropDownItems
            viewItem.Checked = CType(viewItem.Tag, ExpListView) = m_view
        Next
        ' Sort By lists only the shown columns, rebuilt each time from their sortMenuItem entries.
        mnuSortBy.DropDownItems.Clear()
        For Each column As ExpListColumn In Columns
            mnuSortBy.DropDownItems.Add(column.sortMenuItem)
        Next
        mnuGroups.Checked = m_grouped
        mnuNewFolder.Enabled = m_allowNewFolders AndAlso Not IsNothing(m_folder) AndAlso Not m_folder.Path.StartsWith("::")
    End Sub

    Private Sub mnuGroups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGroups.Click
        Grouped = Not m_grouped
    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRefresh.Click
        RefreshList()
    End Sub

    Private Sub mnuNewFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNewFolder.Click
        CreateNewFolder()
    End Sub

    Private Sub mnuSelectAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSelectAll.Click
        For Each item As ExpListItem In Items
            item.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' A right-click on the column header opens the column menu, one among the items the default
    ''' menu. The message's lParam holds the screen point.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_CONTEXTMENU Then
            ' x and y are signed 16-bit words, negative left of or above the main screen.
            Dim lParam As Long = m.LParam.ToInt64()
            ' Each word is shifted up 16 bits and back down to carry its sign, so a low word of
            ' 0xFFF6 becomes -10.
            Dim screenPoint As New Point(CInt(lParam And &HFFFF) << 16 >> 16, CInt((lParam >> 16) And &HFFFF) << 16 >> 16)
            ' Only the Details view has a header, and points above where the first row begins
            ' count as header.
            If MyBase.View = Windows.Forms.View.Details AndAlso PointToClient(screenPoint).Y < HeaderHeight Then
                If m_allowColumnChanges Then columnContextMenu.Show(screenPoint)
                ' Leaving without the base class means no other menu opens over the header, even
                ' when column changes are off.
                Exit Sub
            End If
            ' When ContextMenu or ContextMenuStrip is set, the message goes on to the base class,
            ' which shows that menu.
            If IsNothing(ContextMenu) And IsNothing(ContextMenuStrip) Then
                m_defaultMenu.Show(screenPoint)
                Exit Sub
            End If
        End If
        MyBase.WndProc(m)
    End Sub

#End Region

#Region "Background image"

    ''' <summary>
    ''' A picture set before the handle existed is sent now, and again whenever the handle is
    ''' created anew.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        SetBackgroundImage()
    End Sub

    ''' <summary>
    ''' Sends the picture to the list, placed at 0, 50 or 100 per cent from the alignment.
    ''' </summary>
    Private Sub SetBackgroundImage()
        If Not IsHandleCreated Then Exit Sub
        Dim image As New ListViewAPI.LVBKIMAGE
        ' With no image the flags tell the list to drop any picture, through the same message.
        image.ulFlags = ListViewAPI.LVBKIF_SOURCE_NONE
        If m_backgroundImage <> "" Then
            ' ContentAlignment has one bit per place: 1, 2, 4 in the top row, then 16 times that
            ' for the middle row and 256 times for the bottom row.
            Dim position As Integer = m_backgroundImagePosition
            ' MiddleRight is 64: at least 16 and under 256, so row 1. Then 64 >> 4 = 4 and 4 \ 2 =
            ' 2, giving x 100 and y 50 per cent.
            Dim row As Integer = If(position < 16, 0, If(position < 256, 1, 2))
            image.ulFlags = ListViewAPI.LVBKIF_SOURCE_URL
            image.pszImage = m_backgroundImage
            image.cchImageMax = m_backgroundImage.Length
            image.xOffsetPercent = ((position >> (4 * row)) \ 2) * 50
            image.yOffsetPercent = row * 50
        End If
        ' Each call sends the whole structure, so a new image or position replaces the last one.
        ListViewAPI.SendMessage(Handle, ListViewAPI.LVM_SETBKIMAGE, 0, image)
    End Sub

#End Region

End Class
