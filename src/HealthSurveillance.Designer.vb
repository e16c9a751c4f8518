Partial Class HealthSurveillance
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form Designer required by VB.NET Windows Forms.
    Private components As System.ComponentModel.IContainer

    'NOTE: Be sure that you are at the bottom before you start changing the code below.

    'You can modify this code by using the Visual Basic Form Designer. 
    'It doesn't work with the Code Editor.
    Friend WithEvents pbNew As Melralin.Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents gbDateCriteria As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fgReports As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents pbPreviousDay As System.Windows.Forms.Button
    Friend WithEvents pbPreviousMonth As System.Windows.Forms.Button
    Friend WithEvents pbPreviousYear As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HealthSurveillance))
        Me.pbNew = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.fgReports = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.gbDateCriteria = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgReports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDateCriteria.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbNew)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 488)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbNew, 0)
        '
        'pbNew
        '
        Me.pbNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbNew.Location = New System.Drawing.Point(8, 88)
        Me.pbNew.Name = "pbNew"
        Me.pbNew.Size = New System.Drawing.Size(64, 72)
        Me.pbNew.TabIndex = 3
        Me.pbNew.Text = "New"
        '
        'fgReports
        '
        Me.fgReports.AllowEditing = False
        Me.fgReports.ColumnInfo = resources.GetString("fgReports.ColumnInfo")
        Me.fgReports.ExtendLastCol = True
        Me.fgReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgReports.Location = New System.Drawing.Point(88, 103)
        Me.fgReports.Name = "fgReports"
        Me.fgReports.Rows.Count = 1
        Me.fgReports.Rows.DefaultSize = 25
        Me.fgReports.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgReports.Size = New System.Drawing.Size(888, 376)
        Me.fgReports.StyleInfo = resources.GetString("fgReports.StyleInfo")
        Me.fgReports.TabIndex = 8
        '
        'gbDateCriteria
        '
        Me.gbDateCriteria.Controls.Add(Me.dtpFromDate)
        Me.gbDateCriteria.Controls.Add(Me.dtpToDate)
        Me.gbDateCriteria.Controls.Add(Me.lblTo)
        Me.gbDateCriteria.Controls.Add(Me.lblFrom)
        Me.gbDateCriteria.Location = New System.Drawing.Point(88, 0)
        Me.gbDateCriteria.Name = "gbDateCriteria"
        Me.gbDateCriteria.Size = New System.Drawing.Size(888, 64)
        Me.gbDateCriteria.TabIndex = 14
        Me.gbDateCriteria.TabStop = False
        Me.gbDateCriteria.Text = "Report Date Range"
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(80, 24)
        Me.dtpFromDate.MaxDate = New Date(2120, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.MinDate = New Date(1975, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(152, 24)
        Me.dtpFromDate.TabIndex = 12
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(328, 24)
        Me.dtpToDate.MaxDate = New Date(2120, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.MinDate = New Date(1975, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(152, 24)
        Me.dtpToDate.TabIndex = 11
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(280, 24)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(40, 24)
        Me.lblTo.TabIndex = 10
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(8, 24)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(64, 24)
        Me.lblFrom.TabIndex = 8
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(88, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 16)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Health Surveillance Reports:"
        '
        'HealthSurveillance
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.CancelButton = Nothing
        Me.ClientSize = New System.Drawing.Size(986, 488)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.gbDateCriteria)
        Me.Controls.Add(Me.fgReports)
        Me.Name = "HealthSurveillance"
        Me.Text = "Health Surveillance"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.fgReports, 0)
        Me.Controls.SetChildIndex(Me.gbDateCriteria, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgReports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDateCriteria.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
