' Computes two provider-scoped measures for the form from the date pickers and the selected
' provider. Each method builds one T-SQL batch that counts the eligible set and the subset that
' meets the measure, then computes a percentage only when both counts are positive. It selects the
' three values as a single row and reads them by ordinal into ByRef outputs. Each method also
' fills two SELECT strings that list the denominator and numerator rows, which it does not run
' itself. Both methods return True even when the batch fails.
Imports System.Data.SqlClient

Imports melralin.solutions.swdbhelper
Imports melralin.solutions.globals.swglobals

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Counts distinct patients aged 13 or over, by dbo.GetAge as of the from-date, who had a visit
    ''' in the range attributed to the selected provider. The met count is the subset whose case has
    ''' a medicalhistory row with a positive snomed_ct_id.
    ''' </summary>
    Private Function MEASURE_SmokingStatus11( _
        ByRef Eligible As Integer, _
        ByRef PerformanceMet As Integer, _
        ByRef PerformanceRate As Decimal, _
        ByRef NumeratorSQL As String, _
        ByRef DenominatorSQL As String _
    ) As Boolean

        Dim dr As SqlClient.SqlDataReader = Nothing
        ' The Tmp variables are decimal because T-SQL int/int truncates (2/3 = 0). Copying the
        ' counts into these decimals before dividing keeps the fraction.
        Dim sSQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        'Eligible
        sSQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        ' Counting distinct patient_id makes a patient with several visits or cases count once.
        sSQL &= " select @nEligible = count(distinct a.patient_id) "
        sSQL &= " from visits a, patient b, cases c "
        ' Unlike the lab measure, no time is appended to the upper date bound here.
        sSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        sSQL &= " and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 13"
        ' A visit is attributed to the provider in three cases: a daily treatment names the
        ' provider; a treatment has no treating provider and the case provider matches; or the
        ' visit has no treatment rows and the case provider matches.
        sSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL &= "  "
        'Performance Met
        sSQL &= " select @nPerformanceMet = count(distinct a.patient_id) "
        ' The inner join to medicalhistory keeps only patients whose visited case has at least one
        ' history row.
        sSQL &= " from visits a, patient b, cases c, medicalhistory m "
        sSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and c.case_id = m.case_id "
        sSQL &= " and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 13"
        sSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL &= " and m.snomed_ct_id is not null and m.snomed_ct_id > 0 "
        sSQL &= " "
        ' When either count is zero the rate stays at its initial 0, and the division never runs
        ' with a zero eligible count.
        sSQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL &= " begin"
        sSQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' The rate is rounded to four places and then multiplied by 100. For example, 2 met of 3
        ' eligible gives 0.666666, which rounds to 0.6667 and becomes 66.67 in decimal(7,2).
        sSQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL &= " end "
        ' This column order (eligible, met, rate) is what the reader below reads by ordinal.
        sSQL &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dr.Read Then
                Eligible = intNullToEmpty(dr(0))
                PerformanceMet = intNullToEmpty(dr(1))
                ' GetDecimal is reached with a non-null value because the batch initialises the
                ' rate to 0.
                PerformanceRate = dr.GetDecimal(2)
            End If
        Catch ex As Exception
            ' On error the ByRef outputs keep whatever the caller passed in, and the method still
            ' returns True.
            MessageBox.Show(ex.ToString)
        Finally
            ' The reader is closed whether or not the batch succeeded.
            If dr IsNot Nothing Then dr.Close()
        End Try

        ' The *= operator is an outer join, so eligible patients whose case has no medicalhistory
        ' row still appear, with a null snomed_ct_id. Rows are distinct per patient and code, so
        ' the list can be longer than the Eligible count.
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id, m.snomed_ct_id, dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') age "
        DenominatorSQL &= " from visits a, patient b, cases c, medicalhistory m "
        DenominatorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and c.case_id *= m.case_id "
        DenominatorSQL &= " and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 13"
        DenominatorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' This uses the same filter as the met count but lists one row per distinct patient and
        ' code, so the list can be longer than PerformanceMet.
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id, m.snomed_ct_id, dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') age "
        NumeratorSQL &= " from visits a, patient b, cases c, medicalhistory m "
        NumeratorSQL &= " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and c.case_id = m.case_id "
        NumeratorSQL &= " and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 13"
        NumeratorSQL &= " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL &= " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL &= " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL &= " and m.snomed_ct_id is not null and m.snomed_ct_id > 0 "

        Return True

    End Function

    ''' <summary>
    ''' Counts order detail lines, not patients, for orders the selected provider created in the
    ''' range whose ordered item has result_type 'Y'. The met count is the subset of those lines
    ''' with a lab result created in the range.
    ''' </summary>
    Private Function MEASURE_LabResults12( _
        ByRef Eligible As Integer, _
        ByRef PerformanceMet As Integer, _
        ByRef PerformanceRate As Decimal, _
        ByRef NumeratorSQL As String, _
        ByRef DenominatorSQL As String _
    ) As Boolean

        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim sSQL As String = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        'Eligible
        sSQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "
        ' count(*) counts joined detail lines, so an order with three qualifying lines adds three.
        sSQL &= " select @nEligible = count(*) "
        sSQL &= " from patient_orders a, patient_orders_detail b, orders c "
        ' Appending " 23:59" takes in rows created on the to-date up to 23:59:00. Later seconds on
        ' that day fall outside the range.
        sSQL &= " where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        sSQL &= " and a.provider_id = " & cmbProvider.SelectedValue.ToString
        sSQL &= " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and b.order_id = c.order_id "
        sSQL &= " and c.result_type = 'Y'"
        'Performance Met
        sSQL &= " select @nPerformanceMet = count(*) "
        ' Performance counts the eligible order detail lines that have a lab result created in the
        ' range, each line once however many results it has.
        sSQL &= " from patient_orders_detail b, orders c, patient_orders d "
        sSQL &= " where d.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        sSQL &= " and d.provider_id = " & cmbProvider.SelectedValue.ToString
        ' The lab result must also be created within the range, so a result entered after the
        ' to-date does not count, even for an eligible line.
        sSQL &= " and exists (select * from patient_lab_results a where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        sSQL &= " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and a.order_id = b.order_id) and b.order_id = c.order_id "
        sSQL &= " and d.patient_id = b.patient_id and d.patient_order_id = b.patient_order_id "
        sSQL &= " and c.result_type = 'Y'"

        sSQL &= " "
        ' This uses the same zero guard and percentage rounding as the smoking measure.
        sSQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL &= " begin"
        sSQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL &= " end "
        sSQL &= " select @nEligible, @nPerformanceMet, @nPerformanceRate"
        Try
            dr = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dr.Read Then
                Eligible = intNullToEmpty(dr(0))
                PerformanceMet = intNullToEmpty(dr(1))
                PerformanceRate = dr.GetDecimal(2)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        ' The denominator list has one row per eligible detail line. result_type is aliased
        ' numeric_value and is always 'Y' because of the filter.
        DenominatorSQL = " select first_name, last_name, a.patient_id, a.order_type, c.description, c.result_type numeric_value "
        DenominatorSQL &= " from patient_orders a, patient_orders_detail b, orders c, patient p "
        DenominatorSQL &= " where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        DenominatorSQL &= " and a.provider_id = " & cmbProvider.SelectedValue.ToString
        DenominatorSQL &= " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and b.order_id = c.order_id "
        DenominatorSQL &= " and c.result_type = 'Y' and a.patient_id = p.patient_id "

        ' This list joins patient_lab_results directly instead of using exists. A line with
        ' several results in the range therefore yields several rows, and the row count can exceed
        ' PerformanceMet.
        NumeratorSQL = " select first_name, last_name, a.patient_id, d.order_type, c.description, c.result_type numeric_value, a.lab_result_id, a.create_dt "
        NumeratorSQL &= " from patient_lab_results a, patient_orders_detail b, orders c, patient_orders d, patient p "
        NumeratorSQL &= " where a.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        NumeratorSQL &= " and d.provider_id = " & cmbProvider.SelectedValue.ToString
        NumeratorSQL &= " and d.create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59'"
        NumeratorSQL &= " and a.patient_id = b.patient_id and a.patient_order_id = b.patient_order_id and a.order_id = b.order_id and b.order_id = c.order_id "
        NumeratorSQL &= " and a.patient_id = d.patient_id and a.patient_order_id = d.patient_order_id "
        NumeratorSQL &= " and c.result_type = 'Y' and a.patient_id = p.patient_id "

        ' The return value is True on every path, so callers cannot use it to detect a failed
        ' query.
        Return True

    End Function

End Class
