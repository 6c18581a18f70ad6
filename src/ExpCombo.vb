Imports System.ComponentModel
Imports ExplorerControls.ShellDll

''' <summary>
''' An owner-drawn drop-down list of folders, like a "Look in" box: the root, its sub-folders, the
''' drives under My Computer, and the chain of folders down to the one selected.
''' </summary>
Public Class ExpCombo
    Inherits ComboBox

    Private m_root As ExpTree.StartDir = ExpTree.StartDir.None
    Private m_startUp As ExpTree.StartDir = ExpTree.StartDir.None
    Private m_offset As Integer = 10
    Private m_displayPath As Boolean = False
    Private m_showHidden As Boolean = True
    Private m_style As ExpComboStyle = ExpComboStyle.CurrentFolder
    ' The items that SelectFolder put in for the folders under the listed ones.
    Private m_inserted As New List(Of ExpComboItem)

    Public Sub New()
        DrawMode = DrawMode.OwnerDrawFixed
        DropDownStyle = ComboBoxStyle.DropDownList
        ItemHeight = 18
        MaxDropDownItems = 14
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Setting it rebuilds the list around that folder, with nothing selected, and sets
    ''' StartUpDirectory back to None.
    ''' </summary>
    <DefaultValue(GetType(ExpTree.StartDir), "None")> _
    Public Property RootDirectory() As ExpTree.StartDir
        Get
            Return m_root
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_root = value
            m_startUp = ExpTree.StartDir.None
            Items.Clear()
            If IsHandleCreated Then EnsureBuilt()
        End Set
    End Property

    ''' <summary>
    ''' The folder selected when the list is first shown; None is the root.
    ''' </summary>
    <DefaultValue(GetType(ExpTree.StartDir), "None")> _
    Public Property StartUpDirectory() As ExpTree.StartDir
        Get
            Return m_startUp
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_startUp = value
            If IsHandleCreated Then SelectFolder(m_startUp)
        End Set
    End Property

    <DefaultValue(10)> _
    Public Property Offset() As Integer
        Get
            Return m_offset
        End Get
        Set(ByVal value As Integer)
            m_offset = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The edit area shows the selected folder's full Path instead of its name.
    ''' </summary>
    <DefaultValue(False)> _
    Public Property DisplayPath() As Boolean
        Get
            Return m_displayPath
        End Get
        Set(ByVal value As Boolean)
            m_displayPath = value
            Invalidate()
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property ShowHiddenFolders() As Boolean
        Get
            Return m_showHidden
        End Get
        Set(ByVal value As Boolean)
            m_showHidden = value
        End Set
    End Property

    <DefaultValue(GetType(ExpComboStyle), "CurrentFolder")> _
    Public Property Style() As ExpComboStyle
        Get
            Return m_style
        End Get
        Set(ByVal value As ExpComboStyle)
            m_style = value
        End Set
    End Property

#End Region

#Region "Building and selecting"

    ''' <summary>
    ''' Clears and fills the list with the root, its sub-folders and, under My Computer, its
    ''' drives. It selects nothing.
    ''' </summary>
    Public Function BuildCombo(ByVal rootItem As CShItem, Optional ByVal sort As Boolean = True) As Boolean
        If IsNothing(rootItem) OrElse Not rootItem.IsFolder Then Return False
        BeginUpdate()
        Items.Clear()
        m_inserted.Clear()
        Dim root As New ExpComboItem(rootItem, 0, Nothing)
        Items.Add(root)
        Dim folders As List(Of CShItem) = rootItem.GetFolders()
        If sort Then folders.Sort(Function(x, y) String.Compare(x.DisplayName, y.DisplayName, True))
        For Each folder As CShItem In folders
            If folder.IsHidden And Not m_showHidden Then Continue For
            Dim item As New ExpComboItem(folder, 1, root)
            Items.Add(item)
            If folder.Path = CShItem.GetCShItem(CSIDL.DRIVES).Path Then
                For Each drive As CShItem In folder.GetFolders()
                    Items.Add(New ExpComboItem(drive, 2, item))
                Next
            End If
        Next
        EndUpdate()
        Return True
    End Function

    Public Function SelectFolder(ByVal startDir As ExpTree.StartDir) As Boolean
        If startDir = ExpTree.StartDir.None Then
            EnsureBuilt()
            SelectedIndex = 0
            Return True
        End If
        Return SelectFolder(GetStartItem(startDir))
    End Function

    Public Function SelectFolder(ByVal path As String) As Boolean
        Return SelectFolder(CShItem.GetCShItem(path))
    End Function

    ''' <summary>
    ''' Selects the folder's item, putting in the chain of folders from its nearest listed
    ''' ancestor down to it. False, changing nothing, when the folder does not exist or is not
    ''' under the root.
    ''' </summary>
    Public Function SelectFolder(ByVal item As CShItem) As Boolean
        If IsNothing(item) OrElse Not item.IsFolder Then Return False
        EnsureBuilt()
        ' The chain runs from the folder up to the nearest listed ancestor.
        Dim chain As New List(Of CShItem)
        Dim listed As ExpComboItem = Find(item.Path)
        Do While IsNothing(listed)
            chain.Add(item)
            item = item.Parent
            If IsNothing(item) Then Return False
            listed = Find(item.Path)
        Loop

        ' Nothing is selected while the list changes, so no other folder is shown on the way.
        SelectedIndex = -1
        ' Folders put in for an earlier selection go, except the ancestors of the new one.
        If m_style = ExpComboStyle.CurrentFolder Then
            For Each old As ExpComboItem In m_inserted.ToArray()
                Dim ancestor As ExpComboItem = listed
                Do Until IsNothing(ancestor) OrElse ancestor Is old
                    ancestor = ancestor.Parent
                Loop
                If IsNothing(ancestor) Then
                    Items.Remove(old)
                    m_inserted.Remove(old)
                End If
            Next
        End If

        For i As Integer = chain.Count - 1 To 0 Step -1
            Dim child As New ExpComboItem(chain(i), listed.Level + 1, listed)
            Items.Insert(Items.IndexOf(listed) + 1, child)
            m_inserted.Add(child)
            listed = child
        Next
        SelectedItem = listed
        Return True
    End Function

    Private Function Find(ByVal path As String) As ExpComboItem
        For Each item As ExpComboItem In Items
            If item.CShItem.Path = path Then Return item
        Next
        Return Nothing
    End Function

    Private Shared Function GetStartItem(ByVal startDir As ExpTree.StartDir) As CShItem
        Select Case startDir
            Case ExpTree.StartDir.Recent
                Return CShItem.GetCShItem(CSIDL.RECENT)
            Case ExpTree.StartDir.MyDocuments
                Return CShItem.GetCShItem(CSIDL.MYDOCUMENTS)
            Case ExpTree.StartDir.MyComputer
                Return CShItem.GetCShItem(CSIDL.DRIVES)
            Case ExpTree.StartDir.My_Network_Places
                Return CShItem.GetCShItem(CSIDL.NETWORK)
        End Select
        Return CShItem.GetDeskTop()
    End Function

    ''' <summary>
    ''' The list is built when it is first needed, around RootDirectory.
    ''' </summary>
    Private Sub EnsureBuilt()
        If Items.Count = 0 Then BuildCombo(GetStartItem(m_root))
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If SelectedIndex < 0 Then SelectFolder(m_startUp)
    End Sub

#End Region

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index < 0 Or e.Index >= Items.Count Then Exit Sub
        Dim item As ExpComboItem = CType(Items(e.Index), ExpComboItem)
        Dim edit As Boolean = (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit
        Dim x As Integer = e.Bounds.X + If(edit, 0, item.Level * m_offset)
        Dim text As String = If(edit And m_displayPath, item.CShItem.Path, item.CShItem.DisplayName)
        SystemImageListManager.SmallImageList.Draw(e.Graphics, x, e.Bounds.Y + (e.Bounds.Height - 16) \ 2, _
            SystemImageListManager.GetIconIndex(item.CShItem, False, False))
        TextRenderer.DrawText(e.Graphics, text, e.Font, New Point(x + 18, e.Bounds.Y + 1), e.ForeColor)
        e.DrawFocusRectangle()
    End Sub

End Class

''' <summary>
''' One folder of an ExpCombo, with its level of indent and the item one level up.
''' </summary>
Public Class ExpComboItem

    Private m_item As CShItem
    Private m_level As Integer
    Private m_parent As ExpComboItem

    Public Sub New(ByVal item As CShItem, ByVal level As Integer, ByVal parent As ExpComboItem)
        m_item = item
        m_level = level
        m_parent = parent
    End Sub

    Public ReadOnly Property CShItem() As CShItem
        Get
            Return m_item
        End Get
    End Property

    Public ReadOnly Property Level() As Integer
        Get
            Return m_level
        End Get
    End Property

    ''' <summary>
    ''' Nothing for the root.
    ''' </summary>
    Public ReadOnly Property Parent() As ExpComboItem
        Get
            Return m_parent
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return m_item.DisplayName
    End Function

End Class
