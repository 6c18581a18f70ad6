Imports Microsoft.Win32

''' <summary>
''' What OpenFileDialog and SaveFileDialog share: the settings they hand on to a FileDialog, and
''' ShowDialog, which shows it and keeps its state under
''' HKEY_CURRENT_USER\Software\ExplorerControls\ with the class's name.
''' </summary>
Public MustInherit Class FileDialogBase

    Private m_type As DialogType
    Private m_filter As String = ""
    Private m_filterIndex As Integer = 0
    Private m_showHidden As Boolean = True
    Private m_startUp As ExpTree.StartDir = ExpTree.StartDir.None
    Private m_root As ExpTree.StartDir = ExpTree.StartDir.None
    Private m_saveState As Boolean = True
    Protected m_fileName As String

    Protected Sub New(ByVal type As DialogType)
        m_type = type
    End Sub

    ''' <summary>
    ''' "Display|Patterns" pairs, such as "Text|*.txt|All|*"; several patterns are split by commas.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return m_filter
        End Get
        Set(ByVal value As String)
            m_filter = value
        End Set
    End Property

    ''' <summary>
    ''' The index, from 0, of the filter selected first.
    ''' </summary>
    Public Property FilterIndex() As Integer
        Get
            Return m_filterIndex
        End Get
        Set(ByVal value As Integer)
            m_filterIndex = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_fileName
        End Get
        Set(ByVal value As String)
            m_fileName = value
        End Set
    End Property

    Public Property ShowHiddenFiles() As Boolean
        Get
            Return m_showHidden
        End Get
        Set(ByVal value As Boolean)
            m_showHidden = value
        End Set
    End Property

    Public Property StartUpDirectory() As ExpTree.StartDir
        Get
            Return m_startUp
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_startUp = value
        End Set
    End Property

    Public Property RootDirectory() As ExpTree.StartDir
        Get
            Return m_root
        End Get
        Set(ByVal value As ExpTree.StartDir)
            m_root = value
        End Set
    End Property

    Public Property SaveDialogState() As Boolean
        Get
            Return m_saveState
        End Get
        Set(ByVal value As Boolean)
            m_saveState = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the dialog; after OK, FileName holds the chosen path.
    ''' </summary>
    Public Function ShowDialog(Optional ByVal owner As IWin32Window = Nothing) As DialogResult
        Using dialog As New FileDialog
            dialog.Type = m_type
            dialog.Filter = m_filter
            If m_filter <> "" Then dialog.SelectedFilterIndex = m_filterIndex
            dialog.FileName = m_fileName
            dialog.ShowHiddenFiles = m_showHidden
            dialog.RootDirectory = m_root
            dialog.StartUpDirectory = m_startUp
            dialog.SaveDialogState = m_saveState
            HandOn(dialog)
            ' Mono closes a modal form as soon as a button sets its DialogResult, before the
            ' dialog's OK handler can veto the close, so OK sets it after that handler.
            dialog.btnOK.DialogResult = DialogResult.None
            AddHandler dialog.btnOK.Click, Sub() dialog.DialogResult = DialogResult.OK

            Dim keyName As String = "Software\ExplorerControls\" & Me.GetType().Name
            If dialog.SaveDialogState Then
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(keyName)
                    If Not IsNothing(key) Then dialog.LoadState(key)
                End Using
            End If
            Dim result As DialogResult = dialog.ShowDialog(owner)
            If dialog.SaveDialogState Then
                Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(keyName)
                    dialog.SaveState(key)
                End Using
            End If
            If result = DialogResult.OK Then TakeResult(dialog)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Hands the settings of the derived class on to the dialog before it shows.
    ''' </summary>
    Friend MustOverride Sub HandOn(ByVal dialog As FileDialog)

    ''' <summary>
    ''' Takes the chosen path(s) from the dialog after OK.
    ''' </summary>
    Friend Overridable Sub TakeResult(ByVal dialog As FileDialog)
        m_fileName = dialog.FileName
    End Sub

End Class

''' <summary>
''' An Open dialog over a Browser.
''' </summary>
Public Class OpenFileDialog
    Inherits FileDialogBase

    Private m_multiselect As Boolean = False
    Private m_fileNames As String()

    Public Sub New()
        MyBase.New(DialogType.Open)
    End Sub

    Public Property Multiselect() As Boolean
        Get
            Return m_multiselect
        End Get
        Set(ByVal value As Boolean)
            m_multiselect = value
        End Set
    End Property

    ''' <summary>
    ''' The paths chosen; with Multiselect off, FileName alone.
    ''' </summary>
    Public ReadOnly Property FileNames() As String()
        Get
            Return m_fileNames
        End Get
    End Property

    Friend Overrides Sub HandOn(ByVal dialog As FileDialog)
        dialog.Multiselect = m_multiselect
    End Sub

    Friend Overrides Sub TakeResult(ByVal dialog As FileDialog)
        If m_multiselect Then
            m_fileNames = dialog.FileNames
            m_fileName = m_fileNames(0)
        Else
            m_fileName = dialog.FileName
            m_fileNames = New String() {m_fileName}
        End If
    End Sub

End Class

''' <summary>
''' A Save dialog over a Browser.
''' </summary>
Public Class SaveFileDialog
    Inherits FileDialogBase

    Private m_append As Boolean = True

    Public Sub New()
        MyBase.New(DialogType.Save)
    End Sub

    ''' <summary>
    ''' Adds the selected filter's extension to a name typed without one.
    ''' </summary>
    Public Property Append() As Boolean
        Get
            Return m_append
        End Get
        Set(ByVal value As Boolean)
            m_append = value
        End Set
    End Property

    Friend Overrides Sub HandOn(ByVal dialog As FileDialog)
        dialog.Append = m_append
    End Sub

End Class
