' Wraps a shell item in a list view row and takes its icon index from the system image list. It
' caches a thumbnail that is extracted only when first read, and shows the cut state through a
' native list view message. Replacing the shell item recomputes the icon and clears the thumbnail
' cache.
Option Explicit On
Option Compare Binary
Option Strict On

Imports System.ComponentModel
Imports System.Runtime.InteropServices

<Guid("F34715C9-0720-4794-BD6F-64D222F9A67E"), _
 Browsable(False)> _
Public Class ExpListItem
  Inherits ListViewItem

  ''' <summary>
  ''' Set once extraction has returned Nothing, so the Thumbnail getter stops retrying until CShItem
  ''' is replaced.
  ''' </summary>
  Protected noThumbnail As Boolean

  Public Sub New(ByVal item As CShItem)
    m_item = item
    ImageIndex = SystemImageListManager.GetIconIndex(m_item, False, False)
  End Sub

  Public Property CShItem() As CShItem
    Get
      Return m_item
    End Get
    Set(ByVal value As CShItem)
      m_item = value
      ImageIndex = SystemImageListManager.GetIconIndex(m_item, False, False)
      m_thumbnail = Nothing
      noThumbnail = False
    End Set
  End Property
  Dim m_item As CShItem

  Private ReadOnly Property ListView() As ExpList
    Get
      Return CType(MyBase.ListView, ExpList)
    End Get
  End Property

  Public ReadOnly Property ExpList() As ExpList
    Get
      Return CType(MyBase.ListView, ExpList)
    End Get
  End Property

  Public Sub New()
  End Sub

  Public Overridable Property State() As ExpListItemState
    Get
      Return m_state
    End Get
    Set(ByVal value As ExpListItemState)
      ' An item not in an ExpList ignores the change, and m_state is updated only when the message
      ' reports success.
      If IsNothing(Me.ExpList) Then Exit Property
      Dim LVI As New ListViewAPI.LVITEM
      LVI.mask = ListViewAPI.LVIF_STATE
      Select Case value
        Case ExpListItemState.Normal
          LVI.state = 0
          ' For a hidden item the mask stays zero, so Normal leaves its cut look in place.
          If Not m_item.IsHidden Then LVI.stateMask = ListViewAPI.LVIS_CUT
        Case ExpListItemState.Cut
          ' Every bit is set, but the mask limits the change to the cut flag.
          LVI.state = -1
          LVI.stateMask = ListViewAPI.LVIS_CUT
      End Select
      If ListViewAPI.SendMessage(Me.ExpList.Handle, ListViewAPI.LVM_SETITEMSTATE, _
                                 Me.ExpList.Items.IndexOf(Me), LVI) Then _
                                 m_state = value
    End Set
  End Property
  Dim m_state As ExpListItemState = ExpListItemState.Normal

  <Browsable(False)> _
  Public Property Thumbnail() As Image
    Get
      If noThumbnail Then Return Nothing
      If IsNothing(m_thumbnail) Then GetThumbnail()
      Return m_thumbnail
    End Get
    Set(ByVal value As Image)
      m_thumbnail = value
    End Set
  End Property
  Private m_thumbnail As Image

  ''' <summary>
  ''' Always extracts again and overwrites the cache, unlike the Thumbnail getter.
  ''' </summary>
  Public Function GetThumbnail() As Image
    m_thumbnail = Global.ExplorerControls.Thumbnail.ExtractThumbNail(Me.CShItem)
    If IsNothing(m_thumbnail) Then noThumbnail = True
    Return m_thumbnail
  End Function

  Public Overrides Function Clone() As Object
    Dim newItem As New ExpListItem(m_item)
    ' Reading Thumbnail may extract one first; the copy carries only the shell item, its icon
    ' index and the thumbnail.
    newItem.Thumbnail = Me.Thumbnail
    Return newItem
  End Function

End Class
