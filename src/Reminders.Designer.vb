<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Reminders
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmbStage As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel21 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbProvider As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel13 As Melralin.Solutions.swWindowControls.swLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents SwGroupBox3 As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents fgReminderList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pbViewDetails As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cmbReminder As Melralin.Solutions.swWindowControls.swComboBox
    Friend WithEvents SwLabel1 As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents pbPrint As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents cbViewCompleted As Melralin.Solutions.swWindowControls.swCheckBox
    Friend WithEvents pbApply As Melralin.Solutions.swWindowControls.swButtonGeneric
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Reminders))
        Me.fgReminderList = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SwGroupBox3 = New Melralin.Solutions.swWindowControls.swGroupBox()
        Me.cbViewCompleted = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.cmbReminder = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel()
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pbApply = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pbViewDetails = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pbPrint = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.cmbStage = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwLabel21 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.cmbProvider = New Melralin.Solutions.swWindowControls.swComboBox()
        Me.SwLabel13 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgReminderList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwGroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbPrint)
        Me.pnlStandard.Controls.Add(Me.pbApply)
        Me.pnlStandard.Controls.Add(Me.pbViewDetails)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 561)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbViewDetails, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbApply, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbPrint, 0)
        '
        'fgReminderList
        '
        Me.fgReminderList.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgReminderList.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgReminderList.ColumnInfo = resources.GetString("fgReminderList.ColumnInfo")
        Me.fgReminderList.ExtendLastCol = True
        Me.fgReminderList.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgReminderList.Location = New System.Drawing.Point(80, 90)
        Me.fgReminderList.Name = "fgReminderList"
        Me.fgReminderList.Rows.Count = 1
        Me.fgReminderList.Rows.DefaultSize = 25
        Me.fgReminderList.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgReminderList.Size = New System.Drawing.Size(904, 464)
        Me.fgReminderList.StyleInfo = resources.GetString("fgReminderList.StyleInfo")
        Me.fgReminderList.TabIndex = 9
        '
        'SwGroupBox3
        '
        Me.SwGroupBox3.Controls.Add(Me.cmbProvider)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel13)
        Me.SwGroupBox3.Controls.Add(Me.cmbStage)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel21)
        Me.SwGroupBox3.Controls.Add(Me.cbViewCompleted)
        Me.SwGroupBox3.Controls.Add(Me.cmbReminder)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel1)
        Me.SwGroupBox3.Controls.Add(Me.dtpFromDate)
        Me.SwGroupBox3.Controls.Add(Me.lblFrom)
        Me.SwGroupBox3.Controls.Add(Me.dtpToDate)
        Me.SwGroupBox3.Controls.Add(Me.lblTo)
        Me.SwGroupBox3.Location = New System.Drawing.Point(80, 0)
        Me.SwGroupBox3.Name = "SwGroupBox3"
        Me.SwGroupBox3.Size = New System.Drawing.Size(904, 80)
        Me.SwGroupBox3.TabIndex = 78
        Me.SwGroupBox3.TabStop = False
        '
        'cbViewCompleted
        '
        Me.cbViewCompleted.BackColor = System.Drawing.Color.Transparent
        Me.cbViewCompleted.Location = New System.Drawing.Point(387, 48)
        Me.cbViewCompleted.Name = "cbViewCompleted"
        Me.cbViewCompleted.Size = New System.Drawing.Size(144, 24)
        Me.cbViewCompleted.TabIndex = 78
        Me.cbViewCompleted.Text = "View Completed"
        Me.cbViewCompleted.UseVisualStyleBackColor = False
        Me.cbViewCompleted.ZCheckedColor = 0
        Me.cbViewCompleted.ZColumnName = "include_dates"
        Me.cbViewCompleted.ZControlId = 0
        Me.cbViewCompleted.ZDatabaseValue = Nothing
        Me.cbViewCompleted.ZIsKey = False
        Me.cbViewCompleted.ZSaveValue = "Y"
        Me.cbViewCompleted.ZTableName = Nothing
        '
        'cmbReminder
        '
        Me.cmbReminder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbReminder.Location = New System.Drawing.Point(591, 16)
        Me.cmbReminder.Name = "cmbReminder"
        Me.cmbReminder.Size = New System.Drawing.Size(288, 26)
        Me.cmbReminder.TabIndex = 76
        Me.cmbReminder.ZColumnName = ""
        Me.cmbReminder.ZComboBoxId = 40
        Me.cmbReminder.ZControlId = 0
        Me.cmbReminder.ZDataType = Nothing
        Me.cmbReminder.ZIsKey = False
        Me.cmbReminder.ZTableName = Nothing
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(511, 16)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel1.TabIndex = 77
        Me.SwLabel1.Text = "Reminder:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(578, 48)
        Me.dtpFromDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpFromDate.TabIndex = 75
        Me.dtpFromDate.Visible = False
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(530, 48)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(48, 24)
        Me.lblFrom.TabIndex = 73
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFrom.Visible = False
        Me.lblFrom.ZControlId = 0
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(762, 48)
        Me.dtpToDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(128, 24)
        Me.dtpToDate.TabIndex = 74
        Me.dtpToDate.Visible = False
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(730, 48)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(32, 24)
        Me.lblTo.TabIndex = 72
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.Visible = False
        Me.lblTo.ZControlId = 0
        '
        'pbApply
        '
        Me.pbApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbApply.Location = New System.Drawing.Point(8, 128)
        Me.pbApply.Name = "pbApply"
        Me.pbApply.Size = New System.Drawing.Size(64, 64)
        Me.pbApply.TabIndex = 15
        Me.pbApply.Text = "Apply"
        Me.pbApply.ZControlId = 0
        '
        'pbViewDetails
        '
        Me.pbViewDetails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbViewDetails.Location = New System.Drawing.Point(8, 208)
        Me.pbViewDetails.Name = "pbViewDetails"
        Me.pbViewDetails.Size = New System.Drawing.Size(64, 64)
        Me.pbViewDetails.TabIndex = 14
        Me.pbViewDetails.Text = "View Details"
        Me.pbViewDetails.ZControlId = 0
        '
        'pbPrint
        '
        Me.pbPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbPrint.Location = New System.Drawing.Point(8, 288)
        Me.pbPrint.Name = "pbPrint"
        Me.pbPrint.Size = New System.Drawing.Size(64, 64)
        Me.pbPrint.TabIndex = 17
        Me.pbPrint.Text = "Print"
        Me.pbPrint.ZControlId = 0
        '
        'cmbStage
        '
        Me.cmbStage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStage.Location = New System.Drawing.Point(83, 16)
        Me.cmbStage.Name = "cmbStage"
        Me.cmbStage.Size = New System.Drawing.Size(296, 26)
        Me.cmbStage.TabIndex = 83
        Me.cmbStage.ZColumnName = "MUStage"
        Me.cmbStage.ZComboBoxId = -70
        Me.cmbStage.ZControlId = 0
        Me.cmbStage.ZDataType = Nothing
        Me.cmbStage.ZIsKey = False
        Me.cmbStage.ZTableName = Nothing
        '
        'SwLabel21
        '
        Me.SwLabel21.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel21.Location = New System.Drawing.Point(9, 18)
        Me.SwLabel21.Name = "SwLabel21"
        Me.SwLabel21.Size = New System.Drawing.Size(69, 23)
        Me.SwLabel21.TabIndex = 82
        Me.SwLabel21.Text = "Stage:"
        Me.SwLabel21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel21.ZControlId = 0
        '
        'cmbProvider
        '
        Me.cmbProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProvider.Location = New System.Drawing.Point(83, 46)
        Me.cmbProvider.Name = "cmbProvider"
        Me.cmbProvider.Size = New System.Drawing.Size(297, 26)
        Me.cmbProvider.TabIndex = 85
        Me.cmbProvider.ZColumnName = "provider_id"
        Me.cmbProvider.ZComboBoxId = 5
        Me.cmbProvider.ZControlId = 0
        Me.cmbProvider.ZDataType = "Number"
        Me.cmbProvider.ZIsKey = False
        Me.cmbProvider.ZTableName = Nothing
        '
        'SwLabel13
        '
        Me.SwLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel13.Location = New System.Drawing.Point(9, 48)
        Me.SwLabel13.Name = "SwLabel13"
        Me.SwLabel13.Size = New System.Drawing.Size(75, 24)
        Me.SwLabel13.TabIndex = 84
        Me.SwLabel13.Text = "Provider:"
        Me.SwLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel13.ZControlId = 0
        '
        'Reminders
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(994, 561)
        Me.Controls.Add(Me.SwGroupBox3)
        Me.Controls.Add(Me.fgReminderList)
        Me.Name = "Reminders"
        Me.Text = "Reminders"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.fgReminderList, 0)
        Me.Controls.SetChildIndex(Me.SwGroupBox3, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgReminderList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwGroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
