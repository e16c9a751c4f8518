Partial Class CheckInOut
	Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
	Friend WithEvents lvCheckedIn As Melralin.Solutions.swWindowControls.swListView
	Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
	Friend WithEvents pbSearch As Melralin.Solutions.swWindowControls.swButtonGeneric
	Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
	Friend WithEvents pbCheckOut As Melralin.Solutions.swWindowControls.swButtonGeneric
	Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
	Friend WithEvents pbAssignRoom As Melralin.Solutions.swWindowControls.swButtonGeneric
	Friend WithEvents tUpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents cbStopRefresh As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CheckInOut))
        Me.lvCheckedIn = New Melralin.Solutions.swWindowControls.swListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.pbCheckOut = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbSearch = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbAssignRoom = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.tUpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cbStopRefresh = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbAssignRoom)
        Me.pnlStandard.Controls.Add(Me.pbSearch)
        Me.pnlStandard.Controls.Add(Me.pbCheckOut)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 328)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbCheckOut, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbSearch, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbAssignRoom, 0)
        '
        'lvCheckedIn
        '
        Me.lvCheckedIn.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader5, Me.ColumnHeader4, Me.ColumnHeader2, Me.ColumnHeader6})
        Me.lvCheckedIn.FullRowSelect = True
        Me.lvCheckedIn.GridLines = True
        Me.lvCheckedIn.HideSelection = False
        Me.lvCheckedIn.Location = New System.Drawing.Point(88, 30)
        Me.lvCheckedIn.MultiSelect = False
        Me.lvCheckedIn.Name = "lvCheckedIn"
        Me.lvCheckedIn.Size = New System.Drawing.Size(712, 290)
        Me.lvCheckedIn.TabIndex = 1
        Me.lvCheckedIn.UseCompatibleStateImageBehavior = False
        Me.lvCheckedIn.View = System.Windows.Forms.View.Details
        Me.lvCheckedIn.ZAllowDelete = False
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "PatientId"
        Me.ColumnHeader1.Width = 0
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Last Name"
        Me.ColumnHeader3.Width = 159
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "First Name"
        Me.ColumnHeader5.Width = 232
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Check In Time"
        Me.ColumnHeader4.Width = 238
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Room"
        Me.ColumnHeader2.Width = 59
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "checked_in_id"
        Me.ColumnHeader6.Width = 0
        '
        'pbCheckOut
        '
        Me.pbCheckOut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbCheckOut.Location = New System.Drawing.Point(8, 184)
        Me.pbCheckOut.Name = "pbCheckOut"
        Me.pbCheckOut.Size = New System.Drawing.Size(64, 64)
        Me.pbCheckOut.TabIndex = 1
        Me.pbCheckOut.Text = "Out"
        Me.pbCheckOut.ZControlId = 0
        '
        'pbSearch
        '
        Me.pbSearch.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.pbSearch.Image = CType(resources.GetObject("pbSearch.Image"), System.Drawing.Image)
        Me.pbSearch.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.pbSearch.Location = New System.Drawing.Point(8, 104)
        Me.pbSearch.Name = "pbSearch"
        Me.pbSearch.Size = New System.Drawing.Size(64, 72)
        Me.pbSearch.TabIndex = 2
        Me.pbSearch.Text = "In"
        Me.pbSearch.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.pbSearch.ZControlId = 0
        '
        'pbAssignRoom
        '
        Me.pbAssignRoom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbAssignRoom.Location = New System.Drawing.Point(8, 256)
        Me.pbAssignRoom.Name = "pbAssignRoom"
        Me.pbAssignRoom.Size = New System.Drawing.Size(64, 64)
        Me.pbAssignRoom.TabIndex = 3
        Me.pbAssignRoom.Text = "Assign"
        Me.pbAssignRoom.ZControlId = 0
        '
        'tUpdateTimer
        '
        Me.tUpdateTimer.Enabled = True
        Me.tUpdateTimer.Interval = 15000
        '
        'cbStopRefresh
        '
        Me.cbStopRefresh.BackColor = System.Drawing.Color.Transparent
        Me.cbStopRefresh.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStopRefresh.Location = New System.Drawing.Point(691, 0)
        Me.cbStopRefresh.Name = "cbStopRefresh"
        Me.cbStopRefresh.Size = New System.Drawing.Size(138, 30)
        Me.cbStopRefresh.TabIndex = 25
        Me.cbStopRefresh.Text = "Stop Refresh"
        Me.cbStopRefresh.UseVisualStyleBackColor = False
        Me.cbStopRefresh.ZCheckedColor = CType(0, Byte)
        Me.cbStopRefresh.ZColumnName = ""
        Me.cbStopRefresh.ZControlId = 0
        Me.cbStopRefresh.ZDatabaseValue = Nothing
        Me.cbStopRefresh.ZIsKey = False
        Me.cbStopRefresh.ZSaveValue = "Y"
        Me.cbStopRefresh.ZTableName = Nothing
        '
        'CheckInOut
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(810, 328)
        Me.Controls.Add(Me.cbStopRefresh)
        Me.Controls.Add(Me.lvCheckedIn)
        Me.Name = "CheckInOut"
        Me.Text = "Check In/Out"
        Me.Controls.SetChildIndex(Me.lvCheckedIn, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.cbStopRefresh, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
