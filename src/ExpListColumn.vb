' Sets a list view column's header text, width, alignment and menu labels from the kind of file
' information it shows. Setting ColumnType runs Initialize, which creates both menu items and
' applies the defaults, and then asks the owning ExpList to refill this column's text for every
' item. Visible adds the column to the owner's Columns collection or removes it, and raises
' ColumnAdded or ColumnRemoved. The owner comes from a constructor or is found later from the base
' ListView. One menu item toggles visibility and the other sorts by this column.
Option Explicit On
Option Compare Binary
Option Strict On

Imports System.ComponentModel
Imports System.Runtime.InteropServices


<Guid("46D8DD31-3972-4370-97DB-80C4D262CE66"), ClassInterface(ClassInterfaceType.None), _
 DefaultEvent("ColumnAdded")> _
Public Class ExpListColumn
  Inherits ColumnHeader

  ' A creatable COM class must have a Public Sub New() 
  ' With no parameters, otherwise, the class will not be 
  ' registered in the COM registry and cannot be created 
  ' via CreateObject.
  <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
  Public Sub New()
    m_customGrouping = False
    m_visible = True
    ColumnType = ExpListColumnType.None
  End Sub
  Public Sub New(ByVal parent As ExpList)
    Me.New(parent, ExpListColumnType.None)
  End Sub
  Public Sub New(ByVal parent As ExpList, ByVal type As ExpListColumnType)
    m_customGrouping = False
    m_visible = True
    ' The owner is stored before ColumnType is set because the ColumnType setter uses it to refill
    ' item text.
    m_expList = parent
    Me.ColumnType = type
  End Sub
  Public Sub New(ByVal parent As Browser)
    Me.New(parent, ExpListColumnType.None)
  End Sub
  Public Sub New(ByVal parent As Browser, ByVal type As ExpListColumnType)
    m_customGrouping = False
    m_visible = True
    m_expList = parent.expLV
    Me.ColumnType = type
  End Sub

  Private m_columnType As ExpListColumnType
  <DefaultValue(GetType(ExpListColumnType), "None"), _
    Description("Sets the file information that will be displayed in this column"), _
    Category("Behavior")> _
  Public Property ColumnType() As ExpListColumnType
    Get
      Return m_columnType
    End Get
    Set(ByVal value As ExpListColumnType)
      Dim item As ExpListItem
      m_columnType = value
      ' Initialize resets Text and Width for the new type, so a caller who wants its own text or
      ' width must set them after ColumnType.
      Initialize()
      If IsNothing(m_expList) Then
        If IsNothing(MyBase.ListView) Then Exit Property
        ' Falls back to the base ListView, which must be an ExpList or the cast throws; the owner
        ' found here is kept for later calls.
        m_expList = CType(MyBase.ListView, ExpList)
      End If
      ' An Index below zero means the column is in no Columns collection, so there is no subitem
      ' to refill.
      If Index < 0 Then Exit Property
      For Each item In m_expList.Items
        m_expList.SetItemText(item, Me)
      Next
    End Set
  End Property

  Private m_customGrouping As Boolean
  <Browsable(False), DefaultValue(False)> _
  Public Property CustomGrouping() As Boolean
    Set(ByVal value As Boolean)
      m_customGrouping = value
    End Set
    Get
      Return m_customGrouping
    End Get
  End Property

  Private m_expList As ExpList
  <Browsable(False)> _
  Public Property ExpList() As ExpList
    Get
      Return m_expList
    End Get
    Set(ByVal value As ExpList)
      m_expList = value
    End Set
  End Property

  <Browsable(False), DefaultValue(CStr(Nothing))> _
  Public Property ExpListItemSorter() As IComparer
    Get
      Return m_sorter
    End Get
    Set(ByVal value As IComparer)
      m_sorter = value
    End Set
  End Property

  ' Revealed as ExpList, not Me.ListView (ColumnHeader property)
  Private ReadOnly Property ListView() As ExpList
    Get
      ' Is Nothing until a constructor, the ExpList property or the lookup in ColumnType or
      ' ShowColumn sets the owner.
      Return m_expList
    End Get
  End Property

  <Category("Appearance"), Description("The Text shown on the ColumnHeader and the ContextMenu Items")> _
  Public Overloads Property Text() As String
    Get
      Return MyBase.Text
    End Get
    Set(ByVal value As String)
      MyBase.Text = value
      ' Keeps both menu labels equal to the header text; the menu items must already exist, which
      ' holds because each constructor sets ColumnType and so runs Initialize.
      Me.contextMenuItem.Text = value
      Me.sortMenuItem.Text = value
    End Set
  End Property

  Private m_visible As Boolean
  <Description("Gets or sets whether the column is currently visible in the parent ExpList (all columns are always visible in design mode)"), _
    Category("Behavior"), DefaultValue(True)> _
  Public Overridable Property Visible() As Boolean
    Get
      Return m_visible
    End Get
    Set(ByVal value As Boolean)
      m_visible = value
      ' In design mode the flag is only stored and the column stays in the collection.
      If Not DesignMode Then
        Me.ShowColumn(value)
      End If
    End Set
  End Property

#Region "Context Menu"
  Friend WithEvents sortMenuItem As ToolStripMenuItem
  Friend WithEvents contextMenuItem As ToolStripMenuItem

  Private Sub Initialize()
    ' Both menu items are created before the Select below sets Text, because the Text setter
    ' writes to them.
    If contextMenuItem Is Nothing Then
      Me.contextMenuItem = New ToolStripMenuItem
      contextMenuItem.Tag = Me
    End If

    If sortMenuItem Is Nothing Then sortMenuItem = New ToolStripMenuItem

    Select Case m_columnType
      Case ExpListColumnType.Name
        Text = My.Resources.ControlStrings.Name
        Width = 130
      Case ExpListColumnType.Path
        Text = My.Resources.ControlStrings.Path
        Width = 185
      Case ExpListColumnType.Type
        Text = My.Resources.ControlStrings.Type
        Width = 90
      Case ExpListColumnType.Size
        Text = My.Resources.ControlStrings.Size
        Width = 50
        TextAlign = HorizontalAlignment.Right
      Case ExpListColumnType.LastModified
        Text = My.Resources.ControlStrings.Modified
        ' Runs after Text has set both menu labels to the short header text, so only the sort item
        ' gets the longer label.
        sortMenuItem.Text = My.Resources.ControlStrings.ModifiedContext
        Width = 85
      Case ExpListColumnType.Created
        Text = My.Resources.ControlStrings.Created
        sortMenuItem.Text = My.Resources.ControlStrings.CreatedContext
        Width = 85
      ' These types get an empty header and a fixed width; ColumnType None matches no case and
      ' leaves text and width unchanged.
      Case ExpListColumnType.TrashOrig, ExpListColumnType.ControlPanelName, ExpListColumnType.ControlPanelStatus
        Text = ""
        Width = 130
    End Select
  End Sub

  ''' <summary>
  ''' Reapplies only the labels and leaves width and alignment as they are; unlike Initialize it
  ''' leaves the text of the TrashOrig and control panel columns alone.
  ''' </summary>
  Friend Sub SetText()
    Select Case m_columnType
      Case ExpListColumnType.Name
        Text = My.Resources.ControlStrings.Name
      Case ExpListColumnType.Path
        Text = My.Resources.ControlStrings.Path
      Case ExpListColumnType.Type
        Text = My.Resources.ControlStrings.Type
      Case ExpListColumnType.Size
        Text = My.Resources.ControlStrings.Size
      Case ExpListColumnType.LastModified
        Text = My.Resources.ControlStrings.Modified
        sortMenuItem.Text = My.Resources.ControlStrings.ModifiedContext
      Case ExpListColumnType.Created
        Text = My.Resources.ControlStrings.Created
        sortMenuItem.Text = My.Resources.ControlStrings.CreatedContext
    End Select
  End Sub

  Private Sub contextMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles contextMenuItem.Click
    ' Reads Checked as the current visibility: a checked item hides the column and an unchecked
    ' one shows it. This handler does not change Checked itself.
    Visible = Not contextMenuItem.Checked
    Sounds.Click()
  End Sub

  ''' <summary>
  ''' Reverses the order only when this column already sorts ascending; a descending column or a
  ''' different sort column gives Ascending. The owner must already be set, because And evaluates
  ''' both operands.
  ''' </summary>
  Private Sub sortMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles sortMenuItem.Click
    ' Set appropriate sort style
    If Me Is m_expList.SortColumn And _
        m_expList.SortOrder = SortOrder.Ascending Then
      m_expList.SortByColumn(Me, SortOrder.Descending)
    Else
      m_expList.SortByColumn(Me, SortOrder.Ascending)
    End If
    Sounds.Click()
  End Sub
#End Region


  ''' <summary>
  ''' Raised only by ShowColumn, after the column has actually been added to or removed from the
  ''' owner's Columns.
  ''' </summary>
  Public Shadows Event ColumnAdded As EventHandler
  Protected Overridable Sub OnColumnAdded(ByVal e As EventArgs)
    RaiseEvent ColumnAdded(Me, e)
  End Sub

  Public Shadows Event ColumnRemoved As EventHandler
  Protected Overridable Sub OnColumnRemoved(ByVal e As EventArgs)
    RaiseEvent ColumnRemoved(Me, e)
  End Sub

  Private m_sorter As IComparer

  Private Sub ShowColumn(ByVal show As Boolean)
    ' With no owner at all the call does nothing, even though Visible has already stored the new
    ' flag.
    If IsNothing(m_expList) Then
      If IsNothing(MyBase.ListView) Then Exit Sub
      m_expList = CType(MyBase.ListView, ExpList)
    End If
    If show Then
      ' Add appends the column at the end, so a column that is shown again does not return to its
      ' earlier position. Showing a column that is already in the list does nothing.
      If m_expList.Columns.IndexOf(Me) > -1 Then Exit Sub
      m_expList.Columns.Add(Me)
      OnColumnAdded(New System.EventArgs)
    Else
      If m_expList.Columns.IndexOf(Me) < 0 Then Exit Sub
      m_expList.Columns.Remove(Me)
      OnColumnRemoved(New System.EventArgs)
    End If
  End Sub

End Class
