' Turns a shell browser control into an Open or Save file dialog form. The Filter string is parsed
' into a DataTable that is bound to cbFilter, and each filter choice pushes its extension patterns
' to the browser. List selection and typed text fill txtFileName. The OK click resolves that text
' into m_fileName, m_fileNames and the selected items, and sets m_cancel when the dialog must stay
' open, which the Closing handler then honours once. Saved state combines the browser's own state
' with the form's screen position.
Imports System.ComponentModel
Imports ExplorerControls.ShellDll
Imports System.IO

Friend Class FileDialog

	''' <summary>
	''' dtFilter joins dsFilter and gets dcDisplay and dcValue only on the first non-empty SetFilter
	''' call, and is reused afterwards; cbFilter_SelectedIndexChanged reads the Value column by the
	''' combo's row index.
	''' </summary>
	Private dsFilter As New System.Data.DataSet
	Private dtFilter As New System.Data.DataTable
	Private dcDisplay As New System.Data.DataColumn("Display", System.Type.GetType("System.String"))
	Private dcValue As New System.Data.DataColumn("Value")

	''' <summary>
	''' Set whenever OK handling must keep the form open; FileDialog_Closing consumes it, so it
	''' vetoes exactly one close.
	''' </summary>
	Private m_cancel As Boolean = False
	Private m_filter As String = ""
	Private m_fileName As String
	Private m_fileNames() As String
	Private m_selectedItem As CShItem
	Private m_selectedItems() As CShItem
	Private m_saveState As Boolean = True

	''' <summary>
	''' Decides which mode-specific properties (FileNames, Append) may be touched and which captions
	''' SetStrings applies.
	''' </summary>
	Private m_type As DialogType = DialogType.Open
	''' <summary>
	''' Save mode only: when true, the selected filter's extension is added to a typed name that has
	''' no dot.
	''' </summary>
	Private m_append As Boolean = True

	Public Sub New()
		MyBase.New()

		InitializeComponent()
		browser.FileOpenOnActivate = False
		browser.AllowColumnReorder = True
	End Sub

#Region "   Public Properties"

#Region "       OpenFileDialog Properties and Methods"

#Region "           Def"
	''' <summary>
	''' Expected as Display|Value pairs, for example "Text|*.txt|All|*"; assigning reparses at once
	''' and rebinds the combo.
	''' </summary>
	Friend Property Filter() As String
		Get
			Return m_filter
		End Get
		Set(ByVal Value As String)
			m_filter = Value
			SetFilter()
		End Set
	End Property

	''' <summary>
	''' Values below -1 are ignored without error; -1 clears the combo selection.
	''' </summary>
	Friend Property SelectedFilterIndex() As Integer
		Get
			Return cbFilter.SelectedIndex
		End Get
		Set(ByVal Value As Integer)
			If Value < -1 Then
				Exit Property
			End If
			cbFilter.SelectedIndex = Value
		End Set
	End Property

	Friend Property FileName() As String
		Get
			Return m_fileName
		End Get
		Set(ByVal Value As String)
			m_fileName = Value
		End Set
	End Property
	''' <summary>
	''' Both accessors throw unless the dialog is in Open mode, so set Type before using them.
	''' </summary>
	Friend Property FileNames() As String()
		Get
			If m_type <> DialogType.Open Then
				Throw New ApplicationException("FileNames Property is only available for OpenFileDialog")
			End If
			Return m_fileNames
		End Get
		Set(ByVal Value() As String)
			If m_type <> DialogType.Open Then
				Throw New ApplicationException("FileNames Property is only available for OpenFileDialog")
			End If
			m_fileNames = Value
		End Set
	End Property
	Friend Property SelectedItem() As CShItem
		Get
			Return m_selectedItem
		End Get
		Set(ByVal Value As CShItem)
			m_selectedItem = Value
		End Set
	End Property

	Friend Property SelectedItems() As CShItem()
		Get
			Return m_selectedItems
		End Get
		Set(ByVal Value As CShItem())
			m_selectedItems = Value
		End Set
	End Property
	Friend Property StartUpDirectory() As ExpTree.StartDir
		Get
			Return browser.StartUpDirectory
		End Get
		Set(ByVal Value As ExpTree.StartDir)
			browser.StartUpDirectory = Value
		End Set
	End Property

	Friend Property RootDirectory() As ExpTree.StartDir
		Get
			Return browser.RootDirectory
		End Get
		Set(ByVal Value As ExpTree.StartDir)
			browser.RootDirectory = Value
		End Set
	End Property

#End Region

	Friend Property SaveDialogState() As Boolean
		Get
			Return m_saveState
		End Get
		Set(ByVal Value As Boolean)
			m_saveState = Value
		End Set
	End Property

#Region "           Friend"

	''' <summary>
	''' Setting the mode relabels the form and its controls immediately through SetStrings.
	''' </summary>
	Friend Property Type() As DialogType
		Get
			Return m_type
		End Get
		Set(ByVal Value As DialogType)
			m_type = Value
			SetStrings()
		End Set
	End Property

	''' <summary>
	''' Showing hidden files always enables Recent; when hiding them, Recent is disabled if the
	''' Recent folder or any ancestor up to the root is hidden. The loop ends when
	''' DirectoryInfo.Parent returns Nothing at the root.
	''' </summary>
	Friend Property ShowHiddenFiles() As Boolean
		Get
			Return browser.ShowHiddenFiles
		End Get
		Set(ByVal Value As Boolean)
			browser.ShowHiddenFiles = Value

			If Value Then btnRecent.Enabled = True : Return

			Dim recentShown As Boolean = True
			Dim dir As New DirectoryInfo(CShItem.GetCShItem(CSIDL.RECENT).Path)

			Do Until dir Is Nothing
				If CShItem.GetCShItem(dir.FullName).IsHidden Then
					recentShown = False
					Exit Do
				End If
				dir = dir.Parent
			Loop

			If recentShown = False Then
				btnRecent.Enabled = False
			Else
				btnRecent.Enabled = True
			End If
		End Set
	End Property
#End Region

#End Region

#Region "       SaveFileDialog Properties"

	''' <summary>
	''' Throws unless the dialog is in Save mode.
	''' </summary>
	Friend Property Append() As Boolean
		Get
			If m_type <> DialogType.Save Then
				Throw New ApplicationException("Append Property is only available for SaveFileDialog")
			End If
			Return m_append
		End Get
		Set(ByVal Value As Boolean)
			If m_type <> DialogType.Save Then
				Throw New ApplicationException("Append Property is only available for SaveFileDialog")
			End If
			m_append = Value
		End Set
	End Property

#End Region

	<Description("List View Multiselect."), Category("Options")> Friend Property Multiselect() As Boolean
		Get
			Return browser.Multiselect
		End Get
		Set(ByVal Value As Boolean)
			browser.Multiselect = Value
		End Set
	End Property

#End Region

#Region "   Public Methods"

#Region "       Save State"

	Friend Sub SaveState(ByVal xmlFile As String)
		' Writes the same DataSet the parameterless overload builds, so LoadState(xmlFile) can
		' read the Location table back.
		Dim DS As DataSet = SaveState()
		DS.WriteXml(xmlFile)
	End Sub

	''' <summary>
	''' Adds a one-row "Location" table (X, Y) to the browser's DataSet; each LoadState overload
	''' reads Rows(0) of it.
	''' </summary>
	Friend Function SaveState() As DataSet

		Dim DS As DataSet = browser.SaveState()

		Dim locationTable As New DataTable("Location")
		Dim x As New DataColumn("X")
		Dim y As New DataColumn("Y")
		DS.Tables.Add(locationTable)
		locationTable.Columns.Add(x)
		locationTable.Columns.Add(y)
		Dim DR As DataRow = locationTable.NewRow
		DR(0) = Left
		DR(1) = Top
		locationTable.Rows.Add(DR)

		Return DS

	End Function

	''' <summary>
	''' The form position goes under value names X and Y beside whatever the browser writes to the
	''' same key.
	''' </summary>
	Friend Sub SaveState(ByVal regKey As Microsoft.Win32.RegistryKey)
		browser.SaveState(regKey)
		regKey.SetValue("X", Left)
		regKey.SetValue("Y", Top)
	End Sub

#End Region

#Region "       Load State"

	Friend Overridable Sub LoadState(ByVal xmlFile As String)
		Dim browserSize As Size = browser.LoadState(xmlFile)
		' Form size is the browser size plus fixed margins for the surrounding controls: a 500x300
		' browser gives a 620x408 form.
		Width = browserSize.Width + 120
		Height = browserSize.Height + 108
		Dim DS As New DataSet
		' The file is read a second time for the position and must contain the Location table
		' SaveState wrote, or the Tables lookup returns Nothing.
		DS.ReadXml(xmlFile)
		Location = New Point(CType(DS.Tables("Location").Rows(0).Item("X"), Integer), CType(DS.Tables("Location").Rows(0).Item("Y"), Integer))
	End Sub

	Friend Overridable Sub LoadState(ByVal savedState As DataSet)
		LoadState(savedState, False)
	End Sub

	''' <summary>
	''' throwOnError only reaches the browser; the Location table is read either way.
	''' </summary>
	Friend Overridable Sub LoadState(ByVal savedState As DataSet, ByVal throwOnError As Boolean)
		Dim browserSize As Size = browser.LoadState(savedState, throwOnError)
		Width = browserSize.Width + 120
		Height = browserSize.Height + 108
		Location = New Point(CType(savedState.Tables("Location").Rows(0).Item("X"), Integer), CType(savedState.Tables("Location").Rows(0).Item("Y"), Integer))
	End Sub

	Friend Overridable Sub LoadState(ByVal savedState As Microsoft.Win32.RegistryKey)
		LoadState(savedState, False)
	End Sub

	Friend Overridable Sub LoadState(ByVal savedState As Microsoft.Win32.RegistryKey, ByVal throwOnError As Boolean)
		Dim browserSize As Size = browser.LoadState(savedState, throwOnError)
		Width = browserSize.Width + 120
		Height = browserSize.Height + 108

		' Missing X or Y values default to 0, putting the form at the screen's top-left edge.
		Location = New Point(CType(savedState.GetValue("X", 0), Integer), CType(savedState.GetValue("Y", 0), Integer))
	End Sub


#End Region

#End Region

#Region "   Private Methods"

	''' <summary>
	''' An empty filter leaves the existing rows and binding untouched.
	''' </summary>
	Private Sub SetFilter()
		If m_filter = "" Then Exit Sub

		If dsFilter.Tables.Count = 0 Then
			dsFilter.Tables.Add(dtFilter)
			dtFilter.Columns.AddRange(New System.Data.DataColumn() {dcDisplay, dcValue})
		End If
		dtFilter.Rows.Clear()

		' Pieces are consumed two at a time. "A|x|B" adds row A→x, then at i=2 the lone "B" has no
		' value and the method throws, leaving A bound only in the table.
		Dim filters() As String = m_filter.Split("|"c)

		Dim i As Integer = 0

		Do Until filters.Length = i
			If filters.Length = i + 1 Then
				Throw New ApplicationException("Invalid Parameter for Filter.")
			End If
			Dim DR As DataRow = dsFilter.Tables(0).NewRow
			DR(0) = filters(i)
			i += 1
			DR(1) = filters(i)
			dsFilter.Tables(0).Rows.Add(DR)
			i += 1
		Loop

		' The member names are set before DataSource; selecting index 0 raises
		' SelectedIndexChanged, which hands the first filter to the browser.
		cbFilter.DisplayMember = "Display"
		cbFilter.ValueMember = "Value"
		cbFilter.DataSource = dsFilter.Tables(0)
		If cbFilter.Items.Count > 0 Then cbFilter.SelectedIndex = 0

	End Sub

	''' <summary>
	''' Only the Open and Save modes change the captions; the labels after the Select are shared by
	''' both.
	''' </summary>
	Private Sub SetStrings()
		Select Case m_type
			Case DialogType.Open
				lblSaveIn.Text = My.Resources.ControlStrings.LookIn
				btnOK.Text = My.Resources.ControlStrings.Open
				Text = My.Resources.ControlStrings.Open
			Case DialogType.Save
				lblSaveIn.Text = My.Resources.ControlStrings.SaveIn
				btnOK.Text = My.Resources.ControlStrings.Save
				Text = My.Resources.ControlStrings.SaveNS
		End Select

		lblFileType.Text = My.Resources.ControlStrings.FileType
		lblFileName.Text = My.Resources.ControlStrings.FileName
		btnCancel.Text = My.Resources.ControlStrings.Cancel

	End Sub

#End Region

#Region "   Event Handlers"

#Region "       Misc"

	''' <summary>
	''' Shortcut buttons take the shell's display names for those special folders.
	''' </summary>
	Private Sub FileDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		btnDesktop.Text = CShItem.GetDeskTop.DisplayName
		btnMyComp.Text = CShItem.GetCShItem(CSIDL.DRIVES).DisplayName
		btnMyDocs.Text = CShItem.GetCShItem(CSIDL.MYDOCUMENTS).DisplayName
		btnMyNetwork.Text = CShItem.GetCShItem(CSIDL.NETWORK).DisplayName
		btnRecent.Text = CShItem.GetCShItem(CSIDL.RECENT).DisplayName

		SetStrings()
	End Sub

	''' <summary>
	''' Vetoing here is what keeps the dialog open after btnOK_Click rejects or redirects the input.
	''' </summary>
	Private Sub FileDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		If m_cancel Then
			e.Cancel = True
			m_cancel = False
		End If
	End Sub

#End Region

#Region "       Shortcut Buttons"

	Private Sub btnDesktop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDesktop.Click
		browser.SelectFolder(ExpTree.StartDir.Desktop)
	End Sub

	Private Sub btnRecent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRecent.Click
		browser.SelectFolder(ExpTree.StartDir.Recent)
	End Sub

	Private Sub btnMyDocs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMyDocs.Click
		browser.SelectFolder(ExpTree.StartDir.MyDocuments)
	End Sub

	Private Sub btnMyComp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMyComp.Click
		browser.SelectFolder(ExpTree.StartDir.MyComputer)
	End Sub

	Private Sub btnMyNetwork_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMyNetwork.Click
		browser.SelectFolder(ExpTree.StartDir.My_Network_Places)
	End Sub

#End Region

#Region "       Browser Misc"

	''' <summary>
	''' Single-select: a file fills the text box and m_selectedItem; a folder in Save mode relabels
	''' OK as Open, because btnOK_Click navigates into a single selected folder.
	''' </summary>
	Private Sub browser_SelectedListIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles browser.SelectedListIndexChanged
		If browser.SelectedListItems.Count < 1 Then Exit Sub

		If Not browser.Multiselect Then
			btnOK.Enabled = True

			Dim selected As CShItem = browser.SelectedListItems.Item(0).CShItem

			If Not selected.IsFolder Then
				If m_type = DialogType.Save Then btnOK.Text = My.Resources.ControlStrings.Save
				txtFileName.Text = browser.SelectedListItems.Item(0).Text
				m_selectedItem = selected
			Else
				If m_type = DialogType.Open Then
					txtFileName.Text = ""
				ElseIf m_type = DialogType.Save Then
					btnOK.Text = My.Resources.ControlStrings.Open
				End If
			End If
		Else
			' Multi-select: one selected folder only enables OK for navigation. Any folder among
			' several clears the state and disables OK. Otherwise the names are joined, e.g. a.txt
			' and b.txt give "a.txt; b.txt".
			txtFileName.Text = ""
			m_selectedItems = Nothing

			If browser.SelectedListItems.Count = 1 Then
				If browser.SelectedListItems.Item(0).CShItem.IsFolder Then
					btnOK.Enabled = True
					Exit Sub
				End If
			End If

			ReDim m_selectedItems(browser.SelectedListItems.Count - 1)
			Dim i As Integer
			For i = 0 To browser.SelectedListItems.Count - 1
				Dim shItem As CShItem = browser.SelectedListItems.Item(i).CShItem
				If shItem.IsFolder Then
					txtFileName.Text = ""
					m_selectedItems = Nothing
					btnOK.Enabled = False
					Exit Sub
				Else
					m_selectedItems(i) = shItem
					txtFileName.Text &= shItem.DisplayName & "; "
				End If
			Next
			' Removes the trailing "; " left by the loop.
			txtFileName.Text = txtFileName.Text.Remove(txtFileName.Text.Length - 2, 2)
		End If


	End Sub

	Private Sub cbFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbFilter.SelectedIndexChanged
		If cbFilter.SelectedIndex = -1 Then Exit Sub

		' "*" becomes a single empty pattern. Any other value is split on commas, so "*.jpg,*.png"
		' gives two patterns.
		If CStr(dsFilter.Tables(0).Rows(cbFilter.SelectedIndex).Item(1)) = "*" Then
			browser.Filter = New String() {""}
		Else
			browser.Filter = CType(dsFilter.Tables(0).Rows(cbFilter.SelectedIndex).Item(1), String).Split(","c)
		End If

		' Refreshes only once the browser's folder combo has a selection.
		If Not IsNothing(browser.expCB.SelectedItem) Then browser.RefreshBrowser()
	End Sub

	Private Sub browser_SelectedFolderChanged(ByVal sender As Object, ByVal e As EventArgs) Handles browser.SelectedFolderChanged
		' OK stays disabled for links, for virtual shell folders whose path starts with "::", and
		' for an empty name.
		If browser.SelectedComboItem.CShItem.IsLink Or _
			browser.SelectedComboItem.CShItem.Path.StartsWith("::") Or _
			txtFileName.Text.Length < 1 Then
			btnOK.Enabled = False
		Else
			btnOK.Enabled = True
		End If
	End Sub

#End Region

#Region "       Text Box and OK"

	Private Sub txtFileName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFileName.TextChanged
		' Same rule as browser_SelectedFolderChanged, re-checked as the user types.
		If browser.SelectedComboItem.CShItem.IsLink Or _
			browser.SelectedComboItem.CShItem.Path.StartsWith("::") Or _
			txtFileName.Text.Length < 1 Then
			btnOK.Enabled = False
		Else
			btnOK.Enabled = True
		End If
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		' A single selected folder means navigate into it, not confirm, so the close is vetoed.
		If browser.SelectedListItems.Count = 1 Then
			If browser.SelectedListItems.Item(0).CShItem.IsFolder Then
				browser.SelectFolder(browser.SelectedListItems.Item(0).CShItem)
				m_cancel = True : Exit Sub
			End If
		End If

		If m_type = DialogType.Open Then
			If browser.Multiselect Then
				' Each ";" piece is trimmed and matched exactly against list item text. A folder
				' or an unmatched name vetoes the close; m_selectedItem ends on the last match.
				Dim s() As String = txtFileName.Text.Split(";"c)
				ReDim m_fileNames(s.Length - 1)

				For i As Integer = 0 To s.Length - 1
					Dim found As Boolean = False
					For Each lvi As ExpListItem In browser.expLV.Items
						If lvi.Text = s(i).Trim Then
							If lvi.CShItem.IsFolder Then
								txtFileName.Text = ""
								m_cancel = True : Exit Sub
							Else
								m_selectedItem = lvi.CShItem
								' Paths containing '/' go through ExpList.DecodeURL before being
								' returned.
								If lvi.CShItem.Path.IndexOf("/"c) > -1 Then
									m_fileNames(i) = ExpList.DecodeURL(lvi.CShItem.Path)
								Else
									m_fileNames(i) = lvi.CShItem.Path
								End If

							End If
							found = True : Exit For
						End If
					Next

					If found = False Then
						MessageBox.Show(txtFileName.Text & vbCrLf & My.Resources.ControlStrings.FileNotFound & vbCrLf & My.Resources.ControlStrings.Verify, My.Resources.ControlStrings.Open, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						m_cancel = True : Exit Sub
					End If
				Next
			Else

				' Single-select match is case-insensitive, unlike the multi-select loop above.
				Dim found As Boolean = False
				For Each lvi As ExpListItem In browser.ExpListItems
					If lvi.Text.ToLower = txtFileName.Text.ToLower.Trim Then
						Dim shItem As CShItem = lvi.CShItem
						found = True

						If shItem.IsFolder Then
							txtFileName.Text = ""
							m_cancel = True : Exit Sub
						Else
							m_selectedItem = shItem
							If shItem.Path.IndexOf("/"c) > -1 Then
								m_fileName = ExpList.DecodeURL(shItem.Path)
							Else
								m_fileName = shItem.Path
							End If
						End If
						Exit For
					End If
				Next
				If Not found Then
					MessageBox.Show(txtFileName.Text & vbCrLf & My.Resources.ControlStrings.FileNotFound & vbCrLf & My.Resources.ControlStrings.Verify, My.Resources.ControlStrings.Open, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					m_cancel = True : Exit Sub
				End If
			End If
		ElseIf m_type = DialogType.Save Then
			' Kept so a declined overwrite can restore the previous name.
			Dim oldFileName As String = m_fileName

			' Paths containing '/' join with '/'. A 3-character backslash path such as a drive
			' root already ends in a separator, so none is added. Paths with neither separator are
			' rejected.
			If browser.SelectedComboItem.CShItem.Path.LastIndexOf("/"c) > -1 Then
				m_fileName = browser.expCB.SelectedItem.CShItem.Path & "/" & txtFileName.Text
			ElseIf browser.SelectedComboItem.CShItem.Path.LastIndexOf("\"c) > -1 Then
				If browser.SelectedComboItem.CShItem.Path.Length = 3 Then
					m_fileName = browser.expCB.SelectedItem.CShItem.Path & txtFileName.Text.Trim
				Else
					m_fileName = browser.expCB.SelectedItem.CShItem.Path & "\"c & txtFileName.Text.Trim
				End If
			Else
				txtFileName.Text = ""
				m_cancel = True : Exit Sub
			End If

			If m_append Then
				'Add the extension unless it was specifically typed in
				If txtFileName.Text.LastIndexOf("."c) = -1 And Not IsNothing(cbFilter.SelectedValue) Then
					Dim extension As String = cbFilter.SelectedValue.ToString
					extension = extension.Substring(extension.LastIndexOf("."c) + 1).Trim
					If extension <> "*" Then m_fileName &= "." & extension
				End If
			End If

			m_fileName = ExpList.DecodeURL(m_fileName)

			' Only items in the current list view are compared, case-insensitively; answering No
			' restores the old name and vetoes the close.
			For Each ei As ExpListItem In browser.expLV.Items
				If ExpList.DecodeURL(ei.CShItem.Path.ToLower) = m_fileName.ToLower Then
					If MessageBox.Show(Me, My.Resources.ControlStrings.OverwriteText & vbCrLf & m_fileName, My.Resources.ControlStrings.Overwrite & "?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
						m_fileName = oldFileName
						m_cancel = True : Exit Sub
					End If
				End If
			Next

		End If
	End Sub

	Private Sub txtFileName_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFileName.KeyUp
		' Any key release clears list selection, so a folder left selected cannot turn the next OK
		' into navigation.
		For Each item As System.Windows.Forms.ListViewItem In browser.expLV.SelectedItems
			item.Selected = False
		Next
	End Sub

	Private Sub txtFileName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtFileName.KeyDown
		' Only Enter is handled. Text with no slash is treated as names to confirm, and text with
		' any slash as a folder to navigate to.
		If e.KeyCode <> Keys.Enter Then Exit Sub

		If m_type = DialogType.Open Then
			If txtFileName.Text.IndexOf("\") < 0 And txtFileName.Text.IndexOf("/") < 0 Then
				' Every name must match an item case-insensitively. Matches are selected before OK
				' is clicked, and the first missing name stops the process with a message.
				Dim names() As String = txtFileName.Text.Split(";"c)
				For i As Integer = 0 To names.Length - 1
					names(i) = names(i).Trim.ToLower
					Dim found As Boolean = False
					For Each lvi As ExpListItem In browser.ExpListItems
						If lvi.Text.ToLower = names(i) Then
							lvi.Selected = True
							found = True
						End If
					Next
					If Not found Then
						MessageBox.Show(Me, My.Resources.ControlStrings.FileNotFound & vbCrLf & names(i), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Exit Sub
					End If
				Next
				btnOK.PerformClick()
			Else
				browser.SelectFolder(txtFileName.Text)
				txtFileName.Text = ""
			End If

		ElseIf m_type = DialogType.Save Then
			If txtFileName.Text.IndexOf("\") < 0 And txtFileName.Text.IndexOf("/") < 0 Then
				' In Save mode the typed name goes straight to btnOK_Click, which builds the full
				' path from the current folder.
				btnOK.PerformClick()
			Else
				browser.SelectFolder(txtFileName.Text)
				txtFileName.Text = ""
			End If
		End If
	End Sub

	Private Sub browser_FileActivate(ByVal sender As Object, ByVal e As ExpList.ExpListItemEventArgs) Handles browser.FileActivate
		' Activating a file in the list behaves exactly like pressing OK.
		btnOK.PerformClick()
	End Sub

#End Region

#End Region

End Class
