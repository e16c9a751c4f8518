' Calculates three per-provider percentage measures over the date range chosen on the form: X-ray
' orders completed, prescriptions sent electronically, and patients with full demographics
' recorded. Each function builds one T-SQL batch that counts the eligible items and the items that
' meet the measure, then computes a rounded percentage on the server. The batch returns a single
' row, which is read into the ByRef outputs. Each function also returns two listing queries for
' the eligible and met rows. All three read the same form controls (dtpFromDate, dtpToDate,
' cmbProvider, and, for prescriptions, cmbStage) and run against gDBConnection1.
Imports melralin.solutions
Imports melralin.solutions.swww
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper.dbHelper
Imports melralin.solutions.swww.swcustomprocess
Imports System.Data.SqlClient

Partial Public Class MeaningfulUseStatistics
    Inherits melralin.solutions.swfrmStandard.swfrmStandard

#Region " Measures "

    ''' <summary>
    ''' Eligible is the number of X-ray order rows created in the range for the selected provider,
    ''' and PerformanceMet is the number of those rows whose status is 'Completed'. If the query
    ''' fails or returns no row, the ByRef outputs keep whatever values the caller passed in. The
    ''' listing SQL is still built, and the function returns True in every case.
    ''' </summary>
    Private Function MEASURE_UseCPOERad7(ByRef Eligible As Integer, _
                                   ByRef PerformanceMet As Integer, _
                                   ByRef PerformanceRate As Decimal, _
                                   ByRef NumeratorSQL As String, _
                                   ByRef DenominatorSQL As String) As Boolean

        Dim sSQL As String
        Dim SqlReader As SqlDataReader
        Dim err As Exception

        ' The decimal(7,2) temporaries exist only so the division below is not integer division.
        ' The rate is stored as decimal(7,2), which keeps two decimal places.
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "

        ' Starting @nPerformanceRate at 0 matters because the rate block below can be skipped.
        ' Without it the final select would return NULL, and GetDecimal(2) would throw.
        sSQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "

        ' count(a.patient_id) counts order rows, not distinct patients, so a patient with three
        ' X-ray orders adds three.
        sSQL += " select @nEligible = count(a.patient_id) "
        sSQL += " from patient a, patient_orders b "
        ' The range ends before the day after the end date, so orders created at any time during
        ' the last selected day fall inside it.
        sSQL += " where b.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and b.create_dt < '" & dtpToDate.Value.AddDays(1).ToShortDateString & "'"
        sSQL += " and a.patient_id = b.patient_id "
        sSQL += " and order_type = 'XRay' "
        ' SelectedValue is inserted as a bare numeric literal. It is evaluated outside the Try, so
        ' a Nothing selection throws to the caller.
        sSQL += " and b.provider_id = " & cmbProvider.SelectedValue.ToString
        sSQL += "  "
        sSQL += "  "
        ' This query uses the same filters as the eligible count plus the status test, so
        ' PerformanceMet can never exceed Eligible.
        sSQL += " select @nPerformanceMet = count(a.patient_id) "
        sSQL += " from patient a, patient_orders b "
        sSQL += " where b.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and b.create_dt < '" & dtpToDate.Value.AddDays(1).ToShortDateString & "'"
        sSQL += " and a.patient_id = b.patient_id "
        sSQL += " and order_type = 'XRay' and b.status = 'Completed'"
        sSQL += " and b.provider_id = " & cmbProvider.SelectedValue.ToString
        sSQL += " "

        ' The guard avoids dividing by zero when nothing is eligible, and when nothing is met the
        ' rate simply stays at 0. For example, 7 met of 9 eligible gives 7.00/9.00 = 0.777…, which
        ' rounds to 0.7778 and becomes 77.78 after multiplying by 100.
        sSQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL += " begin"
        ' Copying the int counts into decimal variables forces decimal division. In T-SQL, int 7 /
        ' int 9 would give 0.
        sSQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL += " end "
        sSQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            ' The variable assignments in the batch produce no result sets, so the reader's first
            ' result set is the final three-column select.
            SqlReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If SqlReader.Read Then
                Eligible = intNullToEmpty(SqlReader(0))
                PerformanceMet = intNullToEmpty(SqlReader(1))
                ' GetDecimal is safe here only because @nPerformanceRate was initialised to 0
                ' rather than left NULL.
                PerformanceRate = SqlReader.GetDecimal(2)
            End If
        Catch err
            ' Errors are reported to the user rather than thrown, and execution continues to build
            ' the listing queries.
            MessageBox.Show(err.ToString)
        Finally
            If SqlReader IsNot Nothing Then SqlReader.Close()
        End Try

        ' The listing queries repeat the count filters so the rows a user drills into match the
        ' counts. Any change to the criteria above must be made in both places.
        DenominatorSQL = " select first_name, last_name, a.patient_id, order_type, patient_order_id, b.status "
        DenominatorSQL += " from patient a, patient_orders b "
        DenominatorSQL += " where b.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and b.create_dt < '" & dtpToDate.Value.AddDays(1).ToShortDateString & "'"
        DenominatorSQL += " and a.patient_id = b.patient_id "
        DenominatorSQL += " and order_type = 'XRay' "
        DenominatorSQL += " and b.provider_id = " & cmbProvider.SelectedValue.ToString & " order by a.patient_id "

        NumeratorSQL = " select first_name, last_name, a.patient_id, order_type, patient_order_id, b.status "
        NumeratorSQL += " from patient a, patient_orders b "
        NumeratorSQL += " where b.create_dt >= '" & dtpFromDate.Value.ToShortDateString & "' and b.create_dt < '" & dtpToDate.Value.AddDays(1).ToShortDateString & "'"
        NumeratorSQL += " and a.patient_id = b.patient_id "
        NumeratorSQL += " and order_type = 'XRay' and b.status = 'Completed'"
        NumeratorSQL += " and b.provider_id = " & cmbProvider.SelectedValue.ToString & " order by a.patient_id "

        Return True

    End Function

    ''' <summary>
    ''' Eligible counts prescriptions created in the range for the selected provider that have a
    ''' completion action. PerformanceMet additionally requires a send method, and outside "Stage 1"
    ''' it also requires formulary = 'Y'. Failure handling and the True return behave as in the
    ''' X-ray measure.
    ''' </summary>
    Private Function MEASURE_TransmitPrescriptions8(ByRef Eligible As Integer, _
                                   ByRef PerformanceMet As Integer, _
                                   ByRef PerformanceRate As Decimal, _
                                   ByRef NumeratorSQL As String, _
                                   ByRef DenominatorSQL As String) As Boolean

        Dim sSQL As String
        Dim SqlReader As SqlDataReader
        Dim err As Exception

        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "

        sSQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "

        sSQL += " select @nEligible = count(*) "
        sSQL += " from patient_prescriptions d, providers e "
        ' The upper bound is the end date at 23:59, so the last selected day is included up to
        ' that minute.
        sSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        ' Prescriptions are tied to a provider through the providers table, by matching d.provider
        ' to rcopia_user_id and then filtering on provider_id.
        sSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
        ' A comparison with NULL is not true, so this test also drops rows where completion_action
        ' is NULL.
        sSQL += " and d.completion_action != '' "
        sSQL += "  "
        ' The comparison is on the exact text. Any other value, including an empty selection,
        ' takes the stricter formulary branch.
        If cmbStage.Text = "Stage 1" Then
            sSQL += " select @nPerformanceMet = count(*) "
            sSQL += " from patient_prescriptions d, providers e "
            sSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            sSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            sSQL += " and d.send_method is not null and d.send_method != '' "
            sSQL += " and d.completion_action != '' "
        Else
            sSQL += " select @nPerformanceMet = count(*) "
            sSQL += " from patient_prescriptions d, providers e "
            sSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            sSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            sSQL += " and d.send_method is not null and d.send_method != '' "
            ' formulary is unqualified here but written as d.formulary in the listing query, so
            ' the two must be kept aligned if another joined table gains that column.
            sSQL += " and d.completion_action != '' and formulary = 'Y' "
        End If
        sSQL += " "

        sSQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL += " begin"
        sSQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL += " end "
        sSQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            SqlReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If SqlReader.Read Then
                Eligible = intNullToEmpty(SqlReader(0))
                PerformanceMet = intNullToEmpty(SqlReader(1))
                PerformanceRate = SqlReader.GetDecimal(2)
            End If
        Catch err
            MessageBox.Show(err.ToString)
        Finally
            If SqlReader IsNot Nothing Then SqlReader.Close()
        End Try

        ' The denominator listing includes completion_action and send_method, so a user can see
        ' why an eligible prescription is missing from the numerator.
        DenominatorSQL = " select a.first_name, a.last_name, a.patient_id, d.completion_action, d.send_method "
        DenominatorSQL += " from patient_prescriptions d, providers e, patient a "
        DenominatorSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        DenominatorSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
        DenominatorSQL += " and d.completion_action != '' "
        DenominatorSQL += " and a.patient_id = d.patient_id  order by a.patient_id "

        ' The stage test is repeated so the numerator listing matches the count computed above.
        If cmbStage.Text = "Stage 1" Then
            NumeratorSQL = " select a.first_name, a.last_name, a.patient_id, d.completion_action, d.send_method "
            NumeratorSQL += " from patient_prescriptions d, providers e, patient a "
            NumeratorSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            NumeratorSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            NumeratorSQL += " and d.send_method is not null and d.send_method != '' "
            NumeratorSQL += " and d.completion_action != '' "
            NumeratorSQL += " and a.patient_id = d.patient_id  order by a.patient_id "
        Else
            NumeratorSQL = " select a.first_name, a.last_name, a.patient_id, d.completion_action, d.send_method "
            NumeratorSQL += " from patient_prescriptions d, providers e, patient a "
            NumeratorSQL += " where created_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
            NumeratorSQL += " and d.provider = e.rcopia_user_id and e.provider_id = " & cmbProvider.SelectedValue.ToString
            NumeratorSQL += " and d.send_method is not null and d.send_method != '' "
            NumeratorSQL += " and d.completion_action != '' and d.formulary = 'Y' "
            NumeratorSQL += " and a.patient_id = d.patient_id  order by a.patient_id "
        End If

        Return True

    End Function

    ''' <summary>
    ''' Counts distinct patients who had a visit in the range attributed to the selected provider. A
    ''' patient meets the measure when race, sex, date of birth, ethnicity and language are all
    ''' filled in. Failure handling and the True return behave as in the other measures.
    ''' </summary>
    Private Function MEASURE_RecordDemographics9(ByRef Eligible As Integer, _
                                   ByRef PerformanceMet As Integer, _
                                   ByRef PerformanceRate As Decimal, _
                                   ByRef NumeratorSQL As String, _
                                   ByRef DenominatorSQL As String) As Boolean

        Dim sSQL As String
        Dim SqlReader As SqlDataReader
        Dim err As Exception

        sSQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "

        sSQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "

        'Note: want the count of distinct patients that meet this requirement, not the count of records for each patient that meet the requirement
        sSQL += " select @nEligible = count(distinct a.patient_id) "
        sSQL += " from visits a, patient b, cases c "
        ' Unlike the other two measures, these bounds carry no time part.
        sSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        ' A visit belongs to the provider if any daily treatment row names them as treating
        ' provider. It also belongs to them if a treatment row has no treating provider and the
        ' case's provider is them, or if the visit has no treatment rows and the case's provider
        ' is them. For example, take a visit with one row by provider 5 and one row with a NULL
        ' provider, on a case owned by 8: it counts for both 5 and 8.
        sSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL += "  "
        sSQL += "  "
        ' count(distinct) means a patient with several qualifying visits still counts once, so the
        ' rate is per patient.
        sSQL += " select @nPerformanceMet = count(distinct a.patient_id) "
        sSQL += " from visits a, patient b, cases c "
        sSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL += " and b.race is not null and b.race != '' "
        sSQL += " and b.sex is not null and b.sex != '' "
        sSQL += " and b.date_of_birth is not null "
        ' An id of 0 is treated the same as NULL, meaning "not recorded", for both ethnicity and
        ' language.
        sSQL += " and b.ethnicity_id is not null and b.ethnicity_id != 0 "
        sSQL += " and b.language_id is not null and b.language_id != 0 "
        sSQL += " "

        sSQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL += " begin"
        sSQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL += " end "
        sSQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            SqlReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If SqlReader.Read Then
                Eligible = intNullToEmpty(SqlReader(0))
                PerformanceMet = intNullToEmpty(SqlReader(1))
                PerformanceRate = SqlReader.GetDecimal(2)
            End If
        Catch err
            MessageBox.Show(err.ToString)
        Finally
            If SqlReader IsNot Nothing Then SqlReader.Close()
        End Try

        ' Every selected column comes from the patient row, so distinct collapses repeated visits
        ' to one row per patient, matching count(distinct). Unlike the other listings, this one
        ' has no order by.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id, race, sex, date_of_birth, ethnicity_id, language_id "
        DenominatorSQL += " from visits a, patient b, cases c "
        DenominatorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' The numerator listing repeats all five demographic tests from the PerformanceMet count.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id, race, sex, date_of_birth, ethnicity_id, language_id "
        NumeratorSQL += " from visits a, patient b, cases c "
        NumeratorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        NumeratorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL += " and b.race is not null and b.race != '' "
        NumeratorSQL += " and b.sex is not null and b.sex != '' "
        NumeratorSQL += " and b.date_of_birth is not null "
        NumeratorSQL += " and b.ethnicity_id is not null and b.ethnicity_id != 0 "
        NumeratorSQL += " and b.language_id is not null and b.language_id != 0 "

        Return True

    End Function

#End Region

End Class
