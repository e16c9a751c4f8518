' Computes per-provider statistics for three measures over the date range and provider chosen on
' the form, and handles the form's export, stage and grid-button clicks. Each measure function
' builds one T-SQL batch that counts the eligible items and the qualifying subset, and computes a
' percentage on the server. It then reads the single result row into its ByRef outputs, and two of
' the functions also hand back patient-list queries. Every query reads dtpFromDate, dtpToDate and
' cmbProvider directly, so those controls must hold a date range and a selected provider before
' any measure runs. The grid-button handler opens a patient list using text taken from the grid
' row.
Imports Melralin.Solutions.swfrmStandard
Imports Melralin.Solutions.swWindowControls
Imports swglobals = Melralin.Solutions.globals.swglobals
Imports swdbhelper = Melralin.Solutions.swdbhelper.dbHelper
Imports SocketTools.Ftp
Imports SocketTools.Common
Imports patient

Partial Public Class MeaningfulUseStatistics
    Inherits swfrmStandard.swfrmStandard
#Region "Meaningful Use Patient List"

    ''' <summary>
    ''' Denominator is distinct patients with a visit in the range that is credited to the selected
    ''' provider. Numerator is the subset of those patients with at least one patient_family_history
    ''' row. That row is not limited by date. The function returns True on every path, including
    ''' after a caught query exception.
    ''' </summary>
    Private Function MEASURE_FamilyHistory21(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sSQL As String
        Dim oReader As SqlClient.SqlDataReader
        ' The counters start at 0, so an empty match yields 0, 0 and 0 instead of NULLs. The
        ' temporary decimal(7,2) variables hold at most 99999.99, so a count above that would
        ' overflow when copied into them.
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) " &
                " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 " &
                " select @nEligible = count(distinct a.patient_id) " &
                " from visits a, patient b, cases c "
        ' A visit is credited to the provider in three cases: any treatment row on it names the
        ' provider; it has a treatment row with no treating provider and the case's provider
        ' matches; or it has no treatment rows and the case's provider matches. BETWEEN includes
        ' both end dates. The dates are formatted with the current culture's short date pattern,
        ' and SQL Server parses that text.
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " &
                " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
                "  " &
                "  " &
                " select @nPerformanceMet = count(distinct a.patient_id) " &
                " from visits a, patient b, cases c "
        ' The numerator repeats the denominator filter word for word and adds one condition, which
        ' keeps the numerator a subset of the denominator. Any edit to the eligibility filter must
        ' be copied here, into the earlier count and into both list queries below.
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " &
                " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
                " and exists (select * from patient_family_history where a.patient_id = patient_family_history.patient_id )" &
                " " &
                " if @nEligible > 0 and @nPerformanceMet > 0 " &
                " begin" &
                "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" &
                "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 " &
                " end " &
                " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            ' Only the final SELECT returns a result set, because assignment SELECTs produce none.
            ' The reader's first row is therefore eligible, met and rate.
            oReader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSQL)
            If oReader.Read Then
                Eligible = swglobals.intNullToEmpty(oReader(0))
                PerformanceMet = swglobals.intNullToEmpty(oReader(1))
                ' Column 2 is never NULL because @nPerformanceRate is initialised to 0.
                PerformanceRate = oReader.GetDecimal(2)
            End If
        Catch ex As Exception
            ' After a caught exception the ByRef counts keep whatever the caller passed in, and
            ' the SQL strings below are still built.
            MessageBox.Show(ex.ToString)
        Finally
            ' If ExecuteReader throws, oReader is still Nothing, and this check skips the Close.
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' These list queries are not run here. They repeat the count filters but return name and
        ' id rows, so a caller can show who was counted.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id " &
                " from visits a, patient b, cases c "
        DenominatorSQL = DenominatorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " &
                " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id " &
                " from visits a, patient b, cases c "
        NumeratorSQL = NumeratorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " &
                " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
                " and exists (select * from patient_family_history where a.patient_id = patient_family_history.patient_id )"

        Return True
    End Function
    ''' <summary>
    ''' Works like the family-history measure but counts only visits whose visit type is flagged
    ''' office_visit = 'Y'. The numerator requires a patient_note_run row for the patient, at any
    ''' date.
    ''' </summary>
    Private Function MEASURE_ElectronicNotes22(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sSQL As String
        Dim oReader As SqlClient.SqlDataReader
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) " &
                " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 " &
                " select @nEligible = count(distinct a.patient_id) " &
                " from visits a, patient b, cases c, visit_type d "
        ' The outer alias d is visit_type, but each EXISTS subquery declares its own d. Inside
        ' those subqueries d and the unqualified visit_id therefore refer to
        ' phys_exam_daily_treatments, while a.visit_id still refers to the outer visit.
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                          " and d.office_visit = 'Y'" &
                          " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id " &
                          " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                          " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                          " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
                          "  " &
                          "  " &
                          " select @nPerformanceMet = count(distinct a.patient_id) " &
                          " from visits a, patient b, cases c, visit_type d "
        ' The numerator has the same filters as the count above, including the office-visit flag,
        ' plus the patient_note_run check.
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                              " and d.office_visit = 'Y'" &
                              " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id " &
                              " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                              " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                              " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
                              " and exists (select * from patient_note_run where patient_note_run.patient_id = a.patient_id )" &
                              " " &
                              " if @nEligible > 0 and @nPerformanceMet > 0 " &
                              " begin" &
                              "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" &
                              "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 " &
                              " end " &
                              " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            oReader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSQL)
            If oReader.Read Then
                ' Columns 0 and 1 are the two counts, passed through intNullToEmpty before
                ' assignment.
                Eligible = swglobals.intNullToEmpty(oReader(0))
                PerformanceMet = swglobals.intNullToEmpty(oReader(1))
                PerformanceRate = oReader.GetDecimal(2)
            End If
        Catch ex As Exception
            ' The error is shown and the function still returns True.
            MessageBox.Show(ex.ToString)
        Finally
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' The list query mirrors the denominator count, including the visit_type join and
        ' office-visit flag.
        DenominatorSQL = "  select distinct first_name, last_name, a.patient_id " &
                        " from visits a, patient b, cases c, visit_type d "
        DenominatorSQL = DenominatorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
                                          " and d.office_visit = 'Y'" &
                                          " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id " &
                                          " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
                                          " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
                                          " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' The list query mirrors the numerator count, including the patient_note_run check.
        NumeratorSQL = "  select distinct first_name, last_name, a.patient_id " &
                    " from visits a, patient b, cases c, visit_type d "
        NumeratorSQL = NumeratorSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" &
          " and d.office_visit = 'Y'" &
          " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id " &
          " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" &
          " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " &
          " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " &
            " and exists (select * from patient_note_run where patient_note_run.patient_id = a.patient_id )"


        Return True
    End Function
    ''' <summary>
    ''' Counts communications, not patients: distinct COPY-type communication ids for patients who
    ''' have any case with the selected provider. The numerator counts those marked success = 'Y'.
    ''' NumeratorSQL and DenominatorSQL are never assigned here, so they keep the caller's values.
    ''' </summary>
    Private Function MEASURE_ElectronicCopy(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sSQL As String
        Dim oReader As SqlClient.SqlDataReader
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) " &
                " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 " &
                " select @nEligible = count(distinct a.communication_id) " &
                " from patient_communication a, cases b "
        ' A half-open range, from the start date up to but not including the day after the end
        ' date, keeps every timestamp on the end day. Example: an end date of the 10th gives a
        ' bound of midnight on the 11th. The join on patient_id alone can match several cases, and
        ' DISTINCT keeps each communication counted once.
        sSQL = sSQL & " where a.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and a.create_dt < '" & dtpToDate.Value.Date.AddDays(1).ToShortDateString & "'" &
                " and communication_type = 'COPY' and a.patient_id = b.patient_id and b.provider_id = " & cmbProvider.SelectedValue.ToString &
                "  " &
                "  " &
                " select @nPerformanceMet = count(distinct a.communication_id) " &
                " from patient_communication a, cases b "
        ' The numerator is the same filter plus success = 'Y', so met never exceeds eligible.
        sSQL = sSQL & " where a.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and a.create_dt < '" & dtpToDate.Value.Date.AddDays(1).ToShortDateString & "'" &
                " and communication_type = 'COPY' and a.patient_id = b.patient_id and b.provider_id = " & cmbProvider.SelectedValue.ToString &
                "  and success = 'Y' " &
                " " &
                " if @nEligible > 0 and @nPerformanceMet > 0 " &
                " begin" &
                "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" &
                "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 " &
                " end " &
                " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            oReader = swdbhelper.dbHelper.ExecuteReader(swglobals.gDBConnection1, CommandType.Text, sSQL)
            If oReader.Read Then
                Eligible = swglobals.intNullToEmpty(oReader(0))
                PerformanceMet = swglobals.intNullToEmpty(oReader(1))
                ' As in the other measures, the rate column starts at 0 and stays 0 unless both
                ' counts are positive.
                PerformanceRate = oReader.GetDecimal(2)
            End If
        Catch ex As Exception
            ' The error is shown, and the ByRef counts keep the caller's values.
            MessageBox.Show(ex.ToString)
        Finally
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        ' Returns True after success or a caught error.
        Return True
    End Function

    ''' <summary>
    ''' Resets the six numeric outputs to zero. The two SQL string parameters are accepted but left
    ''' unchanged.
    ''' </summary>
    Private Sub SetToZero(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer,
                          ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String)
        Eligible = 0
        PerformanceMet = 0
        Excluded = 0
        PerformancecNotMet = 0
        ReportingRate = 0
        PerformanceRate = 0
    End Sub

#End Region

#Region "Clicks"
    Private Sub pbExportMetrics_Click(sender As Object, e As EventArgs) Handles pbExportMetrics.Click
        ' Passes the grid together with the controls' displayed text (Text, not Value or
        ' SelectedValue) for the dates and provider.
        Dim oShow As New ShowReportViewer(fgMeaningfulUse, Nothing, dtpFromDate.Text, dtpToDate.Text, cmbProvider.Text, Nothing, 1)
        ' Centres the window before showing it.
        swglobals.CenterMdiWindow(oShow)
        oShow.Show()
    End Sub

    Private Sub cmbStage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStage.SelectedIndexChanged
        ' A stage change rebuilds the grid through LoadGrid.
        LoadGrid()
    End Sub

    Private Sub fgMeaningfulUse_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMeaningfulUse.CellButtonClick
        ' The value passed on is read two columns to the right of the clicked button. Example: a
        ' click in column 5 reads column 7. The title comes from column 0 of the same row.
        Dim sDate As String = CStr(fgMeaningfulUse(e.Row, e.Col + 2))
        Dim sTitle As String = CStr(fgMeaningfulUse(e.Row, 0))
        ' Only column 5 is labelled as the denominator. A button in any other column gets the
        ' numerator label.
        If e.Col = 5 Then
            sTitle = "Den: " & sTitle
        Else
            sTitle = "Num: " & sTitle
        End If
        ' The patient window receives the prefixed title and the text read from the grid cell.
        Dim oShow As New MeaningfulUsePatients(sTitle, sDate)
        swglobals.CenterMdiWindow(oShow)
        oShow.Show()
    End Sub

#End Region
End Class
