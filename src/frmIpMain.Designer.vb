Partial Class frmIpMain

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	Friend WithEvents cmbAdapters As System.Windows.Forms.ComboBox
	Friend WithEvents lblAdapterList As System.Windows.Forms.Label
	Friend WithEvents lblIpBindings As System.Windows.Forms.Label
	Friend WithEvents cmbIpsAssignedToAdapter As System.Windows.Forms.ComboBox
	Friend WithEvents lblIpPasteInstructions As System.Windows.Forms.Label
	Friend WithEvents txtIpEntryBox As System.Windows.Forms.TextBox
	Friend WithEvents btnAddIps As System.Windows.Forms.Button
	Friend WithEvents btnRemoveIps As System.Windows.Forms.Button
	Friend WithEvents pbrWorking As System.Windows.Forms.ProgressBar
	Friend WithEvents lblIpCount As System.Windows.Forms.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmIpMain))
		Me.cmbAdapters = New System.Windows.Forms.ComboBox
		Me.cmbIpsAssignedToAdapter = New System.Windows.Forms.ComboBox
		Me.lblAdapterList = New System.Windows.Forms.Label
		Me.lblIpBindings = New System.Windows.Forms.Label
		Me.lblIpPasteInstructions = New System.Windows.Forms.Label
		Me.txtIpEntryBox = New System.Windows.Forms.TextBox
		Me.btnAddIps = New System.Windows.Forms.Button
		Me.btnRemoveIps = New System.Windows.Forms.Button
		Me.lblIpCount = New System.Windows.Forms.Label
		Me.pbrWorking = New System.Windows.Forms.ProgressBar
		Me.SuspendLayout()
		'
		'cmbAdapters
		'
		Me.cmbAdapters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbAdapters.Location = New System.Drawing.Point(140, 15)
		Me.cmbAdapters.Name = "cmbAdapters"
		Me.cmbAdapters.Size = New System.Drawing.Size(200, 21)
		Me.cmbAdapters.TabIndex = 1
		'
		'cmbIpsAssignedToAdapter
		'
		Me.cmbIpsAssignedToAdapter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbIpsAssignedToAdapter.Location = New System.Drawing.Point(470, 15)
		Me.cmbIpsAssignedToAdapter.Name = "cmbIpsAssignedToAdapter"
		Me.cmbIpsAssignedToAdapter.Size = New System.Drawing.Size(110, 21)
		Me.cmbIpsAssignedToAdapter.TabIndex = 2
		'
		'lblAdapterList
		'
		Me.lblAdapterList.Location = New System.Drawing.Point(10, 15)
		Me.lblAdapterList.Name = "lblAdapterList"
		Me.lblAdapterList.Size = New System.Drawing.Size(125, 20)
		Me.lblAdapterList.TabIndex = 2
		Me.lblAdapterList.Text = "Network Adapter Name:"
		Me.lblAdapterList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblIpBindings
		'
		Me.lblIpBindings.Location = New System.Drawing.Point(350, 15)
		Me.lblIpBindings.Name = "lblIpBindings"
		Me.lblIpBindings.Size = New System.Drawing.Size(115, 20)
		Me.lblIpBindings.TabIndex = 3
		Me.lblIpBindings.Text = "IPs Bound to Adapter:"
		Me.lblIpBindings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblIpPasteInstructions
		'
		Me.lblIpPasteInstructions.Location = New System.Drawing.Point(10, 50)
		Me.lblIpPasteInstructions.Name = "lblIpPasteInstructions"
		Me.lblIpPasteInstructions.Size = New System.Drawing.Size(340, 20)
		Me.lblIpPasteInstructions.TabIndex = 4
		Me.lblIpPasteInstructions.Text = "Paste the IP Information to Add or Remove in the Textpad Below:"
		'
		'txtIpEntryBox
		'
		Me.txtIpEntryBox.Enabled = False
		Me.txtIpEntryBox.Location = New System.Drawing.Point(10, 80)
		Me.txtIpEntryBox.MaxLength = 38000
		Me.txtIpEntryBox.Multiline = True
		Me.txtIpEntryBox.Name = "txtIpEntryBox"
		Me.txtIpEntryBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.txtIpEntryBox.Size = New System.Drawing.Size(340, 360)
		Me.txtIpEntryBox.TabIndex = 3
		Me.txtIpEntryBox.Text = ""
		'
		'btnAddIps
		'
		Me.btnAddIps.Enabled = False
		Me.btnAddIps.Location = New System.Drawing.Point(365, 80)
		Me.btnAddIps.Name = "btnAddIps"
		Me.btnAddIps.Size = New System.Drawing.Size(256, 23)
		Me.btnAddIps.TabIndex = 4
		Me.btnAddIps.Text = "Add  Ips to Selected Adapter"
		'
		'btnRemoveIps
		'
		Me.btnRemoveIps.Enabled = False
		Me.btnRemoveIps.Location = New System.Drawing.Point(365, 110)
		Me.btnRemoveIps.Name = "btnRemoveIps"
		Me.btnRemoveIps.Size = New System.Drawing.Size(256, 23)
		Me.btnRemoveIps.TabIndex = 5
		Me.btnRemoveIps.Text = "Remove  Ips From Selected Adapter"
		'
		'lblIpCount
		'
		Me.lblIpCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblIpCount.Location = New System.Drawing.Point(470, 40)
		Me.lblIpCount.Name = "lblIpCount"
		Me.lblIpCount.Size = New System.Drawing.Size(110, 16)
		Me.lblIpCount.TabIndex = 11
		Me.lblIpCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'pbrWorking
		'
		Me.pbrWorking.Location = New System.Drawing.Point(500, 430)
		Me.pbrWorking.Name = "pbrWorking"
		Me.pbrWorking.Size = New System.Drawing.Size(120, 15)
		Me.pbrWorking.Step = 3
		Me.pbrWorking.TabIndex = 13
		Me.pbrWorking.Visible = False
		'
		'frmIpMain
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(632, 453)
		Me.Controls.Add(Me.pbrWorking)
		Me.Controls.Add(Me.lblIpCount)
		Me.Controls.Add(Me.btnRemoveIps)
		Me.Controls.Add(Me.btnAddIps)
		Me.Controls.Add(Me.txtIpEntryBox)
		Me.Controls.Add(Me.lblIpPasteInstructions)
		Me.Controls.Add(Me.lblIpBindings)
		Me.Controls.Add(Me.lblAdapterList)
		Me.Controls.Add(Me.cmbIpsAssignedToAdapter)
		Me.Controls.Add(Me.cmbAdapters)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.Name = "frmIpMain"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Ip Add/Remove Tool"
		Me.ResumeLayout(False)

	End Sub

End Class
