<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VacReportEdit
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbCriteria As Melralin.Solutions.swWindowControls.swGroupBox
    Friend WithEvents lblFrom As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents lblTo As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents dtpFromDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDate As Melralin.Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbUpdate As System.Windows.Forms.Button
    Friend WithEvents fgVaccinations As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pbExport As System.Windows.Forms.Button
    Friend WithEvents lblFacility As Melralin.Solutions.swWindowControls.swLabel
    Friend WithEvents cmbFacility As Melralin.Solutions.swWindowControls.swComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VacReportEdit))
        Me.gbCriteria = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.lblFacility = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbFacility = New Melralin.Solutions.swWindowControls.swComboBox
        Me.pbUpdate = New System.Windows.Forms.Button
        Me.fgVaccinations = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.Label1 = New System.Windows.Forms.Label
        Me.pbExport = New System.Windows.Forms.Button
        Me.rtResult = New System.Windows.Forms.RichTextBox
        Me.fgOBX = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCriteria.SuspendLayout()
        CType(Me.fgVaccinations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgOBX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbExport)
        Me.pnlStandard.Controls.Add(Me.pbUpdate)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 488)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbUpdate, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbExport, 0)
        '
        'gbCriteria
        '
        Me.gbCriteria.Controls.Add(Me.lblFacility)
        Me.gbCriteria.Controls.Add(Me.dtpFromDate)
        Me.gbCriteria.Controls.Add(Me.dtpToDate)
        Me.gbCriteria.Controls.Add(Me.lblFrom)
        Me.gbCriteria.Controls.Add(Me.lblTo)
        Me.gbCriteria.Controls.Add(Me.cmbFacility)
        Me.gbCriteria.Location = New System.Drawing.Point(88, 0)
        Me.gbCriteria.Name = "gbCriteria"
        Me.gbCriteria.Size = New System.Drawing.Size(880, 96)
        Me.gbCriteria.TabIndex = 28
        Me.gbCriteria.TabStop = False
        Me.gbCriteria.Text = "Vaccination Date Rage"
        '
        'lblFacility
        '
        Me.lblFacility.BackColor = System.Drawing.Color.Transparent
        Me.lblFacility.Location = New System.Drawing.Point(0, 56)
        Me.lblFacility.Name = "lblFacility"
        Me.lblFacility.Size = New System.Drawing.Size(64, 24)
        Me.lblFacility.TabIndex = 31
        Me.lblFacility.Text = "Facility:"
        Me.lblFacility.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFacility.ZControlId = 0
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(72, 24)
        Me.dtpFromDate.MaxDate = New Date(2120, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.MinDate = New Date(1975, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(152, 24)
        Me.dtpFromDate.TabIndex = 10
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
        Me.dtpToDate.TabIndex = 9
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(0, 24)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(88, 24)
        Me.lblFrom.TabIndex = 7
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFrom.ZControlId = 0
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(280, 24)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(48, 24)
        Me.lblTo.TabIndex = 6
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.ZControlId = 0
        '
        'cmbFacility
        '
        Me.cmbFacility.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFacility.Location = New System.Drawing.Point(72, 56)
        Me.cmbFacility.Name = "cmbFacility"
        Me.cmbFacility.Size = New System.Drawing.Size(312, 26)
        Me.cmbFacility.TabIndex = 30
        Me.cmbFacility.ZColumnName = "facility_id"
        Me.cmbFacility.ZComboBoxId = 37
        Me.cmbFacility.ZControlId = 0
        Me.cmbFacility.ZDataType = "Number"
        Me.cmbFacility.ZIsKey = False
        Me.cmbFacility.ZTableName = ""
        '
        'pbUpdate
        '
        Me.pbUpdate.Location = New System.Drawing.Point(8, 88)
        Me.pbUpdate.Name = "pbUpdate"
        Me.pbUpdate.Size = New System.Drawing.Size(64, 72)
        Me.pbUpdate.TabIndex = 3
        Me.pbUpdate.Text = "Update"
        '
        'fgVaccinations
        '
        Me.fgVaccinations.AllowEditing = False
        Me.fgVaccinations.ColumnInfo = resources.GetString("fgVaccinations.ColumnInfo")
        Me.fgVaccinations.ExtendLastCol = True
        Me.fgVaccinations.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgVaccinations.Location = New System.Drawing.Point(88, 136)
        Me.fgVaccinations.Name = "fgVaccinations"
        Me.fgVaccinations.Rows.Count = 1
        Me.fgVaccinations.Rows.DefaultSize = 25
        Me.fgVaccinations.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgVaccinations.Size = New System.Drawing.Size(494, 344)
        Me.fgVaccinations.StyleInfo = resources.GetString("fgVaccinations.StyleInfo")
        Me.fgVaccinations.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(88, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 16)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Vaccination Report:"
        '
        'pbExport
        '
        Me.pbExport.Location = New System.Drawing.Point(8, 248)
        Me.pbExport.Name = "pbExport"
        Me.pbExport.Size = New System.Drawing.Size(64, 72)
        Me.pbExport.TabIndex = 4
        Me.pbExport.Text = "Export"
        '
        'rtResult
        '
        Me.rtResult.Location = New System.Drawing.Point(588, 136)
        Me.rtResult.Name = "rtResult"
        Me.rtResult.Size = New System.Drawing.Size(493, 344)
        Me.rtResult.TabIndex = 30
        Me.rtResult.Text = "Message Text:"
        Me.rtResult.WordWrap = False
        '
        'fgOBX
        '
        Me.fgOBX.ColumnInfo = resources.GetString("fgOBX.ColumnInfo")
        Me.fgOBX.Location = New System.Drawing.Point(535, 483)
        Me.fgOBX.Name = "fgOBX"
        Me.fgOBX.Rows.DefaultSize = 23
        Me.fgOBX.Size = New System.Drawing.Size(546, 112)
        Me.fgOBX.StyleInfo = resources.GetString("fgOBX.StyleInfo")
        Me.fgOBX.TabIndex = 31
        Me.fgOBX.Visible = False
        '
        'VacReportEdit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(1093, 488)
        Me.Controls.Add(Me.fgOBX)
        Me.Controls.Add(Me.rtResult)
        Me.Controls.Add(Me.fgVaccinations)
        Me.Controls.Add(Me.gbCriteria)
        Me.Controls.Add(Me.Label1)
        Me.Name = "VacReportEdit"
        Me.Text = "New Vaccination Report"
        Me.ZScreenId = 94
        Me.ZTableName = ""
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.gbCriteria, 0)
        Me.Controls.SetChildIndex(Me.fgVaccinations, 0)
        Me.Controls.SetChildIndex(Me.rtResult, 0)
        Me.Controls.SetChildIndex(Me.fgOBX, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCriteria.ResumeLayout(False)
        CType(Me.fgVaccinations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgOBX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rtResult As System.Windows.Forms.RichTextBox
    Friend WithEvents fgOBX As C1.Win.C1FlexGrid.C1FlexGrid
End Class
