Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports ExplorerControls
Imports Microsoft.Win32
Imports Strings = ExplorerControls.My.Resources.ControlStrings

''' <summary>
''' OpenFileDialog and SaveFileDialog shown as a program shows them, with timers doing what the
''' user does inside the dialog.
''' </summary>
Public Class FileDialogTests
    Implements IDisposable

    ''' <summary>
    ''' The dialogs keep their state under this key. It is deleted before and after each test, so a
    ''' folder or view saved by one test cannot show up in the next.
    ''' </summary>
    Private Const StateKey As String = "Software\ExplorerControls"
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets a fresh TestTree, which
    ''' Dispose removes.
    ''' </summary>
    Private ReadOnly tree As New TestTree
    ''' <summary>
    ''' Holds the first exception thrown by a dialog step or set by the timeout. Run rethrows it
    ''' after ShowDialog returns, so a failure inside the modal loop fails the test itself.
    ''' </summary>
    Private failure As Exception

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree(StateKey, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(StateKey, False)
        tree.Dispose()
    End Sub

    ''' <summary>
    ''' Shows box and runs the steps on its FileDialog, each from a timer started when the one
    ''' before ends, so a step runs only while the dialog is still up. What fails there is thrown
    ''' here; another timer cancels every modal window still up after 10 s, and fails.
    ''' </summary>
    Private Function Run(ByVal box As FileDialogBase, ByVal ParamArray steps As Action(Of FileDialog)()) As DialogResult
        Dim timers As New List(Of Timer)
        ' Interval 10000 ms is the 10 s limit. When a step fails, the catch below lowers it to 100
        ' ms, so the dialog is closed almost at once.
        Dim fallback As New Timer With {.Interval = 10000}
        AddHandler fallback.Tick, Sub()
                                      If IsNothing(failure) Then failure = New TimeoutException("Still up after 10 s")
                                      ' Goes through the open forms newest first and cancels every
                                      ' modal one, so a message box still up over the dialog
                                      ' closes too, not only the dialog.
                                      For Each open As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToArray()
                                          If open.Modal Then open.DialogResult = DialogResult.Cancel
                                      Next
                                  End Sub
        timers.Add(fallback)
        ' Declared before it is assigned so the lambda can call itself to schedule the next step.
        Dim [step] As Action(Of Integer) = Nothing
        ' Each step waits through WhenModal until a modal window is up, runs on the one open
        ' FileDialog, and only then schedules the next step. Every timer is kept in the list so it
        ' can be disposed.
        [step] = Sub(i) timers.Add(TestTree.WhenModal(Sub()
                                                          Try
                                                              steps(i)(Application.OpenForms.OfType(Of FileDialog)().Single())
                                                              If i + 1 < steps.Length Then [step](i + 1)
                                                          Catch ex As Exception
                                                              failure = ex
                                                              fallback.Interval = 100
                                                          End Try
                                                      End Sub))
        [step](0)
        fallback.Start()
        Try
            Dim result As DialogResult = box.ShowDialog()
            ' ExceptionDispatchInfo rethrows with the original stack trace, so a failed assertion
            ' points into the step where it happened.
            If Not IsNothing(failure) Then ExceptionDispatchInfo.Capture(failure).Throw()
            Return result
        Finally
            ' Disposing in Finally stops every timer even when ShowDialog throws, so none fires
            ' later into another test.
            timers.ForEach(Sub(t) t.Dispose())
        End Try
    End Function

    ''' <summary>
    ''' Types text into the name box and presses Enter.
    ''' </summary>
    Private Shared Sub Enter(ByVal dialog As FileDialog, ByVal text As String)
        ' Enter is raised through OnKeyDown, as a real key press would be, rather than by clicking
        ' OK.
        dialog.txtFileName.Text = text
        TestTree.Raise(dialog.txtFileName, "OnKeyDown", New KeyEventArgs(Keys.Enter))
    End Sub

    ''' <summary>
    ''' Runs act, giving answer to the message box it shows; returns that box's text, or Nothing
    ''' when none came up.
    ''' </summary>
    Private Shared Function Answering(ByVal answer As DialogResult, ByVal act As Action) As String
        Dim message As String = Nothing
        Using TestTree.WhenModal(Sub()
                                     ' The message box is taken to be the last open form, and its
                                     ' text is read from the non-public msgbox_text field. If that
                                     ' field is missing, the form is left alone and Nothing is
                                     ' returned.
                                     Dim box As Form = Application.OpenForms.Cast(Of Form)().Last()
                                     Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                     If IsNothing(field) Then Exit Sub
                                     message = CStr(field.GetValue(box))
                                     box.DialogResult = answer
                                 End Sub)
            ' act runs inside the Using, so the timer is live while act shows the box and is
            ' disposed as soon as act returns.
            act()
        End Using
        Return message
    End Function

    Private Function Home(ByVal dialog As FileDialog) As FileDialog
        ' Points the browser at the test root so that typed names resolve against it.
        Assert.True(dialog.browser.SelectFolder(tree.Root))
        Return dialog
    End Function

    Private Shared Function Texts(ByVal dialog As FileDialog) As String()
        ' Ordinal order compares code points, so the expected arrays do not depend on the current
        ' culture.
        Return dialog.browser.ExpListItems.Cast(Of ExpListItem)().Select(Function(i) i.Text).OrderBy(Function(t) t, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub OpensTypedNames()
        Dim one As New OpenFileDialog With {.SaveDialogState = False}
        ' Typed names match without regard to case: "A.txt" opens a.txt.
        Assert.Equal(DialogResult.OK, Run(one, Sub(d) Enter(Home(d), "A.txt")))
        Assert.Equal(tree.Item("a.txt"), one.FileName)

        Dim two As New OpenFileDialog With {.SaveDialogState = False, .Multiselect = True}
        ' With Multiselect on, "; " separates the names, which gives two FileNames.
        Assert.Equal(DialogResult.OK, Run(two, Sub(d) Enter(Home(d), "a.txt; b.log")))
        Assert.Equal({tree.Item("a.txt"), tree.Item("b.log")}, two.FileNames.OrderBy(Function(n) n, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub AMissingNameIsReportedAndTheDialogStays()
        Dim box As New OpenFileDialog With {.SaveDialogState = False}
        Dim message As String = Nothing
        Dim stays As Boolean
        ' In the first step the missing name brings up a message box, answered OK. The second step
        ' runs only while the dialog is still up; it records that and cancels, so the result is
        ' Cancel and FileName stays Nothing.
        Assert.Equal(DialogResult.Cancel, Run(box, Sub(d) message = Answering(DialogResult.OK, Sub() Enter(Home(d), "missing.txt")), _
                                                   Sub(d)
                                                       stays = True
                                                       d.btnCancel.PerformClick()
                                                   End Sub))
        Assert.Contains(Strings.FileNotFound, message)
        Assert.Contains("missing.txt", message)
        Assert.True(stays)
        Assert.Null(box.FileName)
    End Sub

    <Fact>
    Public Sub ATypedFolderNameKeepsTheDialogUp()
        For Each multiselect As Boolean In {False, True}
            Dim stays As Boolean = False
            Dim box As New OpenFileDialog With {.SaveDialogState = False, .Multiselect = multiselect}
            Assert.Equal(DialogResult.Cancel, Run(box, Sub(d)
                                                           ' Whether "sub" is typed alone or in a list, OK must
                                                           ' not close the dialog. The second step runs only if
                                                           ' the dialog is still shown.
                                                           Home(d).txtFileName.Text = If(multiselect, "a.txt; sub", "sub")
                                                           d.btnOK.PerformClick()
                                                       End Sub, _
                                                       Sub(d)
                                                           stays = True
                                                           d.btnCancel.PerformClick()
                                                       End Sub))
            Assert.True(stays)
        Next
    End Sub

    <Fact>
    Public Sub ATypedFolderPathOpensThatFolder()
        Dim folder As String = Nothing
        Dim listed As String() = Nothing
        Run(New OpenFileDialog With {.SaveDialogState = False}, Sub(d)
                                                                    ' A full folder path typed into the name box
                                                                    ' navigates there instead of returning a result, and
                                                                    ' the list then shows only deep.
                                                                    Enter(d, tree.Item("sub"))
                                                                    folder = d.browser.SelectedComboItem.CShItem.Path
                                                                    listed = Texts(d)
                                                                    d.btnCancel.PerformClick()
                                                                End Sub)
        Assert.Equal(tree.Item("sub"), folder)
        Assert.Equal({"deep"}, listed)
    End Sub

    <Fact>
    Public Sub TheFilterLimitsTheList()
        Dim text As String() = Nothing
        Dim all As String() = Nothing
        ' The Filter string alternates labels and patterns, so "Text|*.txt|All|*" gives two
        ' entries. Under Text the folders stay listed, and with hidden files off All leaves out
        ' .hidden.
        Dim box As New OpenFileDialog With {.SaveDialogState = False, .ShowHiddenFiles = False, .Filter = "Text|*.txt|All|*"}
        Run(box, Sub(d)
                     text = Texts(Home(d))
                     d.cbFilter.SelectedIndex = 1
                     all = Texts(d)
                     d.btnCancel.PerformClick()
                 End Sub)
        Assert.Equal({"a.txt", "other", "sub"}, text)
        Assert.Equal({"a.txt", "b.log", "other", "picture.png", "sub"}, all)

        ' Setting Filter a second time replaces the entries rather than adding to them: two, not
        ' three.
        Using dialog As New FileDialog
            dialog.Filter = "Text|*.txt"
            dialog.Filter = "Text|*.txt|All|*"
            Assert.Equal(2, dialog.cbFilter.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SaveAppendsTheFilterExtensionWhenAsked()
        For Each append As Boolean In {True, False}
            ' FilterIndex 1 picks "Text|*.txt" out of "All|*|Text|*.txt", so with Append on "new"
            ' becomes new.txt; with Append off it stays new.
            Dim box As New SaveFileDialog With {.SaveDialogState = False, .Filter = "All|*|Text|*.txt", .FilterIndex = 1, .Append = append}
            Assert.Equal(DialogResult.OK, Run(box, Sub(d) Enter(Home(d), "new")))
            Assert.Equal(tree.Item(If(append, "new.txt", "new")), box.FileName)
        Next
        ' A dot in a folder name ("home.user") must not count as an extension. Without Append
        ' being set, "draft" is expected to become draft.txt.
        Directory.CreateDirectory(tree.Item("home.user", "alpha"))
        Dim dotted As New SaveFileDialog With {.SaveDialogState = False, .Filter = "Text|*.txt|All|*"}
        Assert.Equal(DialogResult.OK, Run(dotted, Sub(d)
                                                      Assert.True(d.browser.SelectFolder(tree.Item("home.user", "alpha")))
                                                      Enter(d, "draft")
                                                  End Sub))
        Assert.Equal(tree.Item("home.user", "alpha", "draft.txt"), dotted.FileName)
    End Sub

    <Fact>
    Public Sub OverwritingAsksFirst()
        Dim box As New SaveFileDialog With {.SaveDialogState = False, .Filter = "Text|*.txt"}
        Dim question As String = Nothing
        Dim yes As String = Nothing
        ' The first Enter answers No, which keeps the dialog up; the second answers Yes and closes
        ' it. "a" gets .txt from the filter, so both questions name a.txt in full.
        Assert.Equal(DialogResult.OK, Run(box, Sub(d) question = Answering(DialogResult.No, Sub() Enter(Home(d), "a")), _
                                               Sub(d) yes = Answering(DialogResult.Yes, Sub() Enter(d, "a"))))
        Assert.Contains(Strings.OverwriteText, question)
        Assert.Contains(tree.Item("a.txt"), question)
        Assert.Equal(question, yes)
        Assert.Equal(tree.Item("a.txt"), box.FileName)
    End Sub

    <Fact>
    Public Sub TheStateComesBackOnTheNextShow()
        ' SaveDialogState is left at its default, so the folder and view set before Cancel are
        ' stored under StateKey and come back on the next OpenFileDialog.
        Run(New OpenFileDialog, Sub(d)
                                    Assert.True(d.browser.SelectFolder(tree.Item("sub")))
                                    d.browser.View = ExpListView.List
                                    d.btnCancel.PerformClick()
                                End Sub)
        Dim view As ExpListView
        Dim folder As String = Nothing
        Run(New OpenFileDialog, Sub(d)
                                    view = d.browser.View
                                    folder = d.browser.SelectedComboItem.CShItem.Path
                                    d.btnCancel.PerformClick()
                                End Sub)
        Assert.Equal(ExpListView.List, view)
        Assert.Equal(tree.Item("sub"), folder)
    End Sub

End Class
