Partial Class FileDialog
	Inherits System.Windows.Forms.Form

	Friend WithEvents browser As Browser
	Friend WithEvents pnlLeft As System.Windows.Forms.Panel
	Friend WithEvents pnlMain As System.Windows.Forms.Panel
	Friend WithEvents pnlButtons As System.Windows.Forms.Panel
	Friend WithEvents pnlBottom As System.Windows.Forms.Panel
	Friend WithEvents txtFileName As System.Windows.Forms.TextBox
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents cbFilter As System.Windows.Forms.ComboBox
	Friend WithEvents btnDesktop As ExplorerControls.FlatButton
	Friend WithEvents btnMyNetwork As ExplorerControls.FlatButton
	Friend WithEvents btnRecent As ExplorerControls.FlatButton
	Friend WithEvents lblSaveIn As System.Windows.Forms.Label
	Friend WithEvents btnMyComp As ExplorerControls.FlatButton
	Friend WithEvents btnMyDocs As ExplorerControls.FlatButton
	Friend WithEvents pnlRight As System.Windows.Forms.Panel
	Friend WithEvents pnlTop As System.Windows.Forms.Panel
	Friend WithEvents lblFileType As System.Windows.Forms.Label
	Friend WithEvents lblFileName As System.Windows.Forms.Label
	Friend WithEvents ButtonImages As System.Windows.Forms.ImageList

	Private components As System.ComponentModel.IContainer

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileDialog))
		Me.pnlLeft = New System.Windows.Forms.Panel
		Me.lblSaveIn = New System.Windows.Forms.Label
		Me.pnlButtons = New System.Windows.Forms.Panel
		Me.pnlMain = New System.Windows.Forms.Panel
		Me.pnlBottom = New System.Windows.Forms.Panel
		Me.lblFileType = New System.Windows.Forms.Label
		Me.lblFileName = New System.Windows.Forms.Label
		Me.cbFilter = New System.Windows.Forms.ComboBox
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnOK = New System.Windows.Forms.Button
		Me.txtFileName = New System.Windows.Forms.TextBox
		Me.pnlRight = New System.Windows.Forms.Panel
		Me.pnlTop = New System.Windows.Forms.Panel
		Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
		Me.browser = New ExplorerControls.Browser
		Me.btnRecent = New ExplorerControls.FlatButton
		Me.btnMyNetwork = New ExplorerControls.FlatButton
		Me.btnMyComp = New ExplorerControls.FlatButton
		Me.btnMyDocs = New ExplorerControls.FlatButton
		Me.btnDesktop = New ExplorerControls.FlatButton
		Me.pnlLeft.SuspendLayout()
		Me.pnlButtons.SuspendLayout()
		Me.pnlMain.SuspendLayout()
		Me.pnlBottom.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlLeft
		'
		Me.pnlLeft.CausesValidation = False
		Me.pnlLeft.Controls.Add(Me.lblSaveIn)
		Me.pnlLeft.Controls.Add(Me.pnlButtons)
		Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
		Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
		Me.pnlLeft.Name = "pnlLeft"
		Me.pnlLeft.Size = New System.Drawing.Size(104, 387)
		Me.pnlLeft.TabIndex = 1
		'
		'lblSaveIn
		'
		Me.lblSaveIn.CausesValidation = False
		Me.lblSaveIn.Location = New System.Drawing.Point(0, 2)
		Me.lblSaveIn.Name = "lblSaveIn"
		Me.lblSaveIn.Size = New System.Drawing.Size(96, 23)
		Me.lblSaveIn.TabIndex = 1
		Me.lblSaveIn.Text = "Save in:"
		Me.lblSaveIn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'pnlButtons
		'
		Me.pnlButtons.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
						Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlButtons.BackColor = System.Drawing.SystemColors.Control
		Me.pnlButtons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlButtons.CausesValidation = False
		Me.pnlButtons.Controls.Add(Me.btnRecent)
		Me.pnlButtons.Controls.Add(Me.btnMyNetwork)
		Me.pnlButtons.Controls.Add(Me.btnMyComp)
		Me.pnlButtons.Controls.Add(Me.btnMyDocs)
		Me.pnlButtons.Controls.Add(Me.btnDesktop)
		Me.pnlButtons.ForeColor = System.Drawing.SystemColors.ControlText
		Me.pnlButtons.Location = New System.Drawing.Point(9, 27)
		Me.pnlButtons.Name = "pnlButtons"
		Me.pnlButtons.Size = New System.Drawing.Size(86, 352)
		Me.pnlButtons.TabIndex = 0
		Me.pnlButtons.TabStop = True
		'
		'pnlMain
		'
		Me.pnlMain.CausesValidation = False
		Me.pnlMain.Controls.Add(Me.browser)
		Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlMain.Location = New System.Drawing.Point(104, 2)
		Me.pnlMain.Name = "pnlMain"
		Me.pnlMain.Size = New System.Drawing.Size(472, 313)
		Me.pnlMain.TabIndex = 2
		'
		'pnlBottom
		'
		Me.pnlBottom.CausesValidation = False
		Me.pnlBottom.Controls.Add(Me.lblFileType)
		Me.pnlBottom.Controls.Add(Me.lblFileName)
		Me.pnlBottom.Controls.Add(Me.cbFilter)
		Me.pnlBottom.Controls.Add(Me.btnCancel)
		Me.pnlBottom.Controls.Add(Me.btnOK)
		Me.pnlBottom.Controls.Add(Me.txtFileName)
		Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlBottom.Location = New System.Drawing.Point(104, 315)
		Me.pnlBottom.Name = "pnlBottom"
		Me.pnlBottom.Size = New System.Drawing.Size(480, 72)
		Me.pnlBottom.TabIndex = 0
		'
		'lblFileType
		'
		Me.lblFileType.CausesValidation = False
		Me.lblFileType.Location = New System.Drawing.Point(8, 40)
		Me.lblFileType.Name = "lblFileType"
		Me.lblFileType.Size = New System.Drawing.Size(64, 23)
		Me.lblFileType.TabIndex = 5
		Me.lblFileType.Text = "File Type:"
		Me.lblFileType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblFileName
		'
		Me.lblFileName.CausesValidation = False
		Me.lblFileName.Location = New System.Drawing.Point(8, 8)
		Me.lblFileName.Name = "lblFileName"
		Me.lblFileName.Size = New System.Drawing.Size(64, 23)
		Me.lblFileName.TabIndex = 4
		Me.lblFileName.Text = "File Name:"
		Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'cbFilter
		'
		Me.cbFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cbFilter.CausesValidation = False
		Me.cbFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbFilter.Location = New System.Drawing.Point(80, 40)
		Me.cbFilter.Name = "cbFilter"
		Me.cbFilter.Size = New System.Drawing.Size(292, 21)
		Me.cbFilter.TabIndex = 1
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.CausesValidation = False
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnCancel.Location = New System.Drawing.Point(388, 40)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(80, 20)
		Me.btnCancel.TabIndex = 3
		Me.btnCancel.Text = "&Cancel"
		'
		'btnOK
		'
		Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.btnOK.Location = New System.Drawing.Point(388, 8)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(80, 20)
		Me.btnOK.TabIndex = 2
		Me.btnOK.Text = "&Save"
		'
		'txtFileName
		'
		Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtFileName.Location = New System.Drawing.Point(80, 8)
		Me.txtFileName.Name = "txtFileName"
		Me.txtFileName.Size = New System.Drawing.Size(292, 20)
		Me.txtFileName.TabIndex = 0
		'
		'pnlRight
		'
		Me.pnlRight.CausesValidation = False
		Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Right
		Me.pnlRight.Location = New System.Drawing.Point(576, 2)
		Me.pnlRight.Name = "pnlRight"
		Me.pnlRight.Size = New System.Drawing.Size(8, 313)
		Me.pnlRight.TabIndex = 3
		'
		'pnlTop
		'
		Me.pnlTop.CausesValidation = False
		Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlTop.Location = New System.Drawing.Point(104, 0)
		Me.pnlTop.Name = "pnlTop"
		Me.pnlTop.Size = New System.Drawing.Size(480, 2)
		Me.pnlTop.TabIndex = 4
		'
		'ButtonImages
		'
		Me.ButtonImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
		Me.ButtonImages.ImageSize = New System.Drawing.Size(16, 16)
		Me.ButtonImages.TransparentColor = System.Drawing.Color.Transparent
		'
		'browser
		'
		Me.browser.CausesValidation = False
		Me.browser.Dock = System.Windows.Forms.DockStyle.Fill
		Me.browser.Location = New System.Drawing.Point(0, 0)
		Me.browser.Multiselect = False
		Me.browser.Name = "browser"
		Me.browser.Size = New System.Drawing.Size(472, 313)
		Me.browser.TabIndex = 0
		Me.browser.TileSize = New System.Drawing.Size(200, 80)
		Me.browser.View = ExplorerControls.ExpListView.Details
		'
		'btnRecent
		'
		Me.btnRecent.CausesValidation = False
		Me.btnRecent.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnRecent.Image = CType(resources.GetObject("btnRecent.Image"), System.Drawing.Image)
		Me.btnRecent.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.btnRecent.Location = New System.Drawing.Point(0, 0)
		Me.btnRecent.Name = "btnRecent"
		Me.btnRecent.Size = New System.Drawing.Size(84, 70)
		Me.btnRecent.TabIndex = 0
		Me.btnRecent.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		'
		'btnMyNetwork
		'
		Me.btnMyNetwork.CausesValidation = False
		Me.btnMyNetwork.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnMyNetwork.Image = CType(resources.GetObject("btnMyNetwork.Image"), System.Drawing.Image)
		Me.btnMyNetwork.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.btnMyNetwork.Location = New System.Drawing.Point(0, 280)
		Me.btnMyNetwork.Name = "btnMyNetwork"
		Me.btnMyNetwork.Size = New System.Drawing.Size(84, 70)
		Me.btnMyNetwork.TabIndex = 4
		Me.btnMyNetwork.TabStop = False
		Me.btnMyNetwork.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		'
		'btnMyComp
		'
		Me.btnMyComp.CausesValidation = False
		Me.btnMyComp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnMyComp.Image = CType(resources.GetObject("btnMyComp.Image"), System.Drawing.Image)
		Me.btnMyComp.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.btnMyComp.Location = New System.Drawing.Point(0, 210)
		Me.btnMyComp.Name = "btnMyComp"
		Me.btnMyComp.Size = New System.Drawing.Size(84, 70)
		Me.btnMyComp.TabIndex = 3
		Me.btnMyComp.TabStop = False
		Me.btnMyComp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		'
		'btnMyDocs
		'
		Me.btnMyDocs.CausesValidation = False
		Me.btnMyDocs.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnMyDocs.Image = CType(resources.GetObject("btnMyDocs.Image"), System.Drawing.Image)
		Me.btnMyDocs.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.btnMyDocs.Location = New System.Drawing.Point(0, 140)
		Me.btnMyDocs.Name = "btnMyDocs"
		Me.btnMyDocs.Size = New System.Drawing.Size(84, 70)
		Me.btnMyDocs.TabIndex = 2
		Me.btnMyDocs.TabStop = False
		Me.btnMyDocs.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		'
		'btnDesktop
		'
		Me.btnDesktop.CausesValidation = False
		Me.btnDesktop.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnDesktop.Image = CType(resources.GetObject("btnDesktop.Image"), System.Drawing.Image)
		Me.btnDesktop.ImageAlign = System.Drawing.ContentAlignment.TopCenter
		Me.btnDesktop.Location = New System.Drawing.Point(0, 70)
		Me.btnDesktop.Name = "btnDesktop"
		Me.btnDesktop.Size = New System.Drawing.Size(84, 70)
		Me.btnDesktop.TabIndex = 1
		Me.btnDesktop.TabStop = False
		Me.btnDesktop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		'
		'FileDialog
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CausesValidation = False
		Me.ClientSize = New System.Drawing.Size(584, 387)
		Me.Controls.Add(Me.pnlMain)
		Me.Controls.Add(Me.pnlRight)
		Me.Controls.Add(Me.pnlBottom)
		Me.Controls.Add(Me.pnlTop)
		Me.Controls.Add(Me.pnlLeft)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(592, 421)
		Me.Name = "FileDialog"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "FileDialog"
		Me.pnlLeft.ResumeLayout(False)
		Me.pnlButtons.ResumeLayout(False)
		Me.pnlMain.ResumeLayout(False)
		Me.pnlBottom.ResumeLayout(False)
		Me.pnlBottom.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

End Class
