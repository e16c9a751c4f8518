Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.chirowrite.qrdabuilder
Imports Melralin.Solutions.chirowrite.qrdabuilder.QDACreator
Imports SocketTools
Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QualityReporting))
        Me.SwGroupBox3 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cbSingleFile = New Melralin.Solutions.swWindowControls.swCheckBox
        Me.cmbOffice = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel14 = New Melralin.Solutions.swWindowControls.swLabel
        Me.cmbProvider = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel13 = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpFromDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.lblTo = New Melralin.Solutions.swWindowControls.swLabel
        Me.lblFrom = New Melralin.Solutions.swWindowControls.swLabel
        Me.dtpToDate = New Melralin.Solutions.swWindowControls.swDateTimePicker
        Me.pbGetMetrics = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pbExportMetrics = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.fgQualityMetrics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pbPrintMetrics = New Melralin.Solutions.swWindowControls.swButtonGeneric
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwGroupBox3.SuspendLayout()
        CType(Me.fgQualityMetrics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbPrintMetrics)
        Me.pnlStandard.Controls.Add(Me.pbExportMetrics)
        Me.pnlStandard.Controls.Add(Me.pbGetMetrics)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 551)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbGetMetrics, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbExportMetrics, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbPrintMetrics, 0)
        '
        'SwGroupBox3
        '
        Me.SwGroupBox3.Controls.Add(Me.cbSingleFile)
        Me.SwGroupBox3.Controls.Add(Me.cmbOffice)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel14)
        Me.SwGroupBox3.Controls.Add(Me.cmbProvider)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel13)
        Me.SwGroupBox3.Controls.Add(Me.dtpFromDate)
        Me.SwGroupBox3.Controls.Add(Me.lblTo)
        Me.SwGroupBox3.Controls.Add(Me.lblFrom)
        Me.SwGroupBox3.Controls.Add(Me.dtpToDate)
        Me.SwGroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SwGroupBox3.Location = New System.Drawing.Point(88, 8)
        Me.SwGroupBox3.Name = "SwGroupBox3"
        Me.SwGroupBox3.Size = New System.Drawing.Size(832, 88)
        Me.SwGroupBox3.TabIndex = 78
        Me.SwGroupBox3.TabStop = False
        Me.SwGroupBox3.Text = "Date Range"
        '
        'cbSingleFile
        '
        Me.cbSingleFile.BackColor = System.Drawing.Color.Transparent
        Me.cbSingleFile.Location = New System.Drawing.Point(512, 24)
        Me.cbSingleFile.Name = "cbSingleFile"
        Me.cbSingleFile.Size = New System.Drawing.Size(208, 24)
        Me.cbSingleFile.TabIndex = 80
        Me.cbSingleFile.Text = "Generate Files"
        Me.cbSingleFile.UseVisualStyleBackColor = False
        Me.cbSingleFile.ZCheckedColor = 0
        Me.cbSingleFile.ZColumnName = Nothing
        Me.cbSingleFile.ZControlId = Nothing
        Me.cbSingleFile.ZDatabaseValue = Nothing
        Me.cbSingleFile.ZIsKey = False
        Me.cbSingleFile.ZSaveValue = Nothing
        Me.cbSingleFile.ZTableName = Nothing
        '
        'cmbOffice
        '
        Me.cmbOffice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOffice.Location = New System.Drawing.Point(512, 56)
        Me.cmbOffice.Name = "cmbOffice"
        Me.cmbOffice.Size = New System.Drawing.Size(296, 28)
        Me.cmbOffice.TabIndex = 79
        Me.cmbOffice.ZColumnName = "office_id"
        Me.cmbOffice.ZComboBoxId = 6
        Me.cmbOffice.ZControlId = Nothing
        Me.cmbOffice.ZDataType = "Number"
        Me.cmbOffice.ZIsKey = False
        Me.cmbOffice.ZTableName = Nothing
        '
        'SwLabel14
        '
        Me.SwLabel14.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel14.Location = New System.Drawing.Point(448, 56)
        Me.SwLabel14.Name = "SwLabel14"
        Me.SwLabel14.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel14.TabIndex = 78
        Me.SwLabel14.Text = "Office:"
        Me.SwLabel14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel14.ZControlId = Nothing
        '
        'cmbProvider
        '
        Me.cmbProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProvider.Location = New System.Drawing.Point(104, 56)
        Me.cmbProvider.Name = "cmbProvider"
        Me.cmbProvider.Size = New System.Drawing.Size(328, 28)
        Me.cmbProvider.TabIndex = 77
        Me.cmbProvider.ZColumnName = "provider_id"
        Me.cmbProvider.ZComboBoxId = 5
        Me.cmbProvider.ZControlId = Nothing
        Me.cmbProvider.ZDataType = "Number"
        Me.cmbProvider.ZIsKey = False
        Me.cmbProvider.ZTableName = Nothing
        '
        'SwLabel13
        '
        Me.SwLabel13.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel13.Location = New System.Drawing.Point(16, 56)
        Me.SwLabel13.Name = "SwLabel13"
        Me.SwLabel13.Size = New System.Drawing.Size(80, 24)
        Me.SwLabel13.TabIndex = 76
        Me.SwLabel13.Text = "Provider:"
        Me.SwLabel13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel13.ZControlId = Nothing
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Checked = False
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(104, 24)
        Me.dtpFromDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(128, 26)
        Me.dtpFromDate.TabIndex = 75
        Me.dtpFromDate.ZColumnName = Nothing
        Me.dtpFromDate.ZControlId = Nothing
        Me.dtpFromDate.ZIsKey = False
        Me.dtpFromDate.ZTableName = Nothing
        '
        'lblTo
        '
        Me.lblTo.BackColor = System.Drawing.Color.Transparent
        Me.lblTo.Location = New System.Drawing.Point(272, 24)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(32, 24)
        Me.lblTo.TabIndex = 72
        Me.lblTo.Text = "To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTo.ZControlId = Nothing
        '
        'lblFrom
        '
        Me.lblFrom.BackColor = System.Drawing.Color.Transparent
        Me.lblFrom.Location = New System.Drawing.Point(16, 24)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(64, 24)
        Me.lblFrom.TabIndex = 73
        Me.lblFrom.Text = "From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFrom.ZControlId = Nothing
        '
        'dtpToDate
        '
        Me.dtpToDate.Checked = False
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(304, 24)
        Me.dtpToDate.MinDate = New Date(1800, 1, 1, 0, 0, 0, 0)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(128, 26)
        Me.dtpToDate.TabIndex = 74
        Me.dtpToDate.ZColumnName = Nothing
        Me.dtpToDate.ZControlId = Nothing
        Me.dtpToDate.ZIsKey = False
        Me.dtpToDate.ZTableName = Nothing
        '
        'pbGetMetrics
        '
        Me.pbGetMetrics.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbGetMetrics.Location = New System.Drawing.Point(8, 112)
        Me.pbGetMetrics.Name = "pbGetMetrics"
        Me.pbGetMetrics.Size = New System.Drawing.Size(64, 64)
        Me.pbGetMetrics.TabIndex = 14
        Me.pbGetMetrics.Text = "Get Metrics"
        Me.pbGetMetrics.ZControlId = Nothing
        '
        'pbExportMetrics
        '
        Me.pbExportMetrics.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbExportMetrics.Location = New System.Drawing.Point(8, 208)
        Me.pbExportMetrics.Name = "pbExportMetrics"
        Me.pbExportMetrics.Size = New System.Drawing.Size(64, 64)
        Me.pbExportMetrics.TabIndex = 15
        Me.pbExportMetrics.Text = "Export Metrics"
        Me.pbExportMetrics.ZControlId = Nothing
        '
        'fgQualityMetrics
        '
        Me.fgQualityMetrics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgQualityMetrics.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgQualityMetrics.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgQualityMetrics.ColumnInfo = resources.GetString("fgQualityMetrics.ColumnInfo")
        Me.fgQualityMetrics.ExtendLastCol = True
        Me.fgQualityMetrics.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgQualityMetrics.Location = New System.Drawing.Point(88, 104)
        Me.fgQualityMetrics.Name = "fgQualityMetrics"
        Me.fgQualityMetrics.Rows.Count = 1
        Me.fgQualityMetrics.Rows.DefaultSize = 25
        Me.fgQualityMetrics.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgQualityMetrics.Size = New System.Drawing.Size(832, 444)
        Me.fgQualityMetrics.StyleInfo = resources.GetString("fgQualityMetrics.StyleInfo")
        Me.fgQualityMetrics.TabIndex = 82
        '
        'pbPrintMetrics
        '
        Me.pbPrintMetrics.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbPrintMetrics.Location = New System.Drawing.Point(8, 304)
        Me.pbPrintMetrics.Name = "pbPrintMetrics"
        Me.pbPrintMetrics.Size = New System.Drawing.Size(64, 64)
        Me.pbPrintMetrics.TabIndex = 16
        Me.pbPrintMetrics.Text = "Print Metrics"
        Me.pbPrintMetrics.ZControlId = Nothing
        '
        'QualityReporting
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(927, 551)
        Me.Controls.Add(Me.fgQualityMetrics)
        Me.Controls.Add(Me.SwGroupBox3)
        Me.Name = "QualityReporting"
        Me.Text = "Quality Reporting"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.SwGroupBox3, 0)
        Me.Controls.SetChildIndex(Me.fgQualityMetrics, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwGroupBox3.ResumeLayout(False)
        CType(Me.fgQualityMetrics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' Prepares the form after it loads: it fills the grid layout, turns file generation on by
    ''' default, and reads the export folder from mu_setup into SavePath, which pbGetMetrics_Click
    ''' later joins with the summary file name. No return value is assigned, so the function returns
    ''' False.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        LoadGrid()
        ' With this default, a click on Get Metrics writes the export files unless the user clears
        ' the box first.
        cbSingleFile.Checked = True

        Dim odr As SqlClient.SqlDataReader
        Dim sql As String

        sql = "Select ccr_path from mu_setup"
        odr = ExecuteReader(gDBConnection1, CommandType.Text, sql)
        ' When mu_setup has several rows, the last one read wins; when it has none, SavePath is
        ' never assigned.
        While odr.Read = True
            SavePath = sNullToEmpty(odr("ccr_path"))
        End While
        ' Closing the reader frees the shared connection before any other command runs on it.
        odr.Close()

    End Function
#End Region

    ''' <summary>
    ''' Checks that a provider and an office are chosen, reads their rows into the QRDA provider and
    ''' administrator records, resets the stored and shown results, and runs each measure routine in
    ''' turn. When file generation is on, it then writes the summary file and after it the
    ''' per-patient files.
    ''' </summary>
    Private Sub pbGetMetrics_Click(sender As System.Object, e As System.EventArgs) Handles pbGetMetrics.Click
        Dim Provider As ProviderObjStruct
        Dim OrgName As String = "C:\"
        Dim CurrentPatient As PatientObjStruct
        Dim ProviderName, ProviderFirstName, ProviderLastName, OfficeAddress1, OfficeAddress2, OfficeCity, OfficeState, OfficeZip, OfficePhone As String
        Dim ProviderNPI, TIN As String
        Dim OfficeName As String = ""
        ' These start empty so a missing provider or office row, or a NULL column, still leaves
        ' usable empty strings for the report fields.
        ProviderName = ""
        ProviderFirstName = ""
        ProviderLastName = ""
        OfficePhone = ""
        OfficeAddress1 = ""
        OfficeAddress2 = ""
        OfficeCity = ""
        OfficeState = ""
        OfficeZip = ""
        TIN = ""
        ProviderNPI = ""
        Dim AttestationSigned As String
        Dim ProviderAdmin As AdminPersonObjStruct
        Dim sql As String
        Dim odr As SqlClient.SqlDataReader

        ' The lists are drop-down only, so empty Text means nothing was picked and SelectedValue
        ' could not be converted by CLng.
        If cmbProvider.Text = "" Then
            MessageBox.Show("You must select a provider to get Quality Measures.")
            Exit Sub
        End If
        If cmbOffice.Text = "" Then
            MessageBox.Show("You must select an office to get Quality Measures.")
            Exit Sub
        End If
        'Get Provider related variables - tax_ein_no, npi, waiver_signed
        sql = "select tax_ein_no, npi, waiver_signed, first_name, last_name from providers where provider_id = " & CLng(cmbProvider.SelectedValue).ToString
        odr = ExecuteReader(gDBConnection1, CommandType.Text, sql)
        If odr.Read Then
            TIN = sNullToEmpty(odr(0))
            ProviderNPI = sNullToEmpty(odr(1))
            AttestationSigned = sNullToEmpty(odr(2))
            ProviderFirstName = sNullToEmpty(odr("first_name"))
            ProviderLastName = sNullToEmpty(odr("last_name"))
        End If
        odr.Close()
        'Get Office info
        sql = "select name, address1, address2, city, state, zip, phone1 from offices where office_id = " & CLng(cmbOffice.SelectedValue).ToString
        odr = ExecuteReader(gDBConnection1, CommandType.Text, sql)
        ' Only the first matching row is read, and the office details become the provider's
        ' address and phone below.
        If odr.Read Then
            OfficeName = sNullToEmpty(odr("name"))
            OfficeAddress1 = sNullToEmpty(odr("address1"))
            OfficeAddress2 = sNullToEmpty(odr("address2"))
            OfficeCity = sNullToEmpty(odr("city"))
            OfficeState = sNullToEmpty(odr("state"))
            OfficeZip = sNullToEmpty(odr("zip"))
            OfficePhone = sNullToEmpty(odr("phone1"))
        End If
        odr.Close()

        'Set QRDA details
        Provider.ProviderID = ProviderNPI
        ' The two names are joined with a space, so "Ann" and "Lee" give "Ann Lee", while a
        ' provider with neither name gives a single space.
        Provider.Name = ProviderFirstName & " " & ProviderLastName
        Provider.Phone1.Telephone = OfficePhone
        Provider.Address.OrganizationName = OfficeName
        Provider.Address.Street1 = OfficeAddress1
        Provider.Address.Street2 = OfficeAddress2
        Provider.Address.City = OfficeCity
        Provider.Address.State = OfficeState
        Provider.Address.PostalCode = OfficeZip
        ' The administrator title is always "Dr." whatever the provider record holds.
        ProviderAdmin.Title = "Dr."
        ProviderAdmin.FirstName = ProviderFirstName
        ProviderAdmin.LastName = ProviderLastName

        ' Clears the previous run's per-patient list before the measure routines run, so an
        ' earlier date range does not carry over.
        sql = "truncate table cqm_qrda1_list"
        ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
        ' The in-memory measure list is emptied along with the table, so the summary file holds
        ' only this run's measures.
        QualityMeasures.Clear()
        ' Row 0 is the header and is kept; when only the header exists the count is zero and
        ' nothing is removed.
        fgQualityMetrics.Rows.RemoveRange(1, fgQualityMetrics.Rows.Count - 1)


        ' The measure routines must run before the export block, which passes QualityMeasures on
        ' to the summary file.
        CMS50_2014()
        CMS68_2014()
        CMS69_2014()
        CMS123_2014()
        CMS127_2014()
        CMS138_2014()
        CMS139_2014()
        CMS147_2014()
        CMS165_2014()
        CMS166_2014()

        ' When the box is cleared, the measure routines above still run, but neither file is
        ' written.
        If cbSingleFile.Checked Then
            Dim creator As QDACreator
            creator = New QDACreator
            ' The dates go in as current-culture short date strings, so their text format follows
            ' the machine's regional settings.
            creator.GenerateCatIII(dtpFromDate.Value.ToShortDateString, dtpToDate.Value.ToShortDateString, Nothing, Provider, ProviderAdmin, Nothing, QualityMeasures)
            ' The summary file name is fixed, so every export targets the same file in the
            ' configured folder.
            creator.SaveCDA(SavePath & "\qrda3.xml")
            BuildQRDACat1()
        End If

    End Sub
End Class
