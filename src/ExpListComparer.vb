' Orders ExpListItems by one column's text or by the shell data behind it, in the given direction.
' Compare runs a fixed series of checks. The grouped My Computer ranking for the Type column comes
' first. Then empty texts go last, then folders go ahead of files unless the list is grouped, then
' a comparison chosen by the column type decides.
Option Explicit On
Option Compare Binary
Option Strict On

Friend Class ExpListComparer : Implements System.Collections.IComparer

  Public Sub New(ByVal column As ExpListColumn, ByVal sortOrder As SortOrder, Optional ByVal isMyComputer As Boolean = False, Optional ByVal grouped As Boolean = False)
    m_column = column
    m_sortOrder = sortOrder
    m_isMyComputer = isMyComputer
    m_grouped = grouped
  End Sub

  Private m_column As ExpListColumn
  Private m_sortOrder As SortOrder
  Private m_isMyComputer As Boolean
  Private m_grouped As Boolean

  Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
    Dim itemX As ExpListItem = CType(x, ExpListItem)
    Dim itemY As ExpListItem = CType(y, ExpListItem)

    ' This is the only path that ignores the subitem text and ranks items by their kind of shell
    ' item instead.
    If m_isMyComputer And m_grouped And (m_column.ColumnType = ExpListColumnType.Type) Then
      Return CompareMyComputer(itemX.CShItem, itemY.CShItem)
    End If

    ' The column must be in the list (Index 0 or more), and each item must have a subitem at that
    ' index.
    Dim strX As String = itemX.SubItems.Item(m_column.Index).Text
    Dim strY As String = itemY.SubItems.Item(m_column.Index).Text

    ' Empty strings always go to the bottom
    If strX = strY Then
      ' Equal texts return 0 before the folder rule runs, so a folder and a file with the same
      ' text compare equal.
      Return 0
    ElseIf (strX = "") And Not (strY = "") Then
      Return 1
    ElseIf (strY = "") And Not (strX = "") Then
      Return -1
    End If

    If Not m_grouped Then  ' When grouped directories are _always_ sorted first
      If (itemX.CShItem.IsFolder And Not itemY.CShItem.IsFolder) Then
        ' Folders come first in ascending order and last in descending order.
        Return If(m_sortOrder = SortOrder.Ascending, -1, 1)
      ElseIf (itemY.CShItem.IsFolder And Not itemX.CShItem.IsFolder) Then
        Return If(m_sortOrder = SortOrder.Ascending, 1, -1)
      End If
    End If

    Select Case m_column.ColumnType
      Case ExpListColumnType.Size
        If m_sortOrder = SortOrder.Ascending Then
          ' Compares the items' lengths rather than the formatted size text, and returns only the
          ' sign of the difference.
          Return If((itemX.CShItem.Length - itemY.CShItem.Length) < 0, -1, 1)
        Else
          Return If((itemY.CShItem.Length - itemX.CShItem.Length) < 0, -1, 1)
        End If
      Case ExpListColumnType.LastModified, ExpListColumnType.Created, ExpListColumnType.TrashOrig
        Dim date1, date2 As Date
        Try
          ' Parsing uses the current culture's date rules, and any parse failure surfaces as a
          ' plain Exception.
          date1 = CType(strX, Date)
          date2 = CType(strY, Date)
          If m_sortOrder = SortOrder.Ascending Then
            Return Date.Compare(date1, date2)
          Else
            Return Date.Compare(date2, date1)
          End If
        Catch ex As Exception
          Throw New Exception("Invalid Date Format.")
        End Try
      Case ExpListColumnType.ControlPanelStatus
        Dim statusDifference As Double
        Try
          ' Compared as numbers: "2" against "10" gives -8, so ascending returns -1 and 2 sorts
          ' before 10, where a text comparison would put "10" first.
          statusDifference = CDbl(strX) - CDbl(strY)
        Catch ex As Exception
          Throw New Exception("Error comparing " & strX & " and " & strY & ".")
        End Try
        If m_sortOrder = SortOrder.Ascending Then
          Return If(statusDifference >= 0, 1, -1)
        Else
          Return If(statusDifference >= 0, -1, 1)
        End If
      Case Else
        If m_sortOrder = SortOrder.Ascending Then
          ' String.Compare here is culture-aware and case-sensitive.
          Return String.Compare(strX, strY)
        Else
          Return String.Compare(strY, strX)
        End If
    End Select
  End Function

  Private Function CompareMyComputer(ByVal itemX As CShItem, ByVal itemY As CShItem) As Integer
    Dim xRank, yRank, diff As Integer
    ' Ranks run as follows: ordinary folders 1, local disks 2, removable drives 3, network drives
    ' 4, and system folders and any other item 5. Removable is tested first, so a removable disk
    ' ranks 3.
    If itemY.IsRemovable Then
      yRank = 3
    ElseIf itemY.IsDisk Then
      If itemY.IsNetworkDrive Then
        yRank = 4
      Else
        yRank = 2
      End If
    ElseIf itemY.IsFolder Then
      If (itemY.TypeName = CShItem.strSystemFolder) Then
        yRank = 5
      Else
        yRank = 1
      End If
    Else
      yRank = 5
    End If

    If itemX.IsRemovable Then
      xRank = 3
    ElseIf itemX.IsDisk Then
      If itemX.IsNetworkDrive Then
        xRank = 4
      Else
        xRank = 2
      End If
    ElseIf itemX.IsFolder Then
      If (itemX.TypeName = CShItem.strSystemFolder) Then
        xRank = 5
      Else
        xRank = 1
      End If
    Else
      xRank = 5
    End If

    diff = xRank - yRank

    Select Case m_sortOrder
      Case SortOrder.Ascending
        If diff = 0 Then
          Return String.Compare(itemX.TypeName, itemY.TypeName)
        Else
          ' Example: a local disk (2) against a network drive (4) gives -2, so the disk sorts
          ' first; equal ranks fall back to the type name.
          Return diff
        End If
      Case Else
        If diff = 0 Then
          Return String.Compare(itemY.TypeName, itemX.TypeName)
        Else
          Return -diff
        End If
    End Select
  End Function

End Class
