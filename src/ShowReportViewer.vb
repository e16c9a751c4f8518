' Builds Crystal Reports documents from data already gathered in a C1FlexGrid or a ListView and
' shows them in the form's ReportViewer. The second constructor stores the grid, list, date range,
' provider, office and a report type. On Load, that type picks one of four loaders, each of which
' fills a typed dataset, sets the report's parameters, binds the dataset and hands the report to
' the viewer. The reminders loader also queries the patient table once per grid row for contact
' details. Each constructor captures the viewer's toolbar so that clicks on two of its buttons are
' written to the audit log.
Imports C1.Win.C1FlexGrid
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.globals.swglobals
Imports System.Data.SqlClient

Public Class ShowReportViewer
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' These fields are set only by the parameterized constructor. The parameterless one leaves
    ''' them Nothing and _reportType at 0, so Load shows no report.
    ''' </summary>
    Private fgDataGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private lvData As ListView
    Private fromDate, toDate, provider, officeName As String
    Private _reportType As Integer

    ''' <summary>The reportType that loads the reminders report.</summary>
    Public Enum PrintReportsType
        ''' <summary>
        ''' Only the value 4 is named here; types 1 to 3 are compared as plain literals in the Load
        ''' handler.
        ''' </summary>
        Reminders = 4
    End Enum

    Public Sub New()
        InitializeComponent()
        ' Must come after InitializeComponent, because ReportViewer and its toolbar exist only
        ' once that has run.
        AttachEventToPrintButton()
    End Sub

    Public Sub New(ByVal grid As C1FlexGrid, ByVal list As ListView, ByVal beginDate As String, ByVal endDate As String, ByVal providerName As String, _
            ByVal office As String, ByVal reportType As Integer)
        InitializeComponent()
        _reportType = reportType
        fgDataGrid = grid
        lvData = list
        fromDate = beginDate
        toDate = endDate
        provider = providerName
        officeName = office
        AttachEventToPrintButton()
    End Sub

    Private Sub ShowReportViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Values 1 to 4 each select one loader; any other value leaves the viewer with no report
        ' source.
        If _reportType = 1 Then
            LoadMeaningfulUseReport()
        ElseIf _reportType = 2 Then
            LoadQualityMeasureReport()
        ElseIf _reportType = 3 Then
            LoadPatientLists()
        ElseIf _reportType = 4 Then
            LoadPatientReminders()
        End If
    End Sub

    ''' <summary>
    ''' Each grid row after row 0 is split across five one-column tables, one per grid column. The
    ''' nth row of every table therefore comes from the same grid row.
    ''' </summary>
    Public Sub LoadMeaningfulUseReport()
        Dim mr As New MeaningfulUseReport
        Dim meaningfulUseTable As New MeaningfulUse
        Dim newRow As DataRow
        Dim param As ParameterValues = New ParameterValues
        Dim fromDateParam As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim param2 As ParameterValues = New ParameterValues
        Dim toDateParam As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim param3 As ParameterValues = New ParameterValues
        Dim providerNameParam As New CrystalDecisions.Shared.ParameterDiscreteValue

        ' Turns off constraint checking so rows can be added to the typed tables one column-table
        ' at a time.
        meaningfulUseTable.EnforceConstraints = False
        For Each r As Row In fgDataGrid.Rows
            ' Row 0 is skipped. A grid with 4 rows yields 3 rows in each of the five tables.
            If r.Index > 0 Then
                newRow = meaningfulUseTable.description.NewRow()
                newRow("value") = r.Item(0)
                meaningfulUseTable.description.AdddescriptionRow(newRow)

                newRow = meaningfulUseTable.Eligible.NewRow()
                newRow("value") = r.Item(1)
                meaningfulUseTable.Eligible.AddEligibleRow(newRow)

                newRow = meaningfulUseTable.PerformanceMet.NewRow()
                newRow("value") = r.Item(2)
                meaningfulUseTable.PerformanceMet.AddPerformanceMetRow(newRow)

                newRow = meaningfulUseTable.PerformanceRate.NewRow()
                newRow("value") = r.Item(3)
                meaningfulUseTable.PerformanceRate.AddPerformanceRateRow(newRow)

                newRow = meaningfulUseTable.Thershold.NewRow()
                newRow("value") = r.Item(4)
                meaningfulUseTable.Thershold.AddThersholdRow(newRow)
            End If

        Next
        ' Adds the image row before the dataset is bound at SetDataSource.
        AddChiroLogo(meaningfulUseTable)
        fromDateParam.Value = fromDate
        toDateParam.Value = toDate
        providerNameParam.Value = provider
        param3.Add(providerNameParam)
        param.Add(fromDateParam)
        param2.Add(toDateParam)

        ' The names must match parameters defined in the report. Each ParameterValues carries one
        ' discrete value.
        mr.DataDefinition.ParameterFields("@FromDate").ApplyCurrentValues(param)
        mr.DataDefinition.ParameterFields("@ToDate").ApplyCurrentValues(param2)
        mr.DataDefinition.ParameterFields("@Provider").ApplyCurrentValues(param3)
        mr.SetDataSource(meaningfulUseTable)
        ReportViewer.ShowGroupTreeButton = False
        ReportViewer.ReportSource = mr
    End Sub

    Public Sub LoadQualityMeasureReport()
        Dim mr As New QualityMeasuresReport
        Dim meaningfulUseTable As New MeaningfulUse
        Dim newRow As DataRow
        Dim param As ParameterValues = New ParameterValues
        Dim fromDateParam As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim param2 As ParameterValues = New ParameterValues
        Dim toDateParam As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim param3 As ParameterValues = New ParameterValues
        Dim providerNameParam As New CrystalDecisions.Shared.ParameterDiscreteValue
        Dim param4 As ParameterValues = New ParameterValues
        Dim officeNameParam As New CrystalDecisions.Shared.ParameterDiscreteValue

        meaningfulUseTable.EnforceConstraints = False
        For Each r As Row In fgDataGrid.Rows
            If r.Index > 0 Then
                newRow = meaningfulUseTable.description.NewRow()
                newRow("value") = r.Item(0)
                meaningfulUseTable.description.AdddescriptionRow(newRow)

                newRow = meaningfulUseTable.Eligible.NewRow()
                newRow("value") = r.Item(1)
                meaningfulUseTable.Eligible.AddEligibleRow(newRow)

                newRow = meaningfulUseTable.PerformanceMet.NewRow()
                newRow("value") = r.Item(2)
                meaningfulUseTable.PerformanceMet.AddPerformanceMetRow(newRow)

                newRow = meaningfulUseTable.Excluded.NewRow()
                newRow("value") = r.Item(3)
                meaningfulUseTable.Excluded.AddExcludedRow(newRow)
            End If
        Next
        officeNameParam.Value = officeName
        fromDateParam.Value = fromDate
        toDateParam.Value = toDate
        providerNameParam.Value = provider

        ' The param variables are paired in a different order than their numbers suggest: param is
        ' office, param2 provider, param3 from-date and param4 to-date. Keep these pairs and the
        ' ApplyCurrentValues calls below in step.
        param.Add(officeNameParam)
        param2.Add(providerNameParam)
        param3.Add(fromDateParam)
        param4.Add(toDateParam)

        mr.DataDefinition.ParameterFields("@OfficeName").ApplyCurrentValues(param)
        mr.DataDefinition.ParameterFields("@FromDate").ApplyCurrentValues(param3)
        mr.DataDefinition.ParameterFields("@ToDate").ApplyCurrentValues(param4)
        mr.DataDefinition.ParameterFields("@Provider").ApplyCurrentValues(param2)
        mr.SetDataSource(meaningfulUseTable)
        ReportViewer.ShowGroupTreeButton = False
        ReportViewer.ReportSource = mr
    End Sub

    ''' <summary>
    ''' Copies every list item, with no header skip, into PatientTable using subitems 0 to 4, 7 and
    ''' 8; subitems 5 and 6 are not used. Every item needs at least nine subitems or the indexing
    ''' throws.
    ''' </summary>
    Private Sub LoadPatientLists()
        Dim mr As New GeneratePatientReport
        Dim patient As New GeneratePatientDataSet
        Dim row As DataRow
        Dim param As ParameterValues = New ParameterValues
        Dim reportingDate As New CrystalDecisions.Shared.ParameterDiscreteValue

        patient.EnforceConstraints = False
        For Each lvItem As ListViewItem In lvData.Items
            row = patient.PatientTable.NewRow()
            row("patientId") = lvItem.SubItems(0).Text
            row("lastName") = lvItem.SubItems(1).Text
            row("firstName") = lvItem.SubItems(2).Text
            row("dob") = lvItem.SubItems(3).Text
            row("sex") = lvItem.SubItems(4).Text
            row("address") = lvItem.SubItems(7).Text
            row("telephone") = lvItem.SubItems(8).Text
            patient.PatientTable.AddPatientTableRow(row)
        Next
        ' Both dates must be present for the caption to be built, for example "Reporting Period:
        ' A  through  B". Otherwise the discrete value stays unset but is still added and applied.
        If fromDate <> Nothing And toDate <> Nothing Then
            reportingDate.Value = "Reporting Period:  " & fromDate & "  through  " & toDate
        End If
        param.Add(reportingDate)
        mr.DataDefinition.ParameterFields("@reportingDate").ApplyCurrentValues(param)
        mr.SetDataSource(patient)
        ReportViewer.ShowGroupTreeButton = False
        ReportViewer.ReportSource = mr
    End Sub

    ''' <summary>
    ''' Grid columns used are 2 for the patient id, 5 for contact preference, 7 and 8 for last and
    ''' first name, and 9 for the reason. One reminder row is produced per record the query returns,
    ''' so a patient with no matching record adds nothing.
    ''' </summary>
    Private Sub LoadPatientReminders()
        Dim sr As SqlDataReader
        Dim sql As String
        Dim mr As New RemindersReport
        Dim reminders As New RemindersDataSet
        Dim newRow As DataRow
        Dim param As ParameterValues = New ParameterValues
        Dim reportingDate As New CrystalDecisions.Shared.ParameterDiscreteValue

        reminders.EnforceConstraints = False
        For Each r As Row In fgDataGrid.Rows
            If r.Index > 0 Then
                'Get Patient Contact info for selected Patient
                sql = "select phone_1, address_1, zip,city,state from patient where patient_id=@patientId"
                ' Runs one parameterized query per grid row, passing the grid's id value as
                ' @patientId.
                sr = ExecuteReader(gDBConnection1, CommandType.Text, sql, New SqlParameter With {.ParameterName = "@patientId", .Value = r(2)})
                ' Finally closes the reader even if building a row throws, so it does not stay
                ' open into the next iteration.
                Try
                While sr.Read
                    newRow = reminders.remindersTable.NewRow()
                    newRow("patientId") = r(2)
                    newRow("lastName") = r(7)
                    newRow("firstName") = r(8)
                    newRow("contactPref") = r(5)
                    ' Joins street, city, state and zip with ", ". A null part becomes empty, so a
                    ' missing city gives "street, , state, zip".
                    newRow("address") = sNullToEmpty(sr("address_1")) & ", " & sNullToEmpty(sr("city")) & ", " & sNullToEmpty(sr("state")) & ", " & sNullToEmpty(sr("zip"))
                    newRow("reason") = r(9)
                    newRow("phone") = sNullToEmpty(sr("phone_1"))
                    reminders.remindersTable.AddremindersTableRow(newRow)
                End While
                Finally
                sr.Close()
                End Try
            End If
        Next
        If fromDate <> Nothing And toDate <> Nothing Then
            reportingDate.Value = "Reporting Period:  " & fromDate & "  through  " & toDate
        End If
        param.Add(reportingDate)
        mr.DataDefinition.ParameterFields("@reportingDate").ApplyCurrentValues(param)
        mr.SetDataSource(reminders)
        ReportViewer.ShowGroupTreeButton = False
        ReportViewer.ReportSource = mr
    End Sub

    ''' <summary>
    ''' Scans only the viewer's direct child controls. Assigning the match to tb attaches
    ''' tb_ButtonClick through its Handles clause. With several toolbars the last one wins; with
    ''' none, tb keeps its prior value.
    ''' </summary>
    Public Sub AttachEventToPrintButton()
        For Each x As Control In ReportViewer.Controls
            If TypeOf x Is ToolBar Then
                Me.tb = CType(x, ToolBar)
            End If
        Next

    End Sub

    Private Sub tb_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tb.ButtonClick
        ' Only the buttons at positions 5 and 6 of the captured toolbar are audited, so this
        ' depends on the viewer's toolbar layout.
        If (Me.tb.Buttons.IndexOf(e.Button) = 5) Or (Me.tb.Buttons.IndexOf(e.Button) = 6) Then
            ' The audit text always reads "Print Patient List" with the stored dates, whatever the
            ' report type.
            AuditInsert(Me.ZScreenId, gnCurrentPatientId, 0, 0, "Print Patient List " & fromDate & " " & toDate, "", "patient", "Print List", "P")
        End If
    End Sub

    ''' <summary>
    ''' Encodes a blank 160x60 bitmap as PNG into memory and adds the bytes as one row of ChiroLogo.
    ''' It is called only by the meaningful-use loader.
    ''' </summary>
    Private Sub AddChiroLogo(ByVal report As MeaningfulUse)
        ' The logo is a blank placeholder image.
        Dim logo As New IO.MemoryStream
        Using image As New Bitmap(160, 60)
            image.Save(logo, Imaging.ImageFormat.Png)
        End Using
        report.ChiroLogo.Rows.Add(logo.ToArray())
    End Sub

End Class
