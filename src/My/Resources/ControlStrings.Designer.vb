Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")>  _
    Friend Class ControlStrings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New()
        End Sub
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ExplorerControls.ControlStrings", GetType(ControlStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property _Error() As String
            Get
                Return ResourceManager.GetString("_Error", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property _New() As String
            Get
                Return ResourceManager.GetString("_New", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Add() As String
            Get
                Return ResourceManager.GetString("Add", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ALongTimeAgo() As String
            Get
                Return ResourceManager.GetString("ALongTimeAgo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Back() As String
            Get
                Return ResourceManager.GetString("Back", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BrowseForFolder() As String
            Get
                Return ResourceManager.GetString("BrowseForFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CouldNotCreateFolder() As String
            Get
                Return ResourceManager.GetString("CouldNotCreateFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Created() As String
            Get
                Return ResourceManager.GetString("Created", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CreatedContext() As String
            Get
                Return ResourceManager.GetString("CreatedContext", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Details() As String
            Get
                Return ResourceManager.GetString("Details", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EarlierThisMonth() As String
            Get
                Return ResourceManager.GetString("EarlierThisMonth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EarlierThisWeek() As String
            Get
                Return ResourceManager.GetString("EarlierThisWeek", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EarlierThisYear() As String
            Get
                Return ResourceManager.GetString("EarlierThisYear", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EnterFolderName() As String
            Get
                Return ResourceManager.GetString("EnterFolderName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FileName() As String
            Get
                Return ResourceManager.GetString("FileName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FileNotFound() As String
            Get
                Return ResourceManager.GetString("FileNotFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FilesStoredOnThisComputer() As String
            Get
                Return ResourceManager.GetString("FilesStoredOnThisComputer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FileType() As String
            Get
                Return ResourceManager.GetString("FileType", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Folder() As String
            Get
                Return ResourceManager.GetString("Folder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Foward() As String
            Get
                Return ResourceManager.GetString("Foward", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Gigantic() As String
            Get
                Return ResourceManager.GetString("Gigantic", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Huge() As String
            Get
                Return ResourceManager.GetString("Huge", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Icons() As String
            Get
                Return ResourceManager.GetString("Icons", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Large() As String
            Get
                Return ResourceManager.GetString("Large", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LastMonth() As String
            Get
                Return ResourceManager.GetString("LastMonth", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LastWeek() As String
            Get
                Return ResourceManager.GetString("LastWeek", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LastYear() As String
            Get
                Return ResourceManager.GetString("LastYear", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property List() As String
            Get
                Return ResourceManager.GetString("List", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LocalDisk() As String
            Get
                Return ResourceManager.GetString("LocalDisk", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LookIn() As String
            Get
                Return ResourceManager.GetString("LookIn", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Medium() As String
            Get
                Return ResourceManager.GetString("Medium", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Modified() As String
            Get
                Return ResourceManager.GetString("Modified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ModifiedContext() As String
            Get
                Return ResourceManager.GetString("ModifiedContext", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Name() As String
            Get
                Return ResourceManager.GetString("Name", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NetworkShare() As String
            Get
                Return ResourceManager.GetString("NetworkShare", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NewFolder() As String
            Get
                Return ResourceManager.GetString("NewFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Open() As String
            Get
                Return ResourceManager.GetString("Open", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Other() As String
            Get
                Return ResourceManager.GetString("Other", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Overwrite() As String
            Get
                Return ResourceManager.GetString("Overwrite", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property OverwriteText() As String
            Get
                Return ResourceManager.GetString("OverwriteText", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Path() As String
            Get
                Return ResourceManager.GetString("Path", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Refresh() As String
            Get
                Return ResourceManager.GetString("Refresh", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Removable() As String
            Get
                Return ResourceManager.GetString("Removable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Remove() As String
            Get
                Return ResourceManager.GetString("Remove", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RemoveAll() As String
            Get
                Return ResourceManager.GetString("RemoveAll", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RemoveNS() As String
            Get
                Return ResourceManager.GetString("RemoveNS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Save() As String
            Get
                Return ResourceManager.GetString("Save", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SaveIn() As String
            Get
                Return ResourceManager.GetString("SaveIn", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SaveNS() As String
            Get
                Return ResourceManager.GetString("SaveNS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SelectAll() As String
            Get
                Return ResourceManager.GetString("SelectAll", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShowInGroups() As String
            Get
                Return ResourceManager.GetString("ShowInGroups", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Size() As String
            Get
                Return ResourceManager.GetString("Size", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Small() As String
            Get
                Return ResourceManager.GetString("Small", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SortBy() As String
            Get
                Return ResourceManager.GetString("SortBy", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Thumbnails() As String
            Get
                Return ResourceManager.GetString("Thumbnails", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tiles() As String
            Get
                Return ResourceManager.GetString("Tiles", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tiny() As String
            Get
                Return ResourceManager.GetString("Tiny", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Today() As String
            Get
                Return ResourceManager.GetString("Today", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TwoDaysAgo() As String
            Get
                Return ResourceManager.GetString("TwoDaysAgo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TwoMonthsAgo() As String
            Get
                Return ResourceManager.GetString("TwoMonthsAgo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TwoWeeksAgo() As String
            Get
                Return ResourceManager.GetString("TwoWeeksAgo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TwoYearsAgo() As String
            Get
                Return ResourceManager.GetString("TwoYearsAgo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Unspecified() As String
            Get
                Return ResourceManager.GetString("Unspecified", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpOne() As String
            Get
                Return ResourceManager.GetString("UpOne", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Verify() As String
            Get
                Return ResourceManager.GetString("Verify", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property View() As String
            Get
                Return ResourceManager.GetString("View", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property [Yesterday]() As String
            Get
                Return ResourceManager.GetString("Yesterday", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Zero() As String
            Get
                Return ResourceManager.GetString("Zero", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
