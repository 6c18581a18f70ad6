Imports System.IO
Imports ExplorerControls.ShellDll

Namespace ShellDll
    ''' <summary>
    ''' The special folders that CShItem.GetCShItem knows, with Windows' CSIDL values.
    ''' </summary>
    Public Enum CSIDL
        DESKTOP = &H0
        RECENT = &H8
        MYDOCUMENTS = &HC
        DRIVES = &H11
        NETWORK = &H12
    End Enum
End Namespace

''' <summary>
''' One item of the shell namespace: a file, a folder, a drive, or a virtual folder (Desktop, My
''' Computer, My Network Places), read from System.IO.
''' </summary>
Public Class CShItem

    Public Shared ReadOnly strSystemFolder As String = "System Folder"
    Private Const MyComputerPath As String = "::{20D04FE0-3AEA-1069-A2D8-08002B30309D}"
    Private Const NetworkPath As String = "::{208D2C60-3AEA-1069-A2D7-08002B30309D}"

    Private m_path As String
    Private m_displayName As String
    Private m_typeName As String
    Private m_info As FileSystemInfo
    Private m_drive As DriveInfo

    ''' <summary>
    ''' A virtual folder, or the Desktop, which has its own name over its directory.
    ''' </summary>
    Private Sub New(ByVal path As String, ByVal displayName As String)
        m_path = path
        m_displayName = displayName
        m_typeName = strSystemFolder
        If Not path.StartsWith("::") Then m_info = New DirectoryInfo(path)
    End Sub

    ''' <summary>
    ''' A file or folder; a drive where drive is given or the path is the root of one.
    ''' </summary>
    Private Sub New(ByVal info As FileSystemInfo, Optional ByVal drive As DriveInfo = Nothing)
        m_info = info
        m_path = info.FullName
        m_displayName = info.Name
        m_drive = drive
        If IsNothing(drive) AndAlso m_path = System.IO.Path.GetPathRoot(m_path) Then
            For Each drive In DriveInfo.GetDrives()
                If drive.RootDirectory.FullName = m_path Then m_drive = drive
            Next
        End If
        If Not IsNothing(m_drive) Then
            m_displayName = m_drive.Name
            If IsRemovable Then
                m_typeName = "Removable Disk"
            ElseIf IsNetworkDrive Then
                m_typeName = "Network Drive"
            Else
                m_typeName = "Local Disk"
            End If
        ElseIf IsFolder Then
            m_typeName = "File Folder"
        ElseIf info.Extension = "" Then
            m_typeName = "File"
        Else
            m_typeName = info.Extension.Substring(1).ToUpper & " File"
        End If
        If m_path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) Then m_displayName = "My Documents"
    End Sub

#Region "Special folders"

    Public Shared Function GetDeskTop() As CShItem
        Return New CShItem(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "Desktop")
    End Function

    Public Shared Function GetCShItem(ByVal folder As CSIDL) As CShItem
        Select Case folder
            Case CSIDL.DESKTOP
                Return GetDeskTop()
            Case CSIDL.DRIVES
                Return New CShItem(MyComputerPath, "My Computer")
            Case CSIDL.NETWORK
                Return New CShItem(NetworkPath, "My Network Places")
            Case CSIDL.MYDOCUMENTS
                Return GetCShItem(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            Case CSIDL.RECENT
                ' Mono on Linux names no Recent folder, so one under ApplicationData stands for it.
                Dim recent As String = Environment.GetFolderPath(Environment.SpecialFolder.Recent)
                If recent = "" Then
                    recent = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Recent")
                    Directory.CreateDirectory(recent)
                End If
                Return GetCShItem(recent)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The item at a file-system path or the virtual folder of a "::{...}" path; Nothing where
    ''' nothing is there.
    ''' </summary>
    Public Shared Function GetCShItem(ByVal path As String) As CShItem
        If path = MyComputerPath Then Return GetCShItem(CSIDL.DRIVES)
        If path = NetworkPath Then Return GetCShItem(CSIDL.NETWORK)
        Try
            path = System.IO.Path.GetFullPath(path)
        Catch
            Return Nothing
        End Try
        If path.Length > System.IO.Path.GetPathRoot(path).Length Then path = path.TrimEnd(System.IO.Path.DirectorySeparatorChar)
        If path = GetDeskTop().Path Then Return GetDeskTop()
        If Directory.Exists(path) Then Return New CShItem(New DirectoryInfo(path))
        If File.Exists(path) Then Return New CShItem(New FileInfo(path))
        Return Nothing
    End Function

#End Region

#Region "Properties"

    Public ReadOnly Property Path() As String
        Get
            Return m_path
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return m_displayName
        End Get
    End Property

    Public ReadOnly Property TypeName() As String
        Get
            Return m_typeName
        End Get
    End Property

    Public ReadOnly Property IsFolder() As Boolean
        Get
            Return Not TypeOf m_info Is FileInfo
        End Get
    End Property

    Public ReadOnly Property IsDisk() As Boolean
        Get
            Return Not IsNothing(m_drive)
        End Get
    End Property

    Public ReadOnly Property IsRemovable() As Boolean
        Get
            Return IsDisk AndAlso (m_drive.DriveType = DriveType.Removable Or m_drive.DriveType = DriveType.CDRom)
        End Get
    End Property

    Public ReadOnly Property IsNetworkDrive() As Boolean
        Get
            Return IsDisk AndAlso m_drive.DriveType = DriveType.Network
        End Get
    End Property

    Public ReadOnly Property IsHidden() As Boolean
        Get
            Return Exists AndAlso (m_info.Attributes And FileAttributes.Hidden) = FileAttributes.Hidden
        End Get
    End Property

    ''' <summary>
    ''' A symbolic link or a .lnk shortcut.
    ''' </summary>
    Public ReadOnly Property IsLink() As Boolean
        Get
            If Not Exists Then Return False
            Return (m_info.Attributes And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Or _
                   m_info.Extension.ToLower = ".lnk"
        End Get
    End Property

    Public ReadOnly Property IsSharePoint() As Boolean
        Get
            Return m_path.StartsWith("http://") Or m_path.StartsWith("https://")
        End Get
    End Property

    ''' <summary>
    ''' The bytes of a file, 0 for a folder.
    ''' </summary>
    Public ReadOnly Property Length() As Long
        Get
            If IsFolder Then Return 0
            Return CType(m_info, FileInfo).Length
        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue where the item is not on disk.
    ''' </summary>
    Public ReadOnly Property LastWriteTime() As Date
        Get
            If Not Exists Then Return Date.MinValue
            Return m_info.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property CreationTime() As Date
        Get
            If Not Exists Then Return Date.MinValue
            Return m_info.CreationTime
        End Get
    End Property

    Private ReadOnly Property Exists() As Boolean
        Get
            Return Not IsNothing(m_info) AndAlso m_info.Exists
        End Get
    End Property

    ''' <summary>
    ''' The folder above: a drive's is My Computer, My Computer's and My Network Places' the
    ''' Desktop, the Desktop's Nothing.
    ''' </summary>
    Public ReadOnly Property Parent() As CShItem
        Get
            If m_path = GetDeskTop().Path Then Return Nothing
            If m_path.StartsWith("::") Then Return GetDeskTop()
            If IsDisk Then Return GetCShItem(CSIDL.DRIVES)
            Dim dir As DirectoryInfo = Directory.GetParent(m_path)
            If IsNothing(dir) Then Return GetCShItem(CSIDL.DRIVES)
            Return GetCShItem(dir.FullName)
        End Get
    End Property

#End Region

#Region "Children"

    ''' <summary>
    ''' The child folders: under the Desktop first My Documents, My Computer and My Network Places,
    ''' under My Computer the ready drives.
    ''' </summary>
    Public Function GetFolders() As List(Of CShItem)
        Dim items As New List(Of CShItem)
        If m_path = MyComputerPath Then
            For Each drive As DriveInfo In DriveInfo.GetDrives()
                If drive.IsReady Then items.Add(New CShItem(drive.RootDirectory, drive))
            Next
        ElseIf m_path = GetDeskTop().Path Then
            items.Add(GetCShItem(CSIDL.MYDOCUMENTS))
            items.Add(GetCShItem(CSIDL.DRIVES))
            items.Add(GetCShItem(CSIDL.NETWORK))
        End If
        If IsFolder AndAlso Exists Then
            Try
                For Each dir As DirectoryInfo In CType(m_info, DirectoryInfo).GetDirectories()
                    items.Add(New CShItem(dir))
                Next
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End If
        Return items
    End Function

    Public Function GetFiles() As List(Of CShItem)
        Dim items As New List(Of CShItem)
        If IsFolder AndAlso Exists Then
            Try
                For Each file As FileInfo In CType(m_info, DirectoryInfo).GetFiles()
                    items.Add(New CShItem(file))
                Next
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        End If
        Return items
    End Function

#End Region

End Class
