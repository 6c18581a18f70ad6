Imports System.Reflection

''' <summary>
''' A temporary folder tree, a Browser shown on a form over it, and ways to raise what a user does.
''' </summary>
Public Class TestTree
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ectest" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Public Form As Form
    Public Browser As ExplorerControls.Browser

    ''' <summary>
    ''' Root holds a.txt (10 bytes), b.log (20000 bytes), .hidden, picture.png (8x4) and the folders
    ''' sub\deep and other.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "sub", "deep"))
        Directory.CreateDirectory(Path.Combine(Root, "other"))
        File.WriteAllText(Path.Combine(Root, "a.txt"), New String("a"c, 10))
        File.WriteAllBytes(Path.Combine(Root, "b.log"), New Byte(19999) {})
        File.WriteAllText(Path.Combine(Root, ".hidden"), "h")
        Using picture As New Bitmap(8, 4)
            picture.Save(Path.Combine(Root, "picture.png"), Imaging.ImageFormat.Png)
        End Using
    End Sub

    Public Function Item(ByVal ParamArray names As String()) As String
        Return Path.Combine(Root, Path.Combine(names))
    End Function

    ''' <summary>
    ''' Shows a Browser on a form, in Details view, showing Root.
    ''' </summary>
    Public Function ShowBrowser() As ExplorerControls.Browser
        Form = New Form
        Form.Size = New Size(600, 400)
        Browser = New ExplorerControls.Browser
        Browser.Dock = DockStyle.Fill
        Browser.View = ExplorerControls.ExpListView.Details
        Form.Controls.Add(Browser)
        Form.Show()
        Application.DoEvents()
        Assert.True(Browser.SelectFolder(Root))
        Return Browser
    End Function

    Public Function Texts() As String()
        Dim result As New List(Of String)
        For Each listItem As ExplorerControls.ExpListItem In Browser.ExpListItems
            result.Add(listItem.Text)
        Next
        Return result.ToArray()
    End Function

    Public Function ListItem(ByVal name As String) As ExplorerControls.ExpListItem
        For Each found As ExplorerControls.ExpListItem In Browser.ExpListItems
            If found.Text = name Then Return found
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not IsNothing(Form) Then Form.Dispose()
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Calls a protected On... method, as the control does when the user acts.
    ''' </summary>
    Public Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        Dim info As MethodInfo = Nothing
        Dim type As Type = target.GetType()
        Do While IsNothing(info)
            info = type.GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, New Type() {e.GetType()}, Nothing)
            type = type.BaseType
        Loop
        info.Invoke(target, New Object() {e})
    End Sub

    ''' <summary>
    ''' Runs action once, from a timer on this thread, while a modal window is up; returns the
    ''' timer so the caller can dispose it.
    ''' </summary>
    Public Shared Function WhenModal(ByVal action As Action) As Timer
        Dim timer As New Timer
        timer.Interval = 300
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   action()
                               End Sub
        timer.Start()
        Return timer
    End Function
End Class
