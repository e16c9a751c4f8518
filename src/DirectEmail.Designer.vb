<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DirectEmail
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DirectEmail))
        Me.dtDirectEmail = New C1.Win.C1Command.C1DockingTab
        Me.tabPageInbox = New C1.Win.C1Command.C1DockingTabPage
        Me.fgInbox = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.dtpFromDateInbox = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpToDateInbox = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.tabPageOutbox = New C1.Win.C1Command.C1DockingTabPage
        Me.fgOutbox = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.dtpFromDateOutbox = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpToDateOutbox = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel
        Me.tabBin = New C1.Win.C1Command.C1DockingTabPage
        Me.fgBin = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.dtpBinFrom = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpBinTo = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.SwLabel3 = New Melralin.Solutions.swWindowControls.swLabel
        Me.SwLabel4 = New Melralin.Solutions.swWindowControls.swLabel
        Me.btOpen = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btNew = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btRemove = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.btRefresh = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtDirectEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.dtDirectEmail.SuspendLayout()
        Me.tabPageInbox.SuspendLayout()
        CType(Me.fgInbox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.tabPageOutbox.SuspendLayout()
        CType(Me.fgOutbox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.tabBin.SuspendLayout()
        CType(Me.fgBin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.btRefresh)
        Me.pnlStandard.Controls.Add(Me.btRemove)
        Me.pnlStandard.Controls.Add(Me.btNew)
        Me.pnlStandard.Controls.Add(Me.btOpen)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 563)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btOpen, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btNew, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btRemove, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btRefresh, 0)
        '
        'dtDirectEmail
        '
        Me.dtDirectEmail.Controls.Add(Me.tabPageInbox)
        Me.dtDirectEmail.Controls.Add(Me.tabPageOutbox)
        Me.dtDirectEmail.Controls.Add(Me.tabBin)
        Me.dtDirectEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtDirectEmail.Location = New System.Drawing.Point(80, 0)
        Me.dtDirectEmail.Name = "dtDirectEmail"
        Me.dtDirectEmail.SelectedIndex = 2
        Me.dtDirectEmail.Size = New System.Drawing.Size(863, 563)
        Me.dtDirectEmail.TabIndex = 6
        Me.dtDirectEmail.TabsSpacing = 0
        Me.dtDirectEmail.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2003
        Me.dtDirectEmail.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.dtDirectEmail.VisualStyleBase = C1.Win.C1Command.VisualStyle.System
        '
        'tabPageInbox
        '
        Me.tabPageInbox.Controls.Add(Me.fgInbox)
        Me.tabPageInbox.Controls.Add(Me.Panel1)
        Me.tabPageInbox.Location = New System.Drawing.Point(2, 30)
        Me.tabPageInbox.Name = "tabPageInbox"
        Me.tabPageInbox.Size = New System.Drawing.Size(857, 529)
        Me.tabPageInbox.TabIndex = 0
        Me.tabPageInbox.Text = "Inbox"
        '
        'fgInbox
        '
        Me.fgInbox.ColumnInfo = resources.GetString("fgInbox.ColumnInfo")
        Me.fgInbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgInbox.Location = New System.Drawing.Point(0, 34)
        Me.fgInbox.Name = "fgInbox"
        Me.fgInbox.Rows.Count = 13
        Me.fgInbox.Rows.DefaultSize = 23
        Me.fgInbox.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgInbox.Size = New System.Drawing.Size(857, 495)
        Me.fgInbox.StyleInfo = resources.GetString("fgInbox.StyleInfo")
        Me.fgInbox.TabIndex = 1
        Me.fgInbox.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.dtpFromDateInbox)
        Me.Panel1.Controls.Add(Me.dtpToDateInbox)
        Me.Panel1.Controls.Add(Me.lblFrom)
        Me.Panel1.Controls.Add(Me.lblTo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(857, 34)
        Me.Panel1.TabIndex = 0
        '
        'dtpFromDateInbox
        '
        Me.dtpFromDateInbox.Checked = False
        Me.dtpFromDateInbox.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDateInbox.Location = New System.Drawing.Point(80, 6)
        Me.dtpFromDateInbox.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDateInbox.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDateInbox.Name = "dtpFromDateInbox"
        Me.dtpFromDateInbox.Size = New System.Drawing.Size(200, 24)
        Me.dtpFromDateInbox.TabIndex = 14
        Me.dtpFromDateInbox.ZColumnName = Nothing
        Me.dtpFromDateInbox.ZControlId = 0
        Me.dtpFromDateInbox.ZIsKey = False
        Me.dtpFromDateInbox.ZTableName = Nothing
        '
        'dtpToDateInbox
        '
        Me.dtpToDateInbox.Checked = False
        Me.dtpToDateInbox.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDateInbox.Location = New System.Drawing.Point(351, 6)
        Me.dtpToDateInbox.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpToDateInbox.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDateInbox.Name = "dtpToDateInbox"
        Me.dtpToDateInbox.Size = New System.Drawing.Size(200, 24)
        Me.dtpToDateInbox.TabIndex = 13
        Me.dtpToDateInbox.ZColumnName = Nothing
        Me.dtpToDateInbox.ZControlId = 0
        Me.dtpToDateInbox.ZIsKey = False
        Me.dtpToDateInbox.ZTableName = Nothing
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(8, 6)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(88, 24)
        Me.lblFrom.TabIndex = 12
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFrom.ZControlId = 0
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(303, 6)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(48, 24)
        Me.lblTo.TabIndex = 11
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.ZControlId = 0
        '
        'tabPageOutbox
        '
        Me.tabPageOutbox.Controls.Add(Me.fgOutbox)
        Me.tabPageOutbox.Controls.Add(Me.Panel2)
        Me.tabPageOutbox.Location = New System.Drawing.Point(2, 30)
        Me.tabPageOutbox.Name = "tabPageOutbox"
        Me.tabPageOutbox.Size = New System.Drawing.Size(857, 529)
        Me.tabPageOutbox.TabIndex = 1
        Me.tabPageOutbox.Text = "Outbox"
        '
        'fgOutbox
        '
        Me.fgOutbox.ColumnInfo = resources.GetString("fgOutbox.ColumnInfo")
        Me.fgOutbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgOutbox.Location = New System.Drawing.Point(0, 34)
        Me.fgOutbox.Name = "fgOutbox"
        Me.fgOutbox.Rows.Count = 13
        Me.fgOutbox.Rows.DefaultSize = 23
        Me.fgOutbox.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgOutbox.Size = New System.Drawing.Size(857, 495)
        Me.fgOutbox.StyleInfo = resources.GetString("fgOutbox.StyleInfo")
        Me.fgOutbox.TabIndex = 3
        Me.fgOutbox.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.dtpFromDateOutbox)
        Me.Panel2.Controls.Add(Me.dtpToDateOutbox)
        Me.Panel2.Controls.Add(Me.SwLabel1)
        Me.Panel2.Controls.Add(Me.SwLabel2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(857, 34)
        Me.Panel2.TabIndex = 2
        '
        'dtpFromDateOutbox
        '
        Me.dtpFromDateOutbox.Checked = False
        Me.dtpFromDateOutbox.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDateOutbox.Location = New System.Drawing.Point(80, 6)
        Me.dtpFromDateOutbox.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDateOutbox.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDateOutbox.Name = "dtpFromDateOutbox"
        Me.dtpFromDateOutbox.Size = New System.Drawing.Size(200, 24)
        Me.dtpFromDateOutbox.TabIndex = 14
        Me.dtpFromDateOutbox.ZColumnName = Nothing
        Me.dtpFromDateOutbox.ZControlId = 0
        Me.dtpFromDateOutbox.ZIsKey = False
        Me.dtpFromDateOutbox.ZTableName = Nothing
        '
        'dtpToDateOutbox
        '
        Me.dtpToDateOutbox.Checked = False
        Me.dtpToDateOutbox.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDateOutbox.Location = New System.Drawing.Point(351, 6)
        Me.dtpToDateOutbox.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpToDateOutbox.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDateOutbox.Name = "dtpToDateOutbox"
        Me.dtpToDateOutbox.Size = New System.Drawing.Size(200, 24)
        Me.dtpToDateOutbox.TabIndex = 13
        Me.dtpToDateOutbox.ZColumnName = Nothing
        Me.dtpToDateOutbox.ZControlId = 0
        Me.dtpToDateOutbox.ZIsKey = False
        Me.dtpToDateOutbox.ZTableName = Nothing
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(8, 6)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel1.TabIndex = 12
        Me.SwLabel1.Text = "From:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(303, 6)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(48, 24)
        Me.SwLabel2.TabIndex = 11
        Me.SwLabel2.Text = "To:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'tabBin
        '
        Me.tabBin.Controls.Add(Me.fgBin)
        Me.tabBin.Controls.Add(Me.Panel3)
        Me.tabBin.Location = New System.Drawing.Point(2, 30)
        Me.tabBin.Name = "tabBin"
        Me.tabBin.Size = New System.Drawing.Size(857, 529)
        Me.tabBin.TabIndex = 2
        Me.tabBin.Text = "Deleted Messages"
        '
        'fgBin
        '
        Me.fgBin.BackColor = System.Drawing.Color.White
        Me.fgBin.ColumnInfo = resources.GetString("fgBin.ColumnInfo")
        Me.fgBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgBin.Location = New System.Drawing.Point(0, 34)
        Me.fgBin.Name = "fgBin"
        Me.fgBin.Rows.Count = 13
        Me.fgBin.Rows.DefaultSize = 23
        Me.fgBin.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgBin.Size = New System.Drawing.Size(857, 495)
        Me.fgBin.StyleInfo = resources.GetString("fgBin.StyleInfo")
        Me.fgBin.TabIndex = 4
        Me.fgBin.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.dtpBinFrom)
        Me.Panel3.Controls.Add(Me.dtpBinTo)
        Me.Panel3.Controls.Add(Me.SwLabel3)
        Me.Panel3.Controls.Add(Me.SwLabel4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(857, 34)
        Me.Panel3.TabIndex = 3
        '
        'dtpBinFrom
        '
        Me.dtpBinFrom.Checked = False
        Me.dtpBinFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpBinFrom.Location = New System.Drawing.Point(80, 6)
        Me.dtpBinFrom.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpBinFrom.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpBinFrom.Name = "dtpBinFrom"
        Me.dtpBinFrom.Size = New System.Drawing.Size(200, 24)
        Me.dtpBinFrom.TabIndex = 14
        Me.dtpBinFrom.ZColumnName = Nothing
        Me.dtpBinFrom.ZControlId = 0
        Me.dtpBinFrom.ZIsKey = False
        Me.dtpBinFrom.ZTableName = Nothing
        '
        'dtpBinTo
        '
        Me.dtpBinTo.Checked = False
        Me.dtpBinTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpBinTo.Location = New System.Drawing.Point(351, 6)
        Me.dtpBinTo.MaxDate = New Date(2080, 1, 1, 0, 0, 0, 0)
        Me.dtpBinTo.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpBinTo.Name = "dtpBinTo"
        Me.dtpBinTo.Size = New System.Drawing.Size(200, 24)
        Me.dtpBinTo.TabIndex = 13
        Me.dtpBinTo.ZColumnName = Nothing
        Me.dtpBinTo.ZControlId = 0
        Me.dtpBinTo.ZIsKey = False
        Me.dtpBinTo.ZTableName = Nothing
        '
        'SwLabel3
        '
        Me.SwLabel3.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel3.Location = New System.Drawing.Point(8, 6)
        Me.SwLabel3.Name = "SwLabel3"
        Me.SwLabel3.Size = New System.Drawing.Size(88, 24)
        Me.SwLabel3.TabIndex = 12
        Me.SwLabel3.Text = "From:"
        Me.SwLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel3.ZControlId = 0
        '
        'SwLabel4
        '
        Me.SwLabel4.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel4.Location = New System.Drawing.Point(303, 6)
        Me.SwLabel4.Name = "SwLabel4"
        Me.SwLabel4.Size = New System.Drawing.Size(48, 24)
        Me.SwLabel4.TabIndex = 11
        Me.SwLabel4.Text = "To:"
        Me.SwLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel4.ZControlId = 0
        '
        'btOpen
        '
        Me.btOpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btOpen.Location = New System.Drawing.Point(8, 161)
        Me.btOpen.Name = "btOpen"
        Me.btOpen.Size = New System.Drawing.Size(64, 64)
        Me.btOpen.TabIndex = 10
        Me.btOpen.Text = "Open"
        Me.btOpen.ZControlId = 0
        '
        'btNew
        '
        Me.btNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btNew.Location = New System.Drawing.Point(8, 231)
        Me.btNew.Name = "btNew"
        Me.btNew.Size = New System.Drawing.Size(64, 64)
        Me.btNew.TabIndex = 11
        Me.btNew.Text = "New"
        Me.btNew.ZControlId = 0
        '
        'btRemove
        '
        Me.btRemove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btRemove.Location = New System.Drawing.Point(8, 301)
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Size = New System.Drawing.Size(64, 64)
        Me.btRemove.TabIndex = 12
        Me.btRemove.Text = "Remove"
        Me.btRemove.ZControlId = 0
        '
        'btRefresh
        '
        Me.btRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRefresh.Location = New System.Drawing.Point(8, 91)
        Me.btRefresh.Name = "btRefresh"
        Me.btRefresh.Size = New System.Drawing.Size(64, 64)
        Me.btRefresh.TabIndex = 13
        Me.btRefresh.Text = "Get Mail"
        Me.btRefresh.ZControlId = 0
        '
        'DirectEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(943, 563)
        Me.Controls.Add(Me.dtDirectEmail)
        Me.Name = "DirectEmail"
        Me.Text = "Direct E-Mail"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.dtDirectEmail, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtDirectEmail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.dtDirectEmail.ResumeLayout(False)
        Me.tabPageInbox.ResumeLayout(False)
        CType(Me.fgInbox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.tabPageOutbox.ResumeLayout(False)
        CType(Me.fgOutbox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.tabBin.ResumeLayout(False)
        CType(Me.fgBin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtDirectEmail As C1.Win.C1Command.C1DockingTab
    Friend WithEvents tabPageInbox As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPageOutbox As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents btRemove As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btNew As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents btOpen As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents fgInbox As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents dtpFromDateInbox As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDateInbox As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents dtpFromDateOutbox As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDateOutbox As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel2 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents btRefresh As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents fgOutbox As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents tabBin As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgBin As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents dtpBinFrom As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpBinTo As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents SwLabel3 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel4 As Melralin.Solutions.swWindowControls.swLabel

End Class
