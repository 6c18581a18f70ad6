''' <summary>
''' The library's example: a Browser filling the form, and Open... and Save... that show the
''' library's dialogs and put the chosen path into the title.
''' </summary>
Public Class MainForm
    Inherits Form

    Private WithEvents mnuOpen As New ToolStripMenuItem("Open...")
    Private WithEvents mnuSave As New ToolStripMenuItem("Save...")

    Public Sub New()
        Text = "ExplorerControls"
        Size = New Drawing.Size(700, 500)
        Dim browser As New Browser
        browser.Dock = DockStyle.Fill
        browser.View = ExpListView.Details
        Dim menu As New MenuStrip
        menu.Items.AddRange(New ToolStripItem() {mnuOpen, mnuSave})
        Controls.Add(browser)
        Controls.Add(menu)
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOpen.Click
        Dim dialog As New ExplorerControls.OpenFileDialog
        dialog.Filter = "All files|*|Text files|*.txt"
        If dialog.ShowDialog(Me) = DialogResult.OK Then Text = dialog.FileName
    End Sub

    Private Sub mnuSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSave.Click
        Dim dialog As New ExplorerControls.SaveFileDialog
        dialog.Filter = "Text files|*.txt|All files|*"
        If dialog.ShowDialog(Me) = DialogResult.OK Then Text = dialog.FileName
    End Sub

    Public Shared Sub Main()
        Application.Run(New MainForm)
    End Sub
End Class
