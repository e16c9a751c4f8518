' Computes two reporting measures for one provider over the date range chosen on the form, each as
' an eligible count, a count meeting the measure and a percentage. Each function reads the stage,
' provider and date controls and concatenates them into one T-SQL batch. The batch fills three
' variables and selects them as a single row, which is read back through dbHelper.ExecuteReader on
' gDBConnection1. Each function also hands back two query strings that list the patients behind
' the denominator and the numerator; it builds them but does not run them. The provider rule and
' the percentage step are repeated in every query text, so a change to either has to be made in
' each copy.
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.globals.swglobals

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Patient-reminder measure. The batch counts distinct patients twice from the same visit,
    ''' patient and case join: once with the stage and provider rules for the denominator, and once
    ''' adding a joined reminder row for the numerator. The three numeric ByRef outputs are set only
    ''' when the batch returns a row, while the two SQL strings are set on every call.
    ''' </summary>
    Private Function MEASURE_PatientReminders13(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        ' Declared outside the Try so that the Finally block can test and close it even when
        ' ExecuteReader throws before assigning it.
        Dim sdr As SqlClient.SqlDataReader = Nothing

        ' Zeroing the variables first means the rate stays 0 when the division block at the end of
        ' the batch is skipped.
        Dim strSQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) " & _
                                " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 " & _
                                " select @nEligible = count(distinct a.patient_id) " & _
                                " from visits a, patient b, cases c " & _
                                " where a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                                " and (b.status is null or b.status = 'Active') "
        ' Any stage text other than "Stage 1" takes the two-visit rules. The eligible count covers
        ' every active patient of the provider who passes the stage rule, with no visit-date filter.
        If cmbStage.Text = "Stage 1" Then
            ' Stage 1 keeps patients whose GetAge value at the from date is 5 or less, or at the
            ' to date is 65 or more. The dates are inlined as short-date text, so the server has
            ' to accept the client's short-date format.
            strSQL &= " and (dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 5 or dbo.GetAge(b.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') >= 65)"
        Else
            ' The EXISTS wraps an aggregate filtered by HAVING, so it is true only when the
            ' patient has at least two visits dated after the day 24 months before the from date.
            ' With fewer visits the HAVING removes the single count row, and the patient is
            ' dropped.
            strSQL &= " and exists (select count(*) from visits v2 where v2.patient_id = a.patient_id and v2.visit_date > '" & dtpFromDate.Value.AddMonths(-24).ToShortDateString & "' having count(*) >= 2 )"
        End If

        ' A visit counts for the chosen provider in three cases: a daily-treatment row for that
        ' visit names the provider; or one of its treatment rows has no treating provider and the
        ' case belongs to the provider; or the visit has no treatment rows and the case belongs to
        ' the provider. With no provider selected, SelectedValue.ToString throws before any query
        ' runs.
        strSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        strSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        strSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' The numerator count joins patient_reminders_status as d. Its stage, reminder and
        ' provider conditions are added per branch below rather than shared.
        strSQL &= "  " & _
                  "  " & _
                  " select @nPerformanceMet = count(distinct a.patient_id) " & _
                  " from visits a, patient b, cases c, patient_reminders_status d " & _
                  " where a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                  " and (b.status is null or b.status = 'Active') "

        If cmbStage.Text = "Stage 1" Then
            ' A Done reminder counts when communication_dt falls between the from date and 23:59
            ' on the to date. Appending the time keeps reminders logged during the last day, which
            ' a bare date would cut off at its midnight start.
            strSQL &= " and a.patient_id = d.patient_id and d.action = 'Done' and d.communication_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59" & "'"
            strSQL &= " and (dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 5 or dbo.GetAge(b.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') >= 65 )"
            ' Inside these subqueries the alias d names phys_exam_daily_treatments and hides the
            ' outer reminders alias d, so the provider test reads the treatment table.
            strSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            strSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            strSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        Else
            strSQL &= " and exists (select count(*) from visits v2 where v2.patient_id = a.patient_id and v2.visit_date > '" & dtpFromDate.Value.AddMonths(-24).ToShortDateString & "' having count(*) >= 2 )"
            ' Stages other than 1 also require communicate_by_preference = 'Y' on the reminder
            ' row. A Done reminder without that flag therefore counts in the Stage 1 numerator but
            ' not here.
            strSQL &= " and a.patient_id = d.patient_id and d.action = 'Done' and d.communicate_by_preference = 'Y' and d.communication_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59" & "'"
            strSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            strSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            strSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        End If
        ' The rate is computed only when both counts are positive. The ints are first copied into
        ' decimal(7,2) variables because int divided by int in T-SQL truncates to 0. Example: 3
        ' met of 8 eligible gives 0.375, which rounds to 0.3750 at 4 places and becomes 37.50
        ' after multiplying by 100.
        strSQL &= " " + _
                  " if @nEligible > 0 and @nPerformanceMet > 0 " & _
                  " begin" & _
                  "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" & _
                  "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 " & _
                  " end " & _
                  " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        ' The denominator listing mirrors the eligibility conditions of the first count, so its
        ' patients are the ones behind @nEligible. The caller runs it, not this function.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id  " & _
                         " from visits a, patient b, cases c " & _
                         " where a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                         " and (b.status is null or b.status = 'Active') "
        ' This stage test must stay identical to the one in the count batch, or the listing and
        ' @nEligible diverge.
        If cmbStage.Text = "Stage 1" Then
            DenominatorSQL &= " and (dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 5 or dbo.GetAge(b.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') >= 65)"
        Else
            DenominatorSQL &= " and exists (select count(*) from visits v2 where v2.patient_id = a.patient_id and v2.visit_date > '" + dtpFromDate.Value.AddMonths(-24).ToShortDateString + "' having count(*) >= 2 )"
        End If
        ' This is the same three-way provider rule as in the counts, with d again naming the
        ' treatment table inside each subquery.
        DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' The listing adds d.action to the select list. The filters below fix it at 'Done', so
        ' DISTINCT still gives one row per patient name and id.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id, d.action  " & _
                       " from visits a, patient b, cases c, patient_reminders_status d " & _
                       " where a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                       " and (b.status is null or b.status = 'Active') "
        ' Each branch repeats the matching numerator branch of the batch so that the listing
        ' agrees with @nPerformanceMet.
        If cmbStage.Text = "Stage 1" Then
            NumeratorSQL &= " and a.patient_id = d.patient_id and d.action = 'Done' and d.communication_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59" & "'"
            NumeratorSQL &= " and (dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 5 or dbo.GetAge(b.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') >= 65 )"
            NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        Else
            NumeratorSQL &= " and exists (select count(*) from visits v2 where v2.patient_id = a.patient_id and v2.visit_date > '" & dtpFromDate.Value.AddMonths(-24).ToShortDateString & "' having count(*) >= 2 )"
            NumeratorSQL &= " and a.patient_id = d.patient_id and d.action = 'Done' and d.communicate_by_preference = 'Y' and d.communication_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59" & "'"
            NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
            NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
            NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        End If

        Try
            ' The whole batch runs in one round trip. Only the final select produces a result set,
            ' because selects that assign to variables return none.
            sdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
            ' The batch ends with one unconditional select, so Read normally yields one row. If it
            ' yields none, the ByRef outputs keep their incoming values.
            If sdr.Read Then
                Eligible = intNullToEmpty(sdr.Item(0))
                PerformanceMet = intNullToEmpty(sdr.Item(1))
                ' Column 2 is never null because @nPerformanceRate starts at 0, so GetDecimal
                ' reads it directly, while the counts go through intNullToEmpty.
                PerformanceRate = sdr.GetDecimal(2)
            End If
        Catch ex As Exception
            ' The full exception text is shown to the user and the exception is not rethrown, so
            ' execution continues to the Finally block and the return.
            MessageBox.Show(ex.ToString)
        Finally
            ' This runs whether the read succeeded or threw. The reader is only non-null if
            ' ExecuteReader returned.
            If sdr IsNot Nothing Then sdr.Close()
        End Try

        ' The return value is True on every path, whether or not the query succeeded.
        Return True
    End Function

    ''' <summary>
    ''' Timely-access measure. Unlike the reminder measure, eligibility needs a visit dated inside
    ''' the range itself, and there is no stage branch and no active-status filter. The count query
    ''' runs before the listing strings are built.
    ''' </summary>
    Private Function MEASURE_TimelyAccess14A(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim sdr As SqlClient.SqlDataReader = Nothing

        ' Both counts apply the same visit-date range and provider rule. The performance count
        ' adds one condition: a patient_communication row for the patient, created in the range up
        ' to 23:59 on the to date, with success 'Y', type 'TIME' and a request_dt set. That row is
        ' tied only to the patient, not to any particular visit.
        Dim strSQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) " & _
                                " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 " & _
                                " select @nEligible = count(distinct a.patient_id) " & _
                                " from visits a, patient b, cases c " & _
                                " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                               " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" & _
                               " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
                               " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " & _
                                "  " & _
                                "  " & _
                                " select @nPerformanceMet = count(distinct a.patient_id) " & _
                                " from visits a, patient b, cases c " & _
                                " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                               " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" & _
                               " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
                               " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " & _
                                " and exists (select * from patient_communication where patient_id = a.patient_id and create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59" & "' and success = 'Y' and communication_type = 'TIME' and request_dt is not null)" & _
                                " " + _
                                " if @nEligible > 0 and @nPerformanceMet > 0 " & _
                                " begin" & _
                                "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" & _
                                "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 " & _
                                " end " & _
                                " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            sdr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
            ' Reading follows the same order as in the reminder measure: the counts first, then
            ' the rate, which the batch has already zeroed when it is not computed.
            If sdr.Read Then
                Eligible = intNullToEmpty(sdr.Item(0))
                PerformanceMet = intNullToEmpty(sdr.Item(1))
                PerformanceRate = sdr.GetDecimal(2)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If sdr IsNot Nothing Then sdr.Close()
        End Try

        ' The denominator listing repeats the eligibility conditions of the first count without
        ' the percentage batch.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id " & _
                       " from visits a, patient b, cases c " & _
                       " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                       " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " & _
                      " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" & _
                      " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
                      " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' Joining patient_communication as d with only the patient match gives one row per
        ' distinct communication_type the patient has, not only 'TIME', for patients who pass the
        ' EXISTS. Inside the provider subqueries, d again names phys_exam_daily_treatments.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id, d.communication_type " & _
                       " from visits a, patient b, cases c, patient_communication d " & _
                       " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'" & _
                       " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.patient_id = d.patient_id " & _
                      " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))" & _
                      " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") " & _
                      " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) " & _
                       " and exists (select * from patient_communication where patient_id = a.patient_id and create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "' and success = 'Y' and communication_type = 'TIME' and request_dt is not null)"

        ' As in the reminder measure, True is returned on every path, and both listing strings are
        ' set even after a failed count query.
        Return True
    End Function

End Class
