' Computes two provider-level percentage measures over the form's date range: the share of the
' selected provider's patients who have a patient education record, and the share who have a
' medication reconciliation transition record marked 'Performed'. Each function builds one T-SQL
' batch from dtpFromDate, dtpToDate and cmbProvider (the education measure also reads cmbStage).
' It runs the batch on gDBConnection1 through dbHelper.ExecuteReader and reads one row of eligible
' count, met count and rate into its ByRef arguments. Each also returns two patient-list queries
' built on the same filters as the counts. The provider rule, date filter and rate arithmetic are
' repeated in every query string, so a change must be copied into each one.
#Region " Imports' "

Imports melralin.solutions.swdbhelper.dbHelper
Imports PatientWebService.patient
Imports melralin.solutions.globals.swglobals

#End Region

#Region " Class Declaration' "

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Measure 16' "

    ''' <summary>
    ''' Fills Eligible, PerformanceMet and PerformanceRate from the database and sets NumeratorSQL
    ''' and DenominatorSQL to matching patient-list queries. The list queries are built before the
    ''' database call, so they are set even when that call fails. The three numbers keep whatever
    ''' the caller passed in if the query throws or returns no row.
    ''' </summary>
    Private Function MEASURE_PatientEducation16(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

        Dim sql As String, rsEligible As SqlClient.SqlDataReader = Nothing

        ' The stage is chosen by an exact match of the combo box text against "Stage 1". Any other
        ' text, including an empty box, takes the office-visit branch below.
        If cmbStage.Text = "Stage 1" Then

            ' The counts are held as int but are copied into decimal(7,2) variables before
            ' dividing, because int divided by int in T-SQL truncates and would give 0 for any
            ' rate below 100%.
            sql = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
            sql &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
            ' A patient counts once however many qualifying visits they have, because the count is
            ' over distinct patient_id across visits joined to their patient and case rows.
            sql &= " select @nEligible = count(distinct a.patient_id) "
            sql &= " from visits a, patient b, cases c "
            sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            ' Provider attribution is checked per visit. The visit counts for the selected
            ' provider if any daily treatment row names them as treating provider. It also counts
            ' if a treatment row with no treating provider exists and the case belongs to them, or
            ' if the visit has no treatment rows at all and the case belongs to them. The selected
            ' value goes into the text as a bare, unquoted literal.
            sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            sql &= "  "
            sql &= "  "
            ' The numerator repeats the denominator's filters word for word and adds one more
            ' condition, so every patient counted here is also counted in @nEligible and the rate
            ' cannot exceed 100.
            sql &= " select @nPerformanceMet = count(distinct a.patient_id) "
            sql &= " from visits a, patient b, cases c "
            sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            ' Education is tested per patient with no date limit, so an education record from any
            ' time, even outside the selected range, makes the patient count as met.
            sql &= " and exists (select * from patient_education where patient_id = a.patient_id )"
            sql &= " "
            ' When either count is zero the block is skipped and @nPerformanceRate keeps its
            ' initial 0, so the division never sees a zero divisor.
            sql &= " if @nEligible > 0 and @nPerformanceMet > 0 "
            sql &= " begin"
            sql &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
            ' Example: 3 met of 8 eligible gives 0.375, which rounds to 0.3750 at four places and
            ' becomes 37.50 after multiplying by 100. For 2 of 3, the result rounds to 0.6667 and
            ' is stored as 66.67.
            sql &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
            sql &= " end "
            ' The batch ends with one unnamed three-column row of eligible count, met count and
            ' rate, and the reader below reads these by position.
            sql &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"

            ' The denominator list uses the same filters as the eligible count and returns one row
            ' per distinct patient name and id, sorted by last name.
            DenominatorSQL = " select distinct first_name, last_name, a.patient_id  "
            DenominatorSQL &= " from visits a, patient b, cases c "
            DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) order by last_name "

            ' The numerator list is the denominator list plus the education test, also sorted by
            ' last name.
            NumeratorSQL = " select distinct first_name, last_name, a.patient_id  "
            NumeratorSQL &= " from visits a, patient b, cases c "
            NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
            NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            NumeratorSQL &= " and exists (select * from patient_education where patient_id = a.patient_id ) order by last_name"

        Else

            ' Stages other than Stage 1 use the same counts and rate arithmetic but restrict
            ' visits to visit types flagged as office visits.
            sql = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
            sql &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
            sql &= " select @nEligible = count(distinct a.patient_id) "
            ' The outer alias d here is visit_type. Inside each exists subquery, d is rebound to
            ' phys_exam_daily_treatments, so d.treating_provider_id there refers to the treatment
            ' table.
            sql &= " from visits a, patient b, cases c, visit_type d "
            sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id "
            ' Only visits whose type has office_visit set to 'Y' are counted. A visit with no
            ' matching visit_type row is dropped by the join condition.
            sql &= " and d.office_visit = 'Y'"
            sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            sql &= "  "
            sql &= "  "
            sql &= " select @nPerformanceMet = count(distinct a.patient_id) "
            sql &= " from visits a, patient b, cases c, visit_type d "
            sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id "
            sql &= " and d.office_visit = 'Y'"
            sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            ' This is the same patient-level education test as in Stage 1, again with no date
            ' limit on the education record.
            sql &= " and exists (select * from patient_education where patient_id = a.patient_id )"
            sql &= " "
            sql &= " if @nEligible > 0 and @nPerformanceMet > 0 "
            sql &= " begin"
            sql &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
            sql &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
            sql &= " end "
            sql &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"

            ' Unlike the Stage 1 lists, these two queries have no order by clause, so rows come
            ' back in whatever order the server returns them.
            DenominatorSQL = " select distinct first_name, last_name, a.patient_id  "
            DenominatorSQL &= " from visits a, patient b, cases c, visit_type d "
            DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id "
            DenominatorSQL &= " and d.office_visit = 'Y'"
            DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "

            ' The numerator list for the office-visit branch uses the denominator list's filters
            ' plus the education test.
            NumeratorSQL = "select distinct first_name, last_name, a.patient_id  "
            NumeratorSQL &= " from visits a, patient b, cases c, visit_type d "
            NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
            NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.visit_type_id = d.visit_type_id "
            NumeratorSQL &= " and d.office_visit = 'Y'"
            NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
            NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
            NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
            NumeratorSQL &= " and exists (select * from patient_education where patient_id = a.patient_id )"

        End If

        ' The reader is opened on the shared gDBConnection1 and is closed in Finally whether or
        ' not the read succeeds.
        Try
            rsEligible = swdbhelper.dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
            ' Only the first row is read, because the batch's final select produces a single row.
            If rsEligible.Read() Then
                ' The counts pass through intNullToEmpty, while the rate is read with GetDecimal
                ' to match the decimal(7,2) type of @nPerformanceRate.
                Eligible = intNullToEmpty(rsEligible(0))
                PerformanceMet = intNullToEmpty(rsEligible(1))
                PerformanceRate = rsEligible.GetDecimal(2)
            End If

        Catch ex As Exception
            ' Any failure, from opening the reader to reading a column, is shown to the user in
            ' full and is not rethrown, so the function still returns normally.
            MessageBox.Show(ex.ToString)
        Finally
            If rsEligible IsNot Nothing Then rsEligible.Close()
        End Try

        ' True is returned on every path, including after an error, so the return value does not
        ' tell the caller whether the numbers were refreshed.
        Return True

    End Function
#End Region

#Region "Measure 17'"
    ''' <summary>
    ''' Follows the same shape as the education measure but uses a single query regardless of stage.
    ''' Both counts are further limited to patients who have a medication reconciliation transition
    ''' record by the selected provider within the range. The list queries here are built after the
    ''' database call and are still set on every path, because the exception is caught.
    ''' </summary>
    Private Function MEASURE_TransitionIn17(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean

        Dim sql As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        Dim rsEligible As SqlClient.SqlDataReader = Nothing

        sql &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        sql &= " select @nEligible = count(distinct a.patient_id) "
        sql &= " from visits a, patient b, cases c "
        sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
        sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
        sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
        ' The denominator itself is narrowed: an eligible patient needs at least one 'Medication
        ' Reconciliation' transition record by the selected provider within the range, whatever
        ' its status. Appending ' 23:59' to the end date lets transition timestamps during the
        ' final day fall inside between; for example, a record at 14:30 on the end day is
        ' included.
        sql &= " and exists (select * from patient_transition_of_care where patient_transition_of_care.patient_id = a.patient_id and transition_type = 'Medication Reconciliation' and transition_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        sql &= "  "
        ' The numerator repeats every denominator filter and tightens only the transition test, so
        ' it counts a subset of the eligible patients and the rate stays at or below 100.
        sql &= " select @nPerformanceMet = count(distinct a.patient_id) "
        sql &= " from visits a, patient b, cases c "
        sql &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
        sql &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sql &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
        sql &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        sql &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
        ' The numerator needs a 'Performed' Medication Reconciliation record by this provider.
        ' This condition checks transition_dt against the same range as the denominator.
        sql &= " and exists (select * from patient_transition_of_care where patient_transition_of_care.patient_id = a.patient_id and transition_type = 'Medication Reconciliation' and transition_status = 'Performed' and transition_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        sql &= " "
        ' This uses the same zero guard and rounding to four places before scaling as the
        ' education measure.
        sql &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        sql &= " begin"
        sql &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sql &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sql &= " end "
        sql &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            rsEligible = swdbhelper.dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sql)
            ' If the batch returns no row, the ByRef values are left as they were passed in.
            If rsEligible.Read() Then
                Eligible = intNullToEmpty(rsEligible(0))
                PerformanceMet = intNullToEmpty(rsEligible(1))
                PerformanceRate = rsEligible.GetDecimal(2)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If rsEligible IsNot Nothing Then rsEligible.Close()
        End Try


        ' The denominator list carries the eligible-count filters, including the transition test
        ' with any status. Unlike the education lists for Stage 1, it has no order by clause.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
        DenominatorSQL &= " from visits a, patient b, cases c "
        DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
        DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
        DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
        ' The transition test here must stay identical to the one in the eligible count so the
        ' listed patients match @nEligible.
        DenominatorSQL &= " and exists (select * from patient_transition_of_care where patient_transition_of_care.patient_id = a.patient_id and transition_type = 'Medication Reconciliation' and transition_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "

        ' The numerator list matches @nPerformanceMet and requires the transition record to be
        ' 'Performed'.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
        NumeratorSQL &= " from visits a, patient b, cases c "
        NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & "'"
        NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString() & "))"
        NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "
        NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString() & ")) "
        NumeratorSQL &= " and exists (select * from patient_transition_of_care where patient_transition_of_care.patient_id = a.patient_id and transition_type = 'Medication Reconciliation' and transition_status = 'Performed' and transition_dt between '" & dtpFromDate.Value.ToShortDateString() & "' and '" & dtpToDate.Value.ToShortDateString() & " 23:59' and patient_transition_of_care.provider_id = " & cmbProvider.SelectedValue.ToString() & ") "


        ' Returns True unconditionally, even when the count query failed and only the list queries
        ' were set.
        Return True

    End Function
#End Region

End Class
#End Region
