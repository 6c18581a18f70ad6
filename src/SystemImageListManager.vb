Imports System.IO

''' <summary>
''' One small (16x16) and one large (32x32) ImageList shared by every ExpList and ExpCombo, with one
''' picture for each kind of item: folder, drive, virtual folder, and each file extension.
''' </summary>
Public Class SystemImageListManager

    Private Shared m_small As ImageList = NewList(16)
    Private Shared m_large As ImageList = NewList(32)
    Private Shared m_indexes As New Dictionary(Of String, Integer)

    Private Shared Function NewList(ByVal size As Integer) As ImageList
        Dim list As New ImageList
        list.ColorDepth = ColorDepth.Depth32Bit
        list.ImageSize = New Size(size, size)
        Return list
    End Function

    Public Shared ReadOnly Property SmallImageList() As ImageList
        Get
            Return m_small
        End Get
    End Property

    Public Shared ReadOnly Property LargeImageList() As ImageList
        Get
            Return m_large
        End Get
    End Property

    ''' <summary>
    ''' The index of the item's picture in both lists, added the first time its kind is asked for.
    ''' A folder's open look is its own kind.
    ''' </summary>
    Public Shared Function GetIconIndex(ByVal item As CShItem, ByVal getOpenIcon As Boolean, ByVal getSelectedIcon As Boolean) As Integer
        Dim kind As String
        If item.Path.StartsWith("::") Or item.TypeName = CShItem.strSystemFolder Then
            kind = "virtual"
        ElseIf item.IsDisk Then
            kind = "drive"
        ElseIf item.IsFolder Then
            kind = If(getOpenIcon, "open folder", "folder")
        Else
            kind = Path.GetExtension(item.Path).ToLower
        End If
        If m_indexes.ContainsKey(kind) Then Return m_indexes(kind)

        ' Folders, drives and virtual folders have no associated icon here: they get a blank picture.
        Dim picture As Image = New Bitmap(32, 32)
        If Not item.IsFolder Then
            Try
                picture = Icon.ExtractAssociatedIcon(item.Path).ToBitmap()
            Catch ex As Exception
            End Try
        End If
        m_small.Images.Add(picture)
        m_large.Images.Add(picture)
        m_indexes(kind) = m_large.Images.Count - 1
        Return m_indexes(kind)
    End Function

End Class
