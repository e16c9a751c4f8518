<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChiroIntakePatients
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChiroIntakePatients))
        Me.fgPatientList = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnDownloadClients = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker()
        Me.lblFile = New Melralin.Solutions.swWindowControls.swLabel()
        Me.SwLabel1 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.btnRefresh = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.rbExistingPatient = New Melralin.Solutions.swWindowControls.swRadioButton()
        Me.rbNewPatient = New Melralin.Solutions.swWindowControls.swRadioButton()
        Me.SwLabel2 = New Melralin.Solutions.swWindowControls.swLabel()
        Me.cbIncludeDownloaded = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.cbWriteFile = New Melralin.Solutions.swWindowControls.swCheckBox()
        Me.pbGeneratePDF = New Melralin.Solutions.swWindowControls.swButtonGeneric()
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgPatientList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbGeneratePDF)
        Me.pnlStandard.Controls.Add(Me.btnRefresh)
        Me.pnlStandard.Controls.Add(Me.btnDownloadClients)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 345)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnDownloadClients, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.btnRefresh, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbGeneratePDF, 0)
        '
        'fgPatientList
        '
        Me.fgPatientList.ColumnInfo = resources.GetString("fgPatientList.ColumnInfo")
        Me.fgPatientList.ExtendLastCol = True
        Me.fgPatientList.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgPatientList.Location = New System.Drawing.Point(86, 69)
        Me.fgPatientList.Name = "fgPatientList"
        Me.fgPatientList.Rows.Count = 1
        Me.fgPatientList.Rows.DefaultSize = 25
        Me.fgPatientList.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgPatientList.Size = New System.Drawing.Size(916, 272)
        Me.fgPatientList.StyleInfo = resources.GetString("fgPatientList.StyleInfo")
        Me.fgPatientList.TabIndex = 6
        '
        'btnDownloadClients
        '
        Me.btnDownloadClients.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDownloadClients.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownloadClients.Location = New System.Drawing.Point(8, 260)
        Me.btnDownloadClients.Name = "btnDownloadClients"
        Me.btnDownloadClients.Size = New System.Drawing.Size(64, 64)
        Me.btnDownloadClients.TabIndex = 3
        Me.btnDownloadClients.Text = "Download"
        Me.btnDownloadClients.ZControlId = 0
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFromDate.Location = New System.Drawing.Point(180, 6)
        Me.dtpFromDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(160, 24)
        Me.dtpFromDate.TabIndex = 0
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = 0
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpToDate.Location = New System.Drawing.Point(479, 6)
        Me.dtpToDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(160, 24)
        Me.dtpToDate.TabIndex = 1
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = 0
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.Color.Transparent
        Me.lblFile.Location = New System.Drawing.Point(86, 6)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(61, 24)
        Me.lblFile.TabIndex = 15
        Me.lblFile.Text = "From:"
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFile.ZControlId = 0
        '
        'SwLabel1
        '
        Me.SwLabel1.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel1.Location = New System.Drawing.Point(427, 6)
        Me.SwLabel1.Name = "SwLabel1"
        Me.SwLabel1.Size = New System.Drawing.Size(51, 24)
        Me.SwLabel1.TabIndex = 16
        Me.SwLabel1.Text = "To:"
        Me.SwLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel1.ZControlId = 0
        '
        'btnRefresh
        '
        Me.btnRefresh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRefresh.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRefresh.Location = New System.Drawing.Point(8, 139)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(64, 64)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "Search"
        Me.btnRefresh.ZControlId = 0
        '
        'rbExistingPatient
        '
        Me.rbExistingPatient.BackColor = System.Drawing.Color.Transparent
        Me.rbExistingPatient.Location = New System.Drawing.Point(479, 34)
        Me.rbExistingPatient.Name = "rbExistingPatient"
        Me.rbExistingPatient.Size = New System.Drawing.Size(351, 32)
        Me.rbExistingPatient.TabIndex = 4
        Me.rbExistingPatient.Text = "Download to system into an EXISTING patient"
        Me.rbExistingPatient.UseVisualStyleBackColor = False
        Me.rbExistingPatient.ZCheckedColor = 0
        Me.rbExistingPatient.ZColumnName = "sex"
        Me.rbExistingPatient.ZControlId = 0
        Me.rbExistingPatient.ZDatabaseValue = "Male"
        Me.rbExistingPatient.ZFamily = 0
        Me.rbExistingPatient.ZIsKey = False
        Me.rbExistingPatient.ZSaveValue = ""
        Me.rbExistingPatient.ZTableName = Nothing
        '
        'rbNewPatient
        '
        Me.rbNewPatient.BackColor = System.Drawing.Color.Transparent
        Me.rbNewPatient.Location = New System.Drawing.Point(179, 34)
        Me.rbNewPatient.Name = "rbNewPatient"
        Me.rbNewPatient.Size = New System.Drawing.Size(297, 32)
        Me.rbNewPatient.TabIndex = 3
        Me.rbNewPatient.Text = "Download to system as a NEW patient"
        Me.rbNewPatient.UseVisualStyleBackColor = False
        Me.rbNewPatient.ZCheckedColor = 0
        Me.rbNewPatient.ZColumnName = ""
        Me.rbNewPatient.ZControlId = 0
        Me.rbNewPatient.ZDatabaseValue = ""
        Me.rbNewPatient.ZFamily = 1
        Me.rbNewPatient.ZIsKey = False
        Me.rbNewPatient.ZSaveValue = ""
        Me.rbNewPatient.ZTableName = Nothing
        '
        'SwLabel2
        '
        Me.SwLabel2.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel2.Location = New System.Drawing.Point(86, 38)
        Me.SwLabel2.Name = "SwLabel2"
        Me.SwLabel2.Size = New System.Drawing.Size(87, 24)
        Me.SwLabel2.TabIndex = 19
        Me.SwLabel2.Text = "Download:"
        Me.SwLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel2.ZControlId = 0
        '
        'cbIncludeDownloaded
        '
        Me.cbIncludeDownloaded.BackColor = System.Drawing.Color.Transparent
        Me.cbIncludeDownloaded.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbIncludeDownloaded.Location = New System.Drawing.Point(685, 7)
        Me.cbIncludeDownloaded.Name = "cbIncludeDownloaded"
        Me.cbIncludeDownloaded.Size = New System.Drawing.Size(317, 24)
        Me.cbIncludeDownloaded.TabIndex = 2
        Me.cbIncludeDownloaded.Text = "Include those already downloaded"
        Me.cbIncludeDownloaded.UseVisualStyleBackColor = False
        Me.cbIncludeDownloaded.ZCheckedColor = 0
        Me.cbIncludeDownloaded.ZColumnName = ""
        Me.cbIncludeDownloaded.ZControlId = 0
        Me.cbIncludeDownloaded.ZDatabaseValue = Nothing
        Me.cbIncludeDownloaded.ZIsKey = False
        Me.cbIncludeDownloaded.ZSaveValue = "Y"
        Me.cbIncludeDownloaded.ZTableName = Nothing
        '
        'cbWriteFile
        '
        Me.cbWriteFile.BackColor = System.Drawing.Color.Transparent
        Me.cbWriteFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbWriteFile.Location = New System.Drawing.Point(882, 39)
        Me.cbWriteFile.Name = "cbWriteFile"
        Me.cbWriteFile.Size = New System.Drawing.Size(111, 24)
        Me.cbWriteFile.TabIndex = 5
        Me.cbWriteFile.Text = "Write File"
        Me.cbWriteFile.UseVisualStyleBackColor = False
        Me.cbWriteFile.Visible = False
        Me.cbWriteFile.ZCheckedColor = 0
        Me.cbWriteFile.ZColumnName = ""
        Me.cbWriteFile.ZControlId = 0
        Me.cbWriteFile.ZDatabaseValue = Nothing
        Me.cbWriteFile.ZIsKey = False
        Me.cbWriteFile.ZSaveValue = "Y"
        Me.cbWriteFile.ZTableName = Nothing
        '
        'pbGeneratePDF
        '
        Me.pbGeneratePDF.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbGeneratePDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pbGeneratePDF.Location = New System.Drawing.Point(8, 209)
        Me.pbGeneratePDF.Name = "pbGeneratePDF"
        Me.pbGeneratePDF.Size = New System.Drawing.Size(64, 45)
        Me.pbGeneratePDF.TabIndex = 2
        Me.pbGeneratePDF.Text = "Generate PDF"
        Me.pbGeneratePDF.ZControlId = 0
        '
        'ChiroIntakePatients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1005, 345)
        Me.Controls.Add(Me.cbWriteFile)
        Me.Controls.Add(Me.cbIncludeDownloaded)
        Me.Controls.Add(Me.SwLabel2)
        Me.Controls.Add(Me.rbExistingPatient)
        Me.Controls.Add(Me.rbNewPatient)
        Me.Controls.Add(Me.SwLabel1)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.dtpToDate)
        Me.Controls.Add(Me.dtpFromDate)
        Me.Controls.Add(Me.fgPatientList)
        Me.KeyPreview = True
        Me.Name = "ChiroIntakePatients"
        Me.Text = "ChiroIntake Candidates"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.fgPatientList, 0)
        Me.Controls.SetChildIndex(Me.dtpFromDate, 0)
        Me.Controls.SetChildIndex(Me.dtpToDate, 0)
        Me.Controls.SetChildIndex(Me.lblFile, 0)
        Me.Controls.SetChildIndex(Me.SwLabel1, 0)
        Me.Controls.SetChildIndex(Me.rbNewPatient, 0)
        Me.Controls.SetChildIndex(Me.rbExistingPatient, 0)
        Me.Controls.SetChildIndex(Me.SwLabel2, 0)
        Me.Controls.SetChildIndex(Me.cbIncludeDownloaded, 0)
        Me.Controls.SetChildIndex(Me.cbWriteFile, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgPatientList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents fgPatientList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnDownloadClients As Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents dtpFromDate As Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents dtpToDate As Solutions.swWindowControls.swDateTimePicker
    Friend WithEvents lblFile As Solutions.swWindowControls.swLabel
    Friend WithEvents SwLabel1 As Solutions.swWindowControls.swLabel
    Friend WithEvents btnRefresh As Solutions.swWindowControls.swButtonGeneric
    Friend WithEvents rbExistingPatient As Solutions.swWindowControls.swRadioButton
    Friend WithEvents rbNewPatient As Solutions.swWindowControls.swRadioButton
    Friend WithEvents SwLabel2 As Solutions.swWindowControls.swLabel
    Friend WithEvents cbIncludeDownloaded As Solutions.swWindowControls.swCheckBox
    Friend WithEvents cbWriteFile As Solutions.swWindowControls.swCheckBox
    Friend WithEvents pbGeneratePDF As Solutions.swWindowControls.swButtonGeneric

End Class
