#Region "Browser Namespaces"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
#End Region

''' <summary>
''' A browser style control that combines an ExpCombo with an ExpList and contextual buttons.
''' </summary>
<DefaultProperty("SelectedItems"), _
DefaultEvent("SelectedFolderChanged"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class Browser
    Inherits UserControl
#Region "Multicast"


    ''' <summary>
    ''' Hidden from the property grid and IntelliSense, though SelectedFolderChanged is still
    ''' named as the DefaultEvent.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Event SelectedListIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
    Public Event SelectedFolderChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' These reuse ExpList's delegate types so the event args can be passed through unchanged.
    ''' The On methods raise them with the Browser as sender instead of expLV.
    ''' </summary>
    Public Event FileActivate As ExpList.FileActivateEventHandler
    Public Event FolderActivate As ExpList.FolderActivateEventHandler
    Public Event BeforeSort As ExpList.BeforeSortEventHandler
    Public Event AfterSort As ExpList.AfterSortEventHandler
    Public Event Group As ExpList.GroupEventHandler
    Public Event NewFolder As ExpList.NewFolderEventHandler
    Public Event ItemsAdded As ExpList.ItemsAddedEventHandler
#End Region

#Region "Fields"


    Private m_sortColumn As ExpListColumn
    Private m_backList As ArrayList
    Private m_fowardList As ArrayList
    Private m_navigate As Boolean
    Private m_language As Language

#End Region

#Region "Properties"
#Region "Combo"

    ''' <summary>
    ''' Combo items returned as ComboBox.ObjectCollection
    ''' </summary>
    ''' <value></value>
    ''' <returns>ComboBox.ObjectCollection</returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property ExpComboItems() As ComboBox.ObjectCollection
        Get
            Return Me.expCB.Items
        End Get
    End Property

    ''' <summary>
    ''' Combo selected Item returned as ExpComboItem.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    <DefaultValue(CStr(Nothing))> _
    Public Property SelectedComboItem() As ExpComboItem
        Get
            Return Me.expCB.SelectedItem
        End Get
        Set(ByVal Value As ExpComboItem)
            Me.expCB.SelectedItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Combo selected Index.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    <DefaultValue(-1)> _
    Public Property SelectedComboIndex() As Integer
        Get
            Return Me.expCB.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            Me.expCB.SelectedIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get root directory for ExpCombo.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(ExpTree.StartDir), "None"), _
    Category("ExpCombo"), _
    Description("Root Directory for the ExpCombo.")> _
    Public Property RootDirectory() As ExpTree.StartDir
        Get
            Return expCB.RootDirectory
        End Get
        Set(ByVal Value As ExpTree.StartDir)
            ' The old combo items are gone under a new root. Back and forward entries would
            ' point at items that no longer exist, so history and the file list are reset
            ' together.
            expCB.RootDirectory = Value
            'start new history
            m_backList = New ArrayList
            m_fowardList = New ArrayList
            CheckButtons()
            expLV.Items.Clear()
        End Set
    End Property

    ''' <summary>
    ''' Set/Get startup directory for ExpCombo.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpCombo"), _
    Description("Startup Directory for the ExpCombo."), _
    DefaultValue(GetType(ExpTree.StartDir), "None")> _
    Public Property StartUpDirectory() As ExpTree.StartDir
        Get
            Return Me.expCB.StartUpDirectory
        End Get
        Set(ByVal Value As ExpTree.StartDir)
            Me.expCB.StartUpDirectory = Value
        End Set
    End Property


    ''' <summary>
    ''' Set/Get number of items shown in ExpCombo drop down list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Maximum number of drop-down items shown in the ExpCombo."), _
    Category("ExpCombo"), _
    DefaultValue(14)> _
    Public Property MaxComboDropDownItems() As Integer
        Get
            Return Me.expCB.MaxDropDownItems
        End Get
        Set(ByVal Value As Integer)
            Me.expCB.MaxDropDownItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set ExpCombo Item Height.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("ExpCombo Item Height."), _
    DefaultValue(18), _
    Category("ExpCombo")> _
    Public Property ComboItemHeight() As Integer
        Get
            Return Me.expCB.ItemHeight
        End Get
        Set(ByVal Value As Integer)
            Me.expCB.ItemHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get whether to show the full path in the edit area.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Whether to show the full path in the ExpCombo edit area."), _
    Category("ExpCombo"), _
    DefaultValue(False)> _
    Public Property DisplayPath() As Boolean
        Get
            Return Me.expCB.DisplayPath
        End Get
        Set(ByVal Value As Boolean)
            Me.expCB.DisplayPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get ExpCombo Style.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The Style of the ExpCombo."), _
    DefaultValue(GetType(ExpComboStyle), "CurrentFolder"), _
    Category("Behavior")> _
    Public Property Style() As ExpComboStyle
        Get
            Return Me.expCB.Style
        End Get
        Set(ByVal Value As ExpComboStyle)
            Me.expCB.Style = Value
        End Set
    End Property

    ''' <summary>
    ''' Set/Get Offset size for folder heirachy in the ExpCombo.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("The Offset size for the folder heirachy."), _
    Category("Appearance"), _
    DefaultValue(10)> _
    Public Property Offset() As Integer
        Get
            Return Me.expCB.Offset
        End Get
        Set(ByVal Value As Integer)
            Me.expCB.Offset = Value
        End Set
    End Property

#End Region

#Region "Listview "

    ''' <summary>
    ''' Items shown on ExpList control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property ExpListItems() As ExpList.ExpListItemCollection
        Get
            Return Me.expLV.Items
        End Get
    End Property

    ''' <summary>
    ''' Current selected items on the ExpList control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property SelectedListItems() As ExpList.SelectedExpListItemCollection
        Get
            Return Me.expLV.SelectedItems
        End Get
    End Property

    ''' <summary>
    ''' Selected indexes of the ExpList SelectedItems.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property SelectedListIndicies() As ListView.SelectedIndexCollection
        Get
            Return Me.expLV.SelectedIndices
        End Get
    End Property




    ''' <summary>
    ''' Gets the Exp list column collection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"), _
    Editor(GetType(System.ComponentModel.Design.CollectionEditor), _
        GetType(System.Drawing.Design.UITypeEditor)), _
    DesignerSerializationVisibility( _
        DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Columns() As ExpList.ExpListColumnCollection
        Get
            Return Me.expLV.Columns
        End Get
    End Property

    ''' <summary>
    ''' Groups Collection in the ExpList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property ExpListGroups() As ListViewGroupCollection
        Get
            Return Me.expLV.Groups
        End Get
    End Property

    ''' <summary>
    ''' Gets the Browser list sort order.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property SortOrder() As SortOrder
        Get
            Return Me.expLV.SortOrder
        End Get
    End Property

    ''' <summary>
    ''' Gets the Browser list sort column.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property SortColumn() As ExpListColumn
        Get
            Return Me.expLV.SortColumn
        End Get
    End Property

    ''' <summary>
    ''' Gets or set whether the list view is grouped.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(False), _
    Browsable(False)> _
    Public Property Grouped() As Boolean
        Get
            Return Me.expLV.Grouped
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.Grouped = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets whether to open ExpList files that are activated.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    DefaultValue(True), _
    Description("Open files in ExpList when activated.")> _
    Public Property FileOpenOnActivate() As Boolean
        Get
            Return Me.expLV.FileOpenOnActivate
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.FileOpenOnActivate = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether to open ExpList folders that are activated.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    DefaultValue(True), _
    Description("Open folders in ExpList when activated.")> _
    Public Property FolderOpenOnActivate() As Boolean
        Get
            Return Me.expLV.FolderOpenOnActivate
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.FolderOpenOnActivate = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the file filter for file types shown in the File ExpList.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    DefaultValue(CStr(Nothing)), _
    Description("Filter sting for file types to be shown in the ExpList.")> _
    Public Property Filter() As String()
        Get
            Return Me.expLV.Filter
        End Get
        Set(ByVal Value As String())
            Me.expLV.Filter = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the ExpList control multiselect is enabled.
    ''' </summary>
    ''' <value></value>
    ''' <returns>
    ''' true if the user can select multiple items in the ExpList; otherwise, false.
    ''' </returns>
    ''' <remarks></remarks>
    <Description("ExpList Multiselect."), _
    Category("ExpList"), _
    DefaultValue(True)> _
    Public Property Multiselect() As Boolean
        Get
            Return Me.expLV.MultiSelect
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.MultiSelect = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets ExpList ContextMenu for current selected ExpListItem 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("ContextMenu for the ExpList."), _
    Category("ExpList")> _
    Public Shadows Property ContextMenu() As ContextMenu
        Get
            Return Me.expLV.ContextMenu
        End Get
        Set(ByVal Value As ContextMenu)
            Me.expLV.ContextMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the default ExpList ContextMenuStrip.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    Description("Default ExpList ContextMenuStrip.")> _
    Public ReadOnly Property DefaultContextMenu() As ContextMenuStrip
        Get
            Return Me.expLV.DefaultContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Gets or Sets the command that decides if the ExpList columns can be reordered.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    DefaultValue(True), _
    Description("Determines whether ExpList columns can be reordered by the user.")> _
    Public Property AllowColumnReorder() As Boolean
        Get
            Return Me.expLV.AllowColumnReorder
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.AllowColumnReorder = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the available columns can be changed by the user.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Allow the user to change the available columns by activating the ColumnHeaderContextMenu."), _
    Category("ExpList"), _
    DefaultValue(True)> _
    Public Property AllowColumnChanges() As Boolean
        Get
            Return Me.expLV.AllowColumnChanges
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.AllowColumnChanges = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or Set the background image for the ExpList
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("ExpList"), _
    DefaultValue(""), _
    Description("Determines ExpList Background Image.")> _
    Public Shadows Property BackgroundImage() As String
        Get
            Return Me.expLV.BackgroundImage
        End Get
        Set(ByVal Value As String)
            Me.expLV.BackgroundImage = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or Set the background image location for the ExpList
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(ContentAlignment), "MiddleCenter"), _
       Description("Determines ExpList Background Image Position."), _
       Category("ExpList")> _
    Public Property BackgroundImagePosition() As ContentAlignment
        Get
            Return Me.expLV.BackgroundImagePosition
        End Get
        Set(ByVal Value As ContentAlignment)
            Me.expLV.BackgroundImagePosition = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or Set the ExpList ListView.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(ExpListView), "LargeIcon"), _
    Description("Determines ExpList View Style."), _
    Category("ExpList")> _
    Public Property View() As ExpListView
        Get
            Return Me.expLV.View
        End Get
        Set(ByVal Value As ExpListView)
            Me.expLV.View = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the command that decides tile size for Browser list items.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Size), "0,0"), _
  Description("Determines the size of the list items in tile view."), _
  Category("ExpList")> _
    Public Property TileSize() As Size
        Get
            Return Me.expLV.TileSize
        End Get
        Set(ByVal Value As Size)
            Me.expLV.TileSize = Value
        End Set
    End Property

#End Region

#Region "Browser"

    ''' <summary>
    ''' Gets or Sets the command that allows items to be renamed in the Browser explorer list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior"), _
    DefaultValue(True), _
    Description("Allow the user to rename files and folders in the control.")> _
    Public Property AllowRename() As Boolean
        Get
            Return Me.expLV.AllowRename
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.AllowRename = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the command that allows new folders to be created in the Browser explorer list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(True), _
    Description("Allow the user to create new folders in the control."), _
    Category("Behavior")> _
    Public Property AllowNewFolders() As Boolean
        Get
            Return Me.expLV.AllowNewFolders
        End Get
        Set(ByVal Value As Boolean)
            Me.expLV.AllowNewFolders = Value
            ' The button is enabled here whatever folder is showing. The next folder change
            ' applies the link, "::" and SharePoint rule again.
            btnNew.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets whether hidden files or folders are shown in the Browser explorer list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(True), _
    Description("Determines if hidden files or folders should be shown."), _
    Category("Behavior")> _
    Public Property ShowHiddenFiles() As Boolean
        Get
            Return Me.expLV.ShowHiddenFiles
        End Get
        Set(ByVal Value As Boolean)
            ' One setting drives both the file list and the folder combo, so the two never
            ' disagree about hidden items.
            Me.expLV.ShowHiddenFiles = Value
            Me.expCB.ShowHiddenFolders = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the OS default or sets the language for the control to English or German.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Language), "OperatingSystem")> _
    <Browsable(False)> _
    Public Property Language() As Language
        Get
            Return m_language
        End Get
        Set(ByVal Value As Language)
            ' Assigning the value already held does nothing, so SetLanguage and Refresh run
            ' only on a real change.
            If m_language = Value Then
                Exit Property
            Else
                m_language = Value
                Select Case Value
                    Case Language.English
                        Me.expLV.Language = Language.English
                        ' CurrentUICulture is changed for the whole calling thread. It affects
                        ' every resource lookup on that thread, not only this control. It must
                        ' be set before SetLanguage, whose ControlStrings lookups resolve
                        ' against it.
                        System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en")
                        SetLanguage()
                        Me.Refresh()
                    Case Language.Deutsch
                        Me.expLV.Language = Language.Deutsch
                        System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("de")
                        SetLanguage()
                        Me.Refresh()
                    Case Language.OperatingSystem
                        Me.expLV.Language = Language.OperatingSystem
                        ' For OperatingSystem the thread's formatting culture is also used as
                        ' its UI culture.
                        System.Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentCulture
                        SetLanguage()
                        Me.Refresh()
                End Select
            End If
        End Set
    End Property
#End Region
#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        ' The history lists must exist before InitializeComponent. The WithEvents handlers are
        ' attached there, and expCB_SelectedIndexChanged uses these lists whenever expCB
        ' raises a selection change.
        m_backList = New ArrayList
        m_fowardList = New ArrayList
        m_navigate = False
        m_language = Language.OperatingSystem

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Images can only be assigned after InitializeComponent has created the buttons and
        ' menu items.
        btnBack.Image = My.Resources.Images.back
        btnFoward.Image = My.Resources.Images.foward
        btnNew.Image = My.Resources.Images.newFolder
        btnUpOne.Image = My.Resources.Images.upOne
        btnView.Image = My.Resources.Images.viewMenu

        mnuIcons.Image = My.Resources.Images.large_icon
        mnuTiles.Image = My.Resources.Images.tiles
        mnuThumbnails.Image = My.Resources.Images.thumbnails
        mnuDetails.Image = My.Resources.Images.details
        mnuList.Image = My.Resources.Images.list

        ' Replaces the designer's fixed menu texts with the resource strings for the current
        ' UI culture, and sets the button tooltips.
        SetLanguage()


    End Sub

#End Region

#Region "Control Events"

#Region "Toolbar"
#Region "Language"


    Private Sub SetLanguage()
        Me.tTip.SetToolTip(Me.btnBack, My.Resources.ControlStrings.Back)
        Me.tTip.SetToolTip(Me.btnFoward, My.Resources.ControlStrings.Foward)
        Me.tTip.SetToolTip(Me.btnUpOne, My.Resources.ControlStrings.UpOne)
        Me.tTip.SetToolTip(Me.btnNew, My.Resources.ControlStrings._New)
        Me.tTip.SetToolTip(Me.btnView, My.Resources.ControlStrings.View)
        Me.mnuDetails.Text = My.Resources.ControlStrings.Details
        Me.mnuList.Text = My.Resources.ControlStrings.List
        Me.mnuIcons.Text = My.Resources.ControlStrings.Icons
        Me.mnuThumbnails.Text = My.Resources.ControlStrings.Thumbnails
        Me.mnuTiles.Text = My.Resources.ControlStrings.Tiles
    End Sub
#End Region

    Private Sub mnuIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIcons.Click
        Me.expLV.BeginUpdate()
        Me.expLV.View = ExpListView.LargeIcon
        Me.expLV.EndUpdate()
    End Sub

    Private Sub mnuList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList.Click
        Me.expLV.BeginUpdate()
        Me.expLV.View = ExpListView.List
        Me.expLV.EndUpdate()

    End Sub

    Private Sub mnuDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDetails.Click
        Me.expLV.BeginUpdate()
        Me.expLV.View = ExpListView.Details
        Me.expLV.EndUpdate()
    End Sub

    Private Sub mnuThumbnails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuThumbnails.Click
        Me.expLV.BeginUpdate()
        Me.expLV.View = ExpListView.Thumbnail
        Me.expLV.EndUpdate()
    End Sub

    Private Sub mnuTiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTiles.Click
        Me.expLV.BeginUpdate()
        Me.View = ExpListView.Tile
        Me.expLV.EndUpdate()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Me.expLV.CreateNewFolder()
    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        ' The point is in btnView's client coordinates. With Top 0 and Height 23 from the
        ' designer, the menu opens at (0, 23), just below the button.
        Me.viewMenu.Show(Me.btnView, New Point(0, Me.btnView.Top + Me.btnView.Height))
    End Sub

    Private Sub viewMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles viewMenu.Opening
        ' All five checks are cleared first so that only the current view ends up checked.
        ' SmallIcon has no menu entry, so in that view nothing is checked.
        Me.mnuDetails.Checked = False
        Me.mnuIcons.Checked = False
        Me.mnuList.Checked = False
        Me.mnuThumbnails.Checked = False
        Me.mnuTiles.Checked = False

        Select Case Me.expLV.View
            Case ExpListView.Details
                Me.mnuDetails.Checked = True
            Case ExpListView.LargeIcon
                Me.mnuIcons.Checked = True
            Case ExpListView.List
                Me.mnuList.Checked = True
            Case ExpListView.Thumbnail
                Me.mnuThumbnails.Checked = True
            Case ExpListView.Tile
                Me.mnuTiles.Checked = True
        End Select

    End Sub
#End Region

#Region "Expcombo"

    Private Sub expCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles expCB.SelectedIndexChanged
        ' A negative index means the selection was cleared. History and buttons are left as
        ' they were.
        If Me.expCB.SelectedIndex < 0 Then 'no current item so exit
            Exit Sub
        End If

        ' Only navigation the user makes through the combo is recorded. Any such step starts a
        ' new branch, so the forward list is emptied.
        If Not m_navigate Then
            'If we're not navigating remove the foward list
            If m_backList.Count = 0 Then
                'Add the current item to the back list.
                m_backList.Add(Me.expCB.SelectedItem)
            Else
                ' Compared by reference, so reselecting the folder already at the end of the
                ' back list adds no duplicate entry.
                If m_backList.Item(m_backList.Count - 1) IsNot Me.expCB.SelectedItem Then
                    m_backList.Add(Me.expCB.SelectedItem)
                End If
            End If
            m_fowardList.Clear()
        End If

        CheckButtons()

        Dim index As Integer = Me.expCB.Items.IndexOf(Me.expCB.SelectedItem)


        ' Index 0 is the combo's root item, which has no parent to go up to.
        If index > 0 Then
            Me.btnUpOne.Enabled = True
        Else
            Me.btnUpOne.Enabled = False
        End If

        Dim folder As CShItem = Me.expCB.SelectedItem.CShItem
        ' New folders are not offered inside links, shell virtual folders whose path starts
        ' with "::", or SharePoint locations. Elsewhere the button follows AllowNewFolders.
        If folder.IsLink Or _
            folder.Path.StartsWith("::") Or _
            folder.IsSharePoint Then
            Me.btnNew.Enabled = False
        Else
            Me.btnNew.Enabled = Me.expLV.AllowNewFolders
        End If

    End Sub

    Private Sub expLV_SelectedFolderChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles expLV.SelectedFolderChanged
        OnSelectedFolderChanged(e)
    End Sub

#End Region

#Region "ExpList"

    Private Sub expLV_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles expLV.SelectedIndexChanged
        OnSelectedListIndexChanged(e)
    End Sub


    Private Sub expLV_FileActivate(ByVal sender As Object, ByVal e As ExpList.ExpListItemEventArgs) _
        Handles expLV.FileActivate
        OnFileActivate(e)
    End Sub

    Private Sub expLV_FolderActivate(ByVal sender As Object, ByVal e As ExpList.ExpListItemEventArgs) _
        Handles expLV.FolderActivate
        OnFolderActivate(e)
    End Sub

    Private Sub expLV_AfterSort(ByVal sender As Object, ByVal e As ExpList.ExpListSortEventArgs) _
        Handles expLV.AfterSort
        OnAfterSort(e)
    End Sub

    Private Sub expLV_BeforeSort(ByVal sender As Object, ByVal e As ExpList.ExpListSortEventArgs) _
        Handles expLV.BeforeSort
        OnBeforeSort(e)
    End Sub

    ''' <summary>
    ''' expCB has its own Font set in the designer and viewMenu is not in Controls, so neither
    ''' follows the ambient font. Both are assigned explicitly.
    ''' </summary>
    Private Sub Browser_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FontChanged
        Me.expCB.Font = Me.Font
        Me.expLV.Font = Me.Font
        Me.viewMenu.Font = Me.Font
    End Sub

    Private Sub expLV_Group(ByVal sender As Object, ByVal e As ExpList.ExpListGroupEventArgs) _
        Handles expLV.Group
        OnGroup(e)
    End Sub

    Private Sub expLV_ItemsAdded(ByVal sender As Object, ByVal e As ExpList.ExpListItemsAddedEventArgs) _
        Handles expLV.ItemsAdded
        OnItemsAdded(e)
    End Sub

    Private Sub expLV_NewFolder(ByVal sender As Object, ByVal e As ExpList.ExpListItemEventArgs) _
        Handles expLV.NewFolder
        OnNewFolder(e)
    End Sub
#End Region

#End Region

#Region "Methods"


#Region "ExpList"

    ''' <summary>
    ''' Sort ExpList by column and order
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortByColumn(ByVal column As ExpListColumn, ByVal order As System.Windows.Forms.SortOrder)
        Me.expLV.SortByColumn(column, order)
    End Sub
#End Region

#Region "Save/Load State"

    ''' <summary>
    ''' Saves the current Browser state into an XML file.
    ''' </summary>
    ''' <param name="xmlFile">The file path of the XML file. Create it if it doesn't exist.</param>
    ''' <remarks>Current state includes window size, ExpComboItem, ExpListColumns, Sort Column, Sort Order and View.</remarks>
    Public Overridable Sub SaveState(ByVal xmlFile As String)

        Dim ds As DataSet = Me.SaveState()

        ' WriteXml creates the file or overwrites it, and no schema is written. On load every
        ' value comes back as a string, which is why LoadState converts each field.
        ds.WriteXml(xmlFile)


    End Sub

    ''' <summary>
    ''' Saves the current Browser state into a DataSet.
    ''' </summary> 
    ''' <returns>The current state of the Browser as a DataSet.</returns>
    ''' <remarks>Current state includes window size, ExpComboItem, ExpListColumns [Name, DisplayIndex, ColumnType, Width], SortColumn, SortOrder, Grouped and View.</remarks>
    Public Overridable Function SaveState() As DataSet

        'create dataset and tables
        Dim bsDS As New DataSet("BrowserState")
        Dim columnsTable As DataTable
        Dim selectedFolderTable As New DataTable("SelectedFolder")
        Dim viewTable As DataTable
        'create datacolumn
        Dim pathColumn, _
            nameColumn, _
            indexColumn, _
            typeColumn, _
            widthColumn, _
            viewColumn, _
            sortColumnColumn, _
            sortOrderColumn, _
            groupedColumn, _
            widthColumn2, _
            heightColumn As DataColumn
        'create datarow
        Dim row As DataRow

        'selectedfolderTable
        pathColumn = New DataColumn("Path", Type.GetType("System.String"))
        selectedFolderTable.Columns.Add(pathColumn)
        bsDS.Tables.Add(selectedFolderTable)
        'populate selectedfolder table
        row = selectedFolderTable.NewRow
        ' An empty path is saved when nothing is selected. LoadState treats an empty path as
        ' "select the root item".
        If Not IsNothing(Me.SelectedComboItem) Then
            row.Item(0) = Me.SelectedComboItem.CShItem.Path
        Else
            row.Item(0) = ""
        End If
        selectedFolderTable.Rows.Add(row)

        'viewTable
        viewTable = New DataTable("View")
        viewColumn = New DataColumn("ViewStyle")
        bsDS.Tables.Add(viewTable)
        viewTable.Columns.Add(viewColumn)
        'populate row
        row = viewTable.NewRow
        ' The View column has no explicit type, so the enum is stored as its name, such as
        ' "Details". LoadState compares against these names.
        row.Item(0) = Me.expLV.View
        viewTable.Rows.Add(row)

        'columnTable
        columnsTable = New DataTable("Columns")
        nameColumn = New DataColumn("Name")
        indexColumn = New DataColumn("Index")
        typeColumn = New DataColumn("Type")
        widthColumn = New DataColumn("Width")

        bsDS.Tables.Add(columnsTable)

        columnsTable.Columns.Add(nameColumn)
        columnsTable.Columns.Add(indexColumn)
        columnsTable.Columns.Add(typeColumn)
        columnsTable.Columns.Add(widthColumn)

        'populate columnsTable
        Dim item As ToolStripMenuItem
        Dim column As ExpListColumn
        ' Rows are written in context-menu order. LoadState maps row i back to menu item i, so
        ' the menu must hold the same columns in the same order when loading. Menu items with
        ' no Tag are skipped.
        For Each item In Me.expLV.columnContextMenu.Items

            column = CType(item.Tag, ExpListColumn)

            If Not IsNothing(column) Then
                row = columnsTable.NewRow
                row.Item(0) = column.Name
                row.Item(1) = column.DisplayIndex
                ' Stored as the numeric value, which LoadState converts back to
                ' ExpListColumnType.
                row.Item(2) = CInt(column.ColumnType)
                row.Item(3) = column.Width
                columnsTable.Rows.Add(row)
            End If

        Next

        'width/height tables
        Dim sizeTable As DataTable = New DataTable("Size")
        widthColumn2 = New DataColumn("Width")
        heightColumn = New DataColumn("Height")
        bsDS.Tables.Add(sizeTable)
        sizeTable.Columns.Add(widthColumn2)
        sizeTable.Columns.Add(heightColumn)
        'populate sizeTable
        row = sizeTable.NewRow
        row.Item(0) = Me.Width
        row.Item(1) = Me.Height
        sizeTable.Rows.Add(row)


        Dim sortTable As DataTable = New DataTable("Sorting")
        sortColumnColumn = New DataColumn("ColumnIndex")
        sortOrderColumn = New DataColumn("Order")
        groupedColumn = New DataColumn("Group")

        bsDS.Tables.Add(sortTable)
        sortTable.Columns.Add(sortColumnColumn)
        sortTable.Columns.Add(sortOrderColumn)
        sortTable.Columns.Add(groupedColumn)

        'populate sortTable
        row = sortTable.NewRow
        If Not IsNothing(SortColumn) Then
            ' The sort column is saved as its DisplayIndex, and LoadState uses that number as
            ' an index into Columns. -1 means no sort column.
            row.Item(0) = SortColumn.DisplayIndex
        Else
            row.Item(0) = -1
        End If
        ' Stored by enum name. LoadState recognises only "descending", ignoring case. Every
        ' other value, including None, is restored as ascending.
        row.Item(1) = Me.expLV.SortOrder
        ' Grouping is restored only when a sort column was saved.
        row.Item(2) = Me.expLV.Grouped
        sortTable.Rows.Add(row)

        'return dataset
        Return bsDS

    End Function
    ''' <summary>
    ''' Saves the current Browser state into the registry.
    ''' </summary>
    ''' <param name="regKey">The path of the Reg key to save the current state. </param>
    ''' <remarks>Current state includes the window size, ExpComboItem, ExpListColumns [DisplayIndex, ColumnType, Width], SortColumn, SortOrder, Grouped and View.</remarks>
    Public Overridable Sub SaveState(ByVal regKey As Microsoft.Win32.RegistryKey)

        'save the selected folder for the next run
        Dim selected As String
        If Not IsNothing(Me.SelectedComboItem) Then
            selected = Me.SelectedComboItem.CShItem.Path
        Else
            selected = ""
        End If
        ' Registry layout: SelectedFolder, View, Width, Height, SortingColumn, SortOrder and
        ' Grouped as values on regKey, plus one value per column under the Columns subkey.
        ' SetValue stores the enum and Boolean values through ToString, as names such as
        ' "Details" or "True", and LoadState reads them as strings.
        regKey.SetValue("SelectedFolder", selected)

        'save the listview style
        regKey.SetValue("View", Me.expLV.View)

        'save info for each column: display index, column type and width
        Dim subKey As Microsoft.Win32.RegistryKey = regKey.CreateSubKey("Columns")
        If Me.expLV.columnContextMenu.Items.Count > 0 Then
            Dim col As ExpListColumn
            For Each item As ToolStripItem In Me.expLV.columnContextMenu.Items
                col = CType(item.Tag, ExpListColumn)
                ' Each column is stored as a multi-string value {DisplayIndex, ColumnType,
                ' Width}, named after the column, so loading matches columns by name rather
                ' than by order. CStr turns the enum into its number. CreateSubKey needs
                ' regKey to be opened writable.
                subKey.SetValue(col.Name, New String() {CStr(col.DisplayIndex), CStr(col.ColumnType), CStr(col.Width)})
            Next
        End If
        subKey.Close()

        'save the width and height properties
        regKey.SetValue("Width", Me.Width)
        regKey.SetValue("Height", Me.Height)

        ' Same convention as the DataSet: the DisplayIndex of the sort column, or -1 for none.
        If Not IsNothing(SortColumn) Then
            regKey.SetValue("SortingColumn", SortColumn.DisplayIndex)
        Else
            regKey.SetValue("SortingColumn", -1)
        End If

        regKey.SetValue("SortOrder", Me.expLV.SortOrder)
        regKey.SetValue("Grouped", Me.expLV.Grouped)

    End Sub

    ''' <summary>
    ''' Loads the Browser state from the XML file.
    ''' </summary>
    ''' <param name="xmlFile">The file path of the XML file.</param>
    ''' <remarks>Current state includes window size, ExpComboItem, ExpListColumns, Sort Column, SortOrder and ViewStyle.</remarks>
    ''' <returns>The size of the form based on the loaded settings.</returns>
    Public Overridable Function LoadState(ByVal xmlFile As String) As System.Drawing.Size

        Try

            'Build the ds
            Dim ds As New DataSet

            ' ReadXml infers the tables from the file, so every field arrives as a string.
            ds.ReadXml(xmlFile)


            ' LoadState(ds) runs with throwOnError False. Failures while applying the state
            ' are absorbed there and give 100 by 100, so this wrapper mostly reports files
            ' that cannot be read or parsed.
            Return LoadState(ds)
        Catch ex As Exception

            Throw New ApplicationException("Settings file has an invalid format.", ex)

        End Try

    End Function

    ''' <summary>
    ''' Loads the Browser state from the DataSet.
    ''' </summary>
    ''' <param name="savedState">The DataSet holding the saved state.</param>
    ''' <remarks>Current state includes window size, ExpComboItem, ExpListColumns, SortColumn, SortOrder and ViewStyle.</remarks>
    ''' <returns>The size of the form based on the loaded settings.</returns>
    Public Overridable Function LoadState(ByVal savedState As System.Data.DataSet) As System.Drawing.Size
        Return LoadState(savedState, False)
    End Function

    ''' <summary>
    ''' Applies view, columns, selected folder and sorting in that order, then returns the saved
    ''' size for the caller to apply. With throwOnError False, any failure resets the combo and
    ''' returns 100 by 100.
    ''' </summary>
    Public Overridable Function LoadState(ByVal savedState As System.Data.DataSet, ByVal throwOnError As Boolean) As System.Drawing.Size

        ' A Nothing DataSet changes nothing and returns a zero Size (0, 0).
        If IsNothing(savedState) Then Exit Function

        Try

            'set the listview style
            Dim styleStr As String = savedState.Tables.Item("View").Rows.Item(0).Item(0).ToString()

            ' Names are compared exactly. An unrecognised string leaves the current view
            ' unchanged.
            If styleStr = "Details" Then
                Me.expLV.View = ExpListView.Details
            ElseIf styleStr = "LargeIcon" Then
                Me.expLV.View = ExpListView.LargeIcon
            ElseIf styleStr = "List" Then
                Me.expLV.View = ExpListView.List
            ElseIf styleStr = "SmallIcon" Then
                Me.expLV.View = ExpListView.SmallIcon
            ElseIf styleStr = "Thumbnail" Then
                Me.expLV.View = ExpListView.Thumbnail
            ElseIf styleStr = "Tile" Then

                Me.expLV.View = ExpListView.Tile
            End If


            'get the columns
            Dim columnTable As DataTable = savedState.Tables.Item("Columns")

            Dim column As ExpListColumn
            Dim keys As New Hashtable
            Dim i As Integer
            Dim DisplayIndex As Integer
            Dim itemInMenu As ToolStripItem

            ' Row i is applied to context-menu item i. A table with more rows than the menu
            ' has items makes Items(i) throw.
            For i = 0 To columnTable.Rows.Count - 1
                'get the column
                itemInMenu = Me.expLV.columnContextMenu.Items(i)
                column = CType(itemInMenu.Tag, ExpListColumn)

                ' Every listed column is hidden first. Only those with a saved index of 0 or
                ' more are shown again, in display order.
                column.Visible = False

                'get the saved display index
                DisplayIndex = CInt(columnTable.Rows(i).Item(1))
                'If the display index is greater than -1 then the column was visible
                If DisplayIndex > -1 Then
                    column.ColumnType = CType(columnTable.Rows(i).Item(2), ExpListColumnType)
                    column.Width = CType(columnTable.Rows(i).Item(3), Integer)
                    ' Keyed by saved display index. Two columns with the same index make Add
                    ' throw.
                    keys.Add(DisplayIndex, column)

                End If
            Next
            ' Columns are shown in order 0..n-1, which sets their order on screen. Saved
            ' indices must be contiguous from 0. With indices 0 and 2 only, Count is 2, the
            ' lookup for 1 returns Nothing and the cast throws.
            For i = 0 To keys.Count - 1
                CType(keys.Item(CObj(i)), ExpListColumn).Visible = True
            Next

            ' The combo is rebuilt around its current root, item 0, or around the desktop if
            ' it is empty, so the saved folder is looked up in a fresh item list. This calls
            ' expCB directly, so history is not reset here.
            If Me.expCB.Items.Count = 0 Then
                Me.expCB.BuildCombo(CShItem.GetDeskTop())
            Else
                Me.expCB.BuildCombo(Me.expCB.Items.Item(0).CShItem)
            End If

            'Get the last folder selected
            Dim folderStr As String = CStr(savedState.Tables.Item("SelectedFolder").Rows(savedState.Tables.Item("SelectedFolder").Rows.Count - 1).Item(0))

            ' The last row of SelectedFolder is used. An empty path selects the root item. A
            ' folder that can no longer be selected raises an exception, which reaches the
            ' Catch block.
            If folderStr <> "" Then
                'If the folder is no longer available created an exception
                If Not Me.expCB.SelectFolder(folderStr) Then
                    Throw New ApplicationException("SelectFolder failed with path: " & folderStr)
                End If
            Else
                If Not Me.expCB.SelectFolder(CType(Me.expCB.Items.Item(0), ExpComboItem).CShItem) Then
                    Throw New ApplicationException("SelectFolder failed with path: " & folderStr)
                End If
            End If

            'set the order
            Dim orderStr As String = savedState.Tables.Item("Sorting").Rows.Item(0).Item(1).ToString().ToLower
            Dim order As SortOrder
            ' Any other saved order, including None, becomes ascending.
            If orderStr = "descending" Then
                order = SortOrder.Descending
            Else
                order = SortOrder.Ascending
            End If

            Dim sortIndex As Integer = CInt(savedState.Tables.Item("Sorting").Rows.Item(0).Item(0))

            ' -1 means no sort column was saved. Grouping is only switched on together with a
            ' sort.
            If sortIndex > -1 Then
                ' The saved value is the column's DisplayIndex, used here as a position in
                ' Columns.
                Me.expLV.SortByColumn(Me.Columns(sortIndex), order)

                If CBool(savedState.Tables.Item("Sorting").Rows.Item(0).Item(2)) Then
                    Me.expLV.Grouped = True
                End If
            End If

            'set the width and height
            Return New System.Drawing.Size(CInt(savedState.Tables.Item("Size").Rows(0).Item("Width")), _
                                           CInt(savedState.Tables.Item("Size").Rows(0).Item("Height")))

        Catch ex As Exception

            ' Callers that pass True get the original exception and the combo is not reset.
            If throwOnError Then
                Throw ex
            End If

            ' StartUpDirectory is read before RootDirectory is assigned to itself and written
            ' back afterwards, so the combo is reset without losing the startup folder. Both
            ' go to expCB directly, so the Browser's history lists are not cleared. The caller
            ' then receives 100 by 100.
            Dim startUp As ExpTree.StartDir = Me.expCB.StartUpDirectory

            Me.expCB.RootDirectory = Me.expCB.RootDirectory
            Me.expCB.StartUpDirectory = startUp

            'set the startup size to 100 by 100
            Return New System.Drawing.Size(100, 100)
        End Try

    End Function

    ''' <summary>
    ''' Loads the Browser state from the registry path.
    ''' </summary>
    ''' <param name="savedState">The registry key holding the saved state.</param>
    ''' <remarks>Current state includes window size, ExpComboItem, ExpListColumns, SortColumn, SortOrder and ViewStyle.</remarks>
    ''' <returns>The size of the form based on the loaded settings.</returns>
    Public Overridable Function LoadState(ByVal savedState As Microsoft.Win32.RegistryKey) As System.Drawing.Size
        Return LoadState(savedState, False)
    End Function

    ''' <summary>
    ''' Same steps as the DataSet version, but missing values fall back to defaults: View
    ''' "Details", SelectedFolder empty, SortOrder ascending, SortingColumn 0, and 250 by 250
    ''' for the size.
    ''' </summary>
    Public Overridable Function LoadState(ByVal savedState As Microsoft.Win32.RegistryKey, ByVal throwOnError As Boolean) As System.Drawing.Size

        If IsNothing(savedState) Then Exit Function

        Try


            'set the listview style
            Dim styleStr As String = savedState.GetValue("View", "Details").ToString()

            If styleStr = "Details" Then
                Me.expLV.View = ExpListView.Details
            ElseIf styleStr = "LargeIcon" Then
                Me.expLV.View = ExpListView.LargeIcon
            ElseIf styleStr = "List" Then
                Me.expLV.View = ExpListView.List
            ElseIf styleStr = "SmallIcon" Then
                Me.expLV.View = ExpListView.SmallIcon
            ElseIf styleStr = "Thumbnail" Then
                Me.expLV.View = ExpListView.Thumbnail
            ElseIf styleStr = "Tile" Then
                Me.expLV.View = ExpListView.Tile
            End If

            'get the columns
            Dim subKey As Microsoft.Win32.RegistryKey = savedState.OpenSubKey("Columns")

            Dim column As ExpListColumn
            Dim keys As New Hashtable
            Dim i As Integer
            Dim values() As String
            Dim DisplayIndex As Integer
            Dim itemInMenu As ToolStripItem

            ' Every context-menu column is looked up by its name. A column with no stored
            ' value keeps its current visibility, type and width.
            For i = 0 To Me.expLV.columnContextMenu.Items.Count - 1
                'get the column

                itemInMenu = Me.expLV.columnContextMenu.Items(i)
                column = CType(itemInMenu.Tag, ExpListColumn)

                'values contains its string properties stored as a collection 
                'Values(0) = display index
                'Values(1) = column type
                'Values(2) = Column width
                values = CType(subKey.GetValue(column.Name), String())
                ' GetValue returns Nothing for a missing value. A stored value that is not a
                ' string array makes the CType above throw, which ends in the Catch block.
                If IsNothing(values) Then
                    Continue For
                End If
                If values.Length < 1 Then
                    Continue For
                End If
                column.Visible = False
                'get the saved display index
                DisplayIndex = CInt(values(0))
                'If the display index is greater than -1 then the column was visible
                If DisplayIndex > -1 Then
                    ' A visible column needs all three entries. A shorter array throws here
                    ' and falls through to the Catch block.
                    column.ColumnType = CType(values(1), ExpListColumnType)
                    column.Width = CType(values(2), Integer)
                    keys.Add(DisplayIndex, column)
                End If

            Next
            subKey.Close()
            For i = 0 To keys.Count - 1
                CType(keys.Item(CObj(i)), ExpListColumn).Visible = True
            Next

            If Me.expCB.Items.Count = 0 Then
                Me.expCB.BuildCombo(CShItem.GetDeskTop())
            Else
                Me.expCB.BuildCombo(Me.expCB.Items.Item(0).CShItem)
            End If

            'Get the last folder selected
            Dim folderStr As String = CStr(savedState.GetValue("SelectedFolder", ""))

            If folderStr <> "" Then
                ' Unlike the DataSet version, a folder that cannot be selected is ignored, and
                ' the selection from the rebuild stays.
                Me.expCB.SelectFolder(folderStr)
            End If

            'set the order
            Dim orderStr As String = CStr(savedState.GetValue("SortOrder", "ascending")).ToLower
            Dim order As SortOrder
            If orderStr = "descending" Then
                order = SortOrder.Descending
            Else
                order = SortOrder.Ascending
            End If
            ' The default of 0 means a key with no SortingColumn value still sorts by the
            ' first column.
            Dim sortIndex As Integer = CInt(savedState.GetValue("SortingColumn", 0))
            If sortIndex > -1 Then
                Me.expLV.SortByColumn(Me.Columns(sortIndex), order)
                If CBool(savedState.GetValue("Grouped", False)) Then
                    Me.expLV.Grouped = True
                End If
            End If

            'set the width and height
            Return New System.Drawing.Size(CInt(savedState.GetValue("Width", 250)), _
                                           CInt(savedState.GetValue("Height", 250)))

        Catch ex As Exception
            If throwOnError Then
                Throw ex
            End If

            ' Same fallback as the DataSet version: StartUpDirectory is kept across the root
            ' reset, and the caller gets 100 by 100.
            Dim startUp As ExpTree.StartDir = Me.expCB.StartUpDirectory

            Me.expCB.RootDirectory = Me.expCB.RootDirectory
            Me.expCB.StartUpDirectory = startUp

            'set the startup size to 100 by 100
            Return New System.Drawing.Size(100, 100)


        End Try

    End Function

#End Region
#Region "ExpCombo"

    ''' <summary>
    ''' Select a folder based on ExpTree.StartDir
    ''' </summary>
    ''' <param name="startDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function SelectFolder(ByVal startDir As ExpTree.StartDir) As Boolean

        Return Me.expCB.SelectFolder(startDir)

    End Function

    ''' <summary>
    ''' Select a directory based on CShItem
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function SelectFolder(ByVal item As CShItem) As Boolean

        Return Me.expCB.SelectFolder(item)

    End Function

    ''' <summary>
    ''' Select a direcaory based on path.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function SelectFolder(ByVal path As String) As Boolean

        Return Me.expCB.SelectFolder(path)

    End Function

    ''' <summary>
    ''' Builds the ExpCombo with the specified rootItem as its root.
    ''' </summary>
    ''' <param name="rootItem">The CShItem to use as the root.</param>
    ''' <returns>True on success.</returns>
    ''' <remarks></remarks>
    Public Overridable Function BuildCombo(ByVal rootItem As CShItem) As Boolean

        ' This calls expCB directly, so unlike the two-argument overload it leaves the back
        ' and forward lists as they are.
        Return Me.expCB.BuildCombo(rootItem, True)

    End Function

    ''' <summary>
    ''' Builds the ExpCombo with the specified rootItem as its root.
    ''' </summary>
    ''' <param name="rootItem">The CShItem to use as the root.</param>
    ''' <param name="sort">Pass True to sort the results.</param>
    ''' <returns>True on success.</returns>
    ''' <remarks></remarks>
    Public Overridable Function BuildCombo(ByVal rootItem As CShItem, ByVal sort As Boolean) As Boolean

        ' After a rebuild the old ExpComboItem objects are no longer in the combo, so history
        ' is reset and the buttons updated to match.
        BuildCombo = Me.expCB.BuildCombo(rootItem, sort)

        m_backList = New ArrayList
        m_fowardList = New ArrayList

        CheckButtons()

    End Function
#End Region
#Region "Folder Navigation"


    ''' <summary>
    ''' Navigates to the folder above the current folder.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub UpOne()
        ' If Parent is not among the combo items, IndexOf returns -1. That clears the
        ' selection, and the change handler then exits without touching history.
        Dim parentItem As ExpComboItem = Me.expCB.SelectedItem.Parent
        Me.expCB.SelectedIndex = Me.expCB.Items.IndexOf(parentItem)
    End Sub

    ''' <summary>
    ''' Navigates back to the next item on the foward list.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Foward()
        ' The forward list works as a stack. Its last element is the next folder to go to.
        If m_fowardList.Count > 0 Then
            Dim item As ExpComboItem = CType(m_fowardList.Item(m_fowardList.Count - 1), ExpComboItem)
            m_navigate = True
            If Me.expCB.Items.Contains(item) Then
                Me.expCB.SelectedItem = item
                m_fowardList.RemoveAt(m_fowardList.Count - 1)
                ' The item is added to the back list here, not in the selection handler,
                ' because m_navigate stops the handler from recording it.
                m_backList.Add(item)
            Else
                ' If the next folder has left the combo, the forward history can no longer be
                ' followed, so all of it is discarded.
                m_fowardList.Clear()
            End If
            CheckButtons()
            m_navigate = False
        End If
    End Sub

    ''' <summary>
    ''' Navigates back to the previous item on the back list.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Back()
        ' Back needs at least two entries, because the last entry in the back list is always
        ' the folder now showing and the one before it is the target. With [C:\, C:\Data,
        ' C:\Data\Logs] and Logs showing, Back selects C:\Data and moves Logs onto the forward
        ' list.
        If Me.expCB.SelectedIndex >= 0 And m_backList.Count > 1 Then
            Dim item As ExpComboItem = CType(m_backList.Item(m_backList.Count - 1), ExpComboItem)
            Dim backitem As ExpComboItem = CType(m_backList.Item(m_backList.Count - 2), ExpComboItem)
            ' Setting SelectedItem raises expCB_SelectedIndexChanged before the next line
            ' runs. While m_navigate is True, that handler neither records the folder nor
            ' clears the forward list, so Back and Foward keep full control of both lists.
            m_navigate = True

            If Me.expCB.Items.Contains(backitem) Then
                Me.expCB.SelectedItem = backitem
                ' Only the current entry is moved. The target stays as the new last entry of
                ' the back list and so becomes the current folder.
                m_backList.RemoveAt(m_backList.Count - 1)
                m_fowardList.Add(item)
            Else
                ' If the previous folder is no longer among the combo items, the whole back
                ' history is dropped rather than trying an older entry.
                m_backList.Clear()
            End If

            CheckButtons()
            ' Reset only after CheckButtons, so that every event raised during the step sees
            ' the navigation flag.
            m_navigate = False
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Update state of navigation buttons.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckButtons()
        ' The forward button is enabled whenever at least one forward entry exists.
        If m_fowardList.Count < 1 Then
            btnFoward.Enabled = False
        Else
            btnFoward.Enabled = True
        End If
        ' Back needs two entries, since the last one is the current folder. One entry means
        ' there is nowhere to go back to.
        If (m_backList.Count) < 2 Then
            btnBack.Enabled = False
        Else
            btnBack.Enabled = True
        End If

    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Back()
        Sounds.Click()
    End Sub
    Private Sub btnFoward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFoward.Click
        Foward()
        Sounds.Click()
    End Sub
    Private Sub btnUpOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpOne.Click
        UpOne()
        Sounds.Click()
    End Sub

    ''' <summary>
    ''' Refresh the Browser explorer list.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub RefreshBrowser()
        Me.expLV.RefreshList()
    End Sub
#End Region

#Region "Raise Events"


    Protected Overridable Sub OnFileActivate(ByVal e As ExpList.ExpListItemEventArgs)
        RaiseEvent FileActivate(Me, e)
    End Sub

    Protected Overridable Sub OnFolderActivate(ByVal e As ExpList.ExpListItemEventArgs)
        RaiseEvent FolderActivate(Me, e)
    End Sub

    Protected Overridable Sub OnBeforeSort(ByVal e As ExpList.ExpListSortEventArgs)
        RaiseEvent BeforeSort(Me, e)
    End Sub

    Protected Overridable Sub OnAfterSort(ByVal e As ExpList.ExpListSortEventArgs)
        RaiseEvent AfterSort(Me, e)
    End Sub

    Protected Overridable Sub OnSelectedFolderChanged(ByVal e As System.EventArgs)
        RaiseEvent SelectedFolderChanged(Me, e)
    End Sub

    Protected Overridable Sub OnSelectedListIndexChanged(ByVal e As System.EventArgs)
        RaiseEvent SelectedListIndexChanged(Me, e)
    End Sub
#End Region

    Protected Overridable Sub OnGroup(ByVal e As ExpList.ExpListGroupEventArgs)
        RaiseEvent Group(Me, e)
    End Sub
    ''' <summary>
    ''' Protected Friend, so other code in this assembly can raise ItemsAdded on the Browser as
    ''' well.
    ''' </summary>
    Protected Friend Overridable Sub OnItemsAdded(ByVal e As ExpList.ExpListItemsAddedEventArgs)
        RaiseEvent ItemsAdded(Me, e)
    End Sub

    Protected Overridable Sub OnNewFolder(ByVal e As ExpList.ExpListItemEventArgs)
        RaiseEvent NewFolder(Me, e)
    End Sub

End Class
