Imports Melralin.Solutions.swfrmStandard
Imports System.Windows.Forms
Imports Melralin.Solutions.Globals
Imports System.Data.SqlClient
Imports Melralin.Solutions.swWindowControls
Imports System.Text
Imports Melralin.Solutions.swglobals
Imports C1.Win.C1FlexGrid
Imports Melralin.Solutions.swdbhelper

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MeaningfulUseStatistics))
        Me.SwGroupBox3 = New Melralin.Solutions.swWindowControls.swGroupBox
        Me.cmbStage = New Melralin.Solutions.swWindowControls.swComboBox
        Me.SwLabel21 = New Melralin.Solutions.swWindowControls.swLabel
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
        Me.fgMeaningfulUse = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.pnlStandard.SuspendLayout()
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SwGroupBox3.SuspendLayout()
        CType(Me.fgMeaningfulUse, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStandard
        '
        Me.pnlStandard.Controls.Add(Me.pbExportMetrics)
        Me.pnlStandard.Controls.Add(Me.pbGetMetrics)
        Me.pnlStandard.Size = New System.Drawing.Size(80, 587)
        Me.pnlStandard.Controls.SetChildIndex(Me.swButtonClose, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbGetMetrics, 0)
        Me.pnlStandard.Controls.SetChildIndex(Me.pbExportMetrics, 0)
        '
        'SwGroupBox3
        '
        Me.SwGroupBox3.Controls.Add(Me.cmbStage)
        Me.SwGroupBox3.Controls.Add(Me.SwLabel21)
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
        Me.SwGroupBox3.Size = New System.Drawing.Size(844, 88)
        Me.SwGroupBox3.TabIndex = 78
        Me.SwGroupBox3.TabStop = False
        Me.SwGroupBox3.Text = "Date Range"
        '
        'cmbStage
        '
        Me.cmbStage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStage.Location = New System.Drawing.Point(512, 23)
        Me.cmbStage.Name = "cmbStage"
        Me.cmbStage.Size = New System.Drawing.Size(296, 28)
        Me.cmbStage.TabIndex = 81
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
        Me.SwLabel21.Location = New System.Drawing.Point(438, 25)
        Me.SwLabel21.Name = "SwLabel21"
        Me.SwLabel21.Size = New System.Drawing.Size(69, 23)
        Me.SwLabel21.TabIndex = 80
        Me.SwLabel21.Text = "Stage:"
        Me.SwLabel21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel21.ZControlId = 0
        '
        'cmbOffice
        '
        Me.cmbOffice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOffice.Location = New System.Drawing.Point(512, 56)
        Me.cmbOffice.Name = "cmbOffice"
        Me.cmbOffice.Size = New System.Drawing.Size(296, 28)
        Me.cmbOffice.TabIndex = 79
        Me.cmbOffice.Visible = False
        Me.cmbOffice.ZColumnName = "office_id"
        Me.cmbOffice.ZComboBoxId = 6
        Me.cmbOffice.ZControlId = 0
        Me.cmbOffice.ZDataType = "Number"
        Me.cmbOffice.ZIsKey = False
        Me.cmbOffice.ZTableName = Nothing
        '
        'SwLabel14
        '
        Me.SwLabel14.BackColor = System.Drawing.Color.Transparent
        Me.SwLabel14.Location = New System.Drawing.Point(438, 58)
        Me.SwLabel14.Name = "SwLabel14"
        Me.SwLabel14.Size = New System.Drawing.Size(56, 23)
        Me.SwLabel14.TabIndex = 78
        Me.SwLabel14.Text = "Office:"
        Me.SwLabel14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SwLabel14.Visible = False
        Me.SwLabel14.ZControlId = 0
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
        Me.cmbProvider.ZControlId = 0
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
        Me.SwLabel13.ZControlId = 0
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
        Me.dtpFromDate.ZControlId = 0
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
        Me.lblTo.ZControlId = 0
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
        Me.lblFrom.ZControlId = 0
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
        Me.dtpToDate.ZControlId = 0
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
        Me.pbGetMetrics.Text = "Get Stats"
        Me.pbGetMetrics.ZControlId = 0
        '
        'pbExportMetrics
        '
        Me.pbExportMetrics.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbExportMetrics.Location = New System.Drawing.Point(8, 208)
        Me.pbExportMetrics.Name = "pbExportMetrics"
        Me.pbExportMetrics.Size = New System.Drawing.Size(64, 64)
        Me.pbExportMetrics.TabIndex = 15
        Me.pbExportMetrics.Text = "Print Stats"
        Me.pbExportMetrics.ZControlId = 0
        '
        'fgMeaningfulUse
        '
        Me.fgMeaningfulUse.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgMeaningfulUse.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgMeaningfulUse.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgMeaningfulUse.ColumnInfo = resources.GetString("fgMeaningfulUse.ColumnInfo")
        Me.fgMeaningfulUse.ExtendLastCol = True
        Me.fgMeaningfulUse.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgMeaningfulUse.Location = New System.Drawing.Point(88, 104)
        Me.fgMeaningfulUse.Name = "fgMeaningfulUse"
        Me.fgMeaningfulUse.Rows.Count = 1
        Me.fgMeaningfulUse.Rows.DefaultSize = 25
        Me.fgMeaningfulUse.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgMeaningfulUse.ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always
        Me.fgMeaningfulUse.Size = New System.Drawing.Size(844, 477)
        Me.fgMeaningfulUse.StyleInfo = resources.GetString("fgMeaningfulUse.StyleInfo")
        Me.fgMeaningfulUse.TabIndex = 82
        '
        'MeaningfulUseStatistics
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.ClientSize = New System.Drawing.Size(944, 587)
        Me.Controls.Add(Me.fgMeaningfulUse)
        Me.Controls.Add(Me.SwGroupBox3)
        Me.Name = "MeaningfulUseStatistics"
        Me.Text = "Meaningful Use Statistics"
        Me.Controls.SetChildIndex(Me.pnlStandard, 0)
        Me.Controls.SetChildIndex(Me.SwGroupBox3, 0)
        Me.Controls.SetChildIndex(Me.fgMeaningfulUse, 0)
        Me.pnlStandard.ResumeLayout(False)
        CType(Me.myDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SwGroupBox3.ResumeLayout(False)
        CType(Me.fgMeaningfulUse, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

    ''' <summary>
    ''' Reads the meaningful-use setup table into four flags on the form, then fills the statistics
    ''' grid's header and rows. The flags are settled before the two grid loads, which run last and
    ''' in that order.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Dim dr As SqlDataReader
        ' These four column names are the ones the loop reads by name, so renaming one here but
        ' not below would make the reader throw when it looks that column up.
        Dim sql As String = "SELECT no_blood_pressure,no_height_weight,vitals_from_2_years_old, cpoe_stage_1_not_alternate FROM mu_setup"
        ' The query runs as plain text on the shared global connection, and the reader holds that
        ' connection until it is closed below.
        dr = dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sql)
        ' Flags start False and are only ever set True here. With no mu_setup row they all stay
        ' False, and with several rows any row holding "Y" turns a flag on for good.
        While dr.Read()
            ' Only an exact "Y" sets a flag; any other value, lower-case "y" included, leaves it
            ' as it was.
            If swglobals.sNullToEmpty(dr("no_blood_pressure")) = "Y" Then NotDoingBloodPressure = True
            If swglobals.sNullToEmpty(dr("no_height_weight")) = "Y" Then NotDoingHeightWeight = True
            If swglobals.sNullToEmpty(dr("vitals_from_2_years_old")) = "Y" Then VitalsFromAge2 = True
            If swglobals.sNullToEmpty(dr("cpoe_stage_1_not_alternate")) = "Y" Then CPOEMedsStage1OriginalCalc = True
        End While
        ' The reader is closed before the grid loads run, so they don't start while it is still
        ' open on the same connection.
        dr.Close()
        ' Both loads run only after every setup row has been read, so they see the final flag
        ' values.
        LoadGridHeader()
        LoadGrid()
    End Function

End Class
