''' <summary>
''' The file detail that an ExpListColumn shows.
''' </summary>
Public Enum ExpListColumnType
    None
    Name
    Path
    Type
    Size
    LastModified
    Created
    TrashOrig
    ControlPanelName
    ControlPanelStatus
End Enum

''' <summary>
''' How an ExpListItem is drawn: Cut is the faded look of hidden items.
''' </summary>
Public Enum ExpListItemState
    Normal
    Cut
End Enum

''' <summary>
''' The ListView's own views, with their values, and Thumbnail, which shows LargeIcon with pictures.
''' </summary>
Public Enum ExpListView
    LargeIcon = View.LargeIcon
    Details = View.Details
    SmallIcon = View.SmallIcon
    List = View.List
    Tile = View.Tile
    Thumbnail
End Enum

Public Enum Language
    English
    Deutsch
    OperatingSystem
End Enum

Public Enum DialogType
    Open
    Save
End Enum

''' <summary>
''' CurrentFolder: the combo lists the root's folders and the chain down to the folder shown.
''' </summary>
Public Enum ExpComboStyle
    CurrentFolder
End Enum

''' <summary>
''' Holds the folders that an ExpCombo can take as its root or start folder.
''' </summary>
Public Class ExpTree
    Public Enum StartDir
        None
        Desktop
        Recent
        MyDocuments
        MyComputer
        My_Network_Places
    End Enum
End Class

''' <summary>
''' A Button drawn flat, without a border, for the tool and shortcut buttons.
''' </summary>
Public Class FlatButton
    Inherits Button

    Public Sub New()
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
    End Sub
End Class
