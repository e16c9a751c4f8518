' Computes a three-level quality measure for one provider, date range and age band. It sends one
' T-SQL batch that walks patients with a pair of nested cursors and returns a single row of
' totals. The form's date pickers and provider combo box are spliced straight into that batch, so
' they must hold valid values before the call. The totals row is read back and header labels are
' chosen from the age band. Three metric rows, with .1, .2 and .3 added to the XML key, are then
' passed to InsertMetric.
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper.dbHelper
Imports System.Data.SqlClient
Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Of the ByRef arguments, only Eligible, Excluded and ReportingRate are written back to the
    ''' caller. The function returns True even when the query fails.
    ''' </summary>
    Private Function NQF_0024_1(ByVal FromAge As Integer, ByVal ToAge As Integer, ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean
        Dim SQLReader As SqlDataReader
        Dim HeaderText1 As String, HeaderText2 As String, HeaderText3 As String
        Dim Eligible1 As Integer, Eligible2 As Integer, Eligible3 As Integer
        Dim Excluded1 As Integer, Excluded2 As Integer, Excluded3 As Integer
        Dim PerformanceRate1 As Decimal, PerformanceRate2 As Decimal, PerformanceRate3 As Decimal
        Dim SQLText As String
        SQLText = "declare @nEligible int, @nPerformanceMet1 int, @nPerformanceMet2 int, @nPerformanceMet3 int, @nExcluded int, @nPerformanceNotMet1 int, @nPerformanceNotMet2 int, @nPerformanceNotMet3 int, @nReportingRate decimal(7,2), @nPerformanceRate1 decimal(7,2), @nPerformanceRate2 decimal(7,2), @nPerformanceRate3 decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nTmpEligibleRate decimal(7,2), @nTmpPerformanceMetRate decimal(7,2), @sVitalBmiScore varchar(3), @sWeightNutrition varchar(3), @sWeightExercises varchar(3), @sWeightPregnant varchar(3), @nVitalBmiScore int, @nWeightNutrition int, @nWeightExercises int, @ntmpVitalBmiScore int, @ntmpWeightNutrition int, @ntmpWeightExercises int, @ntmpEligible int "
        ' Excluded is never incremented and ReportingRate stays at 100, so those two result
        ' columns always come back as 0 and 100.
        SQLText = SQLText & " select @nEligible = 0, @nPerformanceMet1 = 0, @nPerformanceMet2 = 0, @nPerformanceMet3 = 0, @nExcluded = 0, @nPerformanceNotMet1 = 0, @nPerformanceNotMet2 = 0, @nPerformanceNotMet3 = 0, @nReportingRate = 100, @nPerformanceRate1 = 0, @nPerformanceRate2 = 0, @nPerformanceRate3 = 0 "
        SQLText = SQLText & "   select @nVitalBmiScore = 0, @nWeightNutrition = 0, @nWeightExercises = 0 "
        ' The outer cursor yields each patient once. A visit counts for the provider in one of
        ' three ways. A daily treatment row names the provider. Or daily treatment rows exist with
        ' no treating provider and the case belongs to the provider. Or the visit has no daily
        ' treatment rows and the case belongs to the provider.
        SQLText = SQLText & " declare nqf cursor for "
        SQLText = SQLText & " select distinct a.patient_id "
        SQLText = SQLText & " from visits a, patient b, cases e "
        SQLText = SQLText & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' Age is checked at both ends using dbo.GetAge. The patient must be at least FromAge on
        ' the start date and no more than ToAge on the end date.
        SQLText = SQLText & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= " & FromAge.ToString & " and dbo.GetAge(b.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') <= " & ToAge.ToString
        SQLText = SQLText & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        ' CLng turns the selected provider into a whole number before it is spliced into the text.
        ' This runs before the Try, so a conversion failure is not caught here.
        SQLText = SQLText & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        SQLText = SQLText & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        SQLText = SQLText & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        SQLText = SQLText & " "
        SQLText = SQLText & " open nqf "
        SQLText = SQLText & " fetch next from nqf into @nPatientId "
        SQLText = SQLText & " while @@FETCH_STATUS = 0 "
        SQLText = SQLText & " begin "
        SQLText = SQLText & "   select @sVitalBmiScore = null, @sWeightNutrition = null, @sWeightExercises = null "
        ' The per-patient flags and row count are reset before each patient's visits are scanned.
        SQLText = SQLText & "   select @ntmpVitalBmiScore = 0, @ntmpWeightNutrition = 0, @ntmpWeightExercises = 0, @ntmpEligible = 0, @nCount = 0 "
        ' The inner cursor reads the quality-measure row of each qualifying visit. Because of the
        ' join to phys_exam_quality_measures, visits without such a row are not seen here.
        SQLText = SQLText & "   declare nqf2 cursor for "
        SQLText = SQLText & "   select vital_bmi_score, weight_nutrition, weight_exercises, weight_pregnant "
        SQLText = SQLText & "   from visits a, phys_exam_quality_measures b, cases e "
        SQLText = SQLText & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        SQLText = SQLText & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        SQLText = SQLText & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        SQLText = SQLText & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        SQLText = SQLText & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        SQLText = SQLText & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        SQLText = SQLText & "   open nqf2 "
        SQLText = SQLText & "   fetch next from nqf2 into @sVitalBmiScore, @sWeightNutrition, @sWeightExercises, @sWeightPregnant "
        SQLText = SQLText & "   while @@FETCH_STATUS = 0 "
        SQLText = SQLText & "   begin "
        ' Rows with a non-empty weight_pregnant add nothing to eligibility or to the three flags,
        ' but they still raise @nCount. Each flag sticks: one non-empty value on any visit sets it
        ' for the whole patient.
        SQLText = SQLText & "       if @sWeightPregnant is null or @sWeightPregnant = ''"
        SQLText = SQLText & "       begin "
        SQLText = SQLText & "           if @ntmpEligible = 0 "
        SQLText = SQLText & "               select @ntmpEligible = 1 "
        SQLText = SQLText & "           if @sVitalBmiScore is not null and @sVitalBmiScore != '' "
        SQLText = SQLText & "               select @ntmpVitalBmiScore = 1 "
        SQLText = SQLText & "           if @sWeightNutrition is not null and @sWeightNutrition != '' "
        SQLText = SQLText & "               select @ntmpWeightNutrition = 1 "
        SQLText = SQLText & "           if @sWeightExercises is not null and @sWeightExercises != '' "
        SQLText = SQLText & "               select @ntmpWeightExercises = 1 "
        SQLText = SQLText & "       end "
        SQLText = SQLText & "       select @nCount = @nCount + 1 "
        SQLText = SQLText & "       fetch next from nqf2 into @sVitalBmiScore, @sWeightNutrition, @sWeightExercises, @sWeightPregnant "
        SQLText = SQLText & "   end "
        SQLText = SQLText & "   close nqf2 deallocate nqf2"
        ' A patient with no quality-measure rows still counts as eligible, with all flags 0, so
        ' that patient lands in every not-met total. A patient whose rows are all marked pregnant
        ' adds zero.
        SQLText = SQLText & "   if @nCount = 0 select @ntmpEligible = 1 "
        SQLText = SQLText & "   select @nEligible = @nEligible + @ntmpEligible "
        SQLText = SQLText & "   select @nPerformanceMet1 = @nPerformanceMet1 + @ntmpVitalBmiScore"
        ' The levels are cumulative. Level 2 needs BMI and nutrition, and level 3 adds exercises,
        ' so Met1 >= Met2 >= Met3.
        SQLText = SQLText & "   if @ntmpVitalBmiScore > 0 and @ntmpWeightNutrition > 0 "
        SQLText = SQLText & "       select @nPerformanceMet2 = @nPerformanceMet2 + 1 "
        SQLText = SQLText & "   if @ntmpVitalBmiScore > 0 and @ntmpWeightNutrition > 0 and @ntmpWeightExercises > 0 "
        SQLText = SQLText & "       select @nPerformanceMet3 = @nPerformanceMet3 + 1 "
        SQLText = SQLText & "   fetch next from nqf into @nPatientId "
        SQLText = SQLText & " end "
        SQLText = SQLText & " close nqf deallocate nqf"
        ' Not-met is simply eligible minus met, because no exclusions are subtracted.
        SQLText = SQLText & " select @nPerformanceNotMet1 = @nEligible - @nPerformanceMet1 "
        SQLText = SQLText & " select @nPerformanceNotMet2 = @nEligible - @nPerformanceMet2 "
        SQLText = SQLText & " select @nPerformanceNotMet3 = @nEligible - @nPerformanceMet3 "
        ' Each rate is guarded against a zero denominator and stays 0 when nothing is met. The
        ' counts are copied into decimal(7,2) variables so the division is not integer division.
        ' Example: 8 eligible and 3 met gives 3/8 = 0.375, rounded to 4 places, times 100 = 37.50.
        SQLText = SQLText & " if @nEligible > 0 and @nPerformanceMet1 > 0 "
        SQLText = SQLText & " begin"
        SQLText = SQLText & "   select @nTmpEligibleRate = @nEligible, @nTmpPerformanceMetRate = @nPerformanceMet1"
        SQLText = SQLText & "   select @nPerformanceRate1 = round(@nTmpPerformanceMetRate / @nTmpEligibleRate,4) * 100 "
        SQLText = SQLText & " end "
        SQLText = SQLText & " if @nEligible > 0 and @nPerformanceMet2 > 0 "
        SQLText = SQLText & " begin"
        SQLText = SQLText & "   select @nTmpEligibleRate = @nEligible, @nTmpPerformanceMetRate = @nPerformanceMet2"
        SQLText = SQLText & "   select @nPerformanceRate2 = round(@nTmpPerformanceMetRate / @nTmpEligibleRate,4) * 100 "
        SQLText = SQLText & " end "
        SQLText = SQLText & " if @nEligible > 0 and @nPerformanceMet3 > 0 "
        SQLText = SQLText & " begin"
        SQLText = SQLText & "   select @nTmpEligibleRate = @nEligible, @nTmpPerformanceMetRate = @nPerformanceMet3"
        SQLText = SQLText & "   select @nPerformanceRate3 = round(@nTmpPerformanceMetRate / @nTmpEligibleRate,4) * 100 "
        SQLText = SQLText & " end "
        ' The reader below depends on this column order: 0 eligible, 1-3 met per level, 4
        ' excluded, 5-7 not met per level, 8 reporting rate, 9-11 performance rates.
        SQLText = SQLText & " select @nEligible, @nPerformanceMet1, @nPerformanceMet2, @nPerformanceMet3, @nExcluded, @nPerformanceNotMet1, @nPerformanceNotMet2, @nPerformanceNotMet3, @nReportingRate, @nPerformanceRate1, @nPerformanceRate2, @nPerformanceRate3"
        Try
            SQLReader = ExecuteReader(gDBConnection1, CommandType.Text, SQLText)
            ' Only the first row is read. If none comes back, the outputs keep their earlier or
            ' default values.
            If SQLReader.Read Then
                Eligible = intNullToEmpty(SQLReader.Item(0))
                ' Despite their names, Eligible1-3 receive the per-level met counts from columns
                ' 1-3.
                Eligible1 = intNullToEmpty(SQLReader.Item(1))
                Eligible2 = intNullToEmpty(SQLReader.Item(2))
                Eligible3 = intNullToEmpty(SQLReader.Item(3))
                Excluded = intNullToEmpty(SQLReader.Item(4))
                ' Despite their names, Excluded1-3 receive the per-level not-met counts from
                ' columns 5-7.
                Excluded1 = intNullToEmpty(SQLReader.Item(5))
                Excluded2 = intNullToEmpty(SQLReader.Item(6))
                Excluded3 = intNullToEmpty(SQLReader.Item(7))
                ' GetDecimal is called without a null check because these variables are set to
                ' numbers before the final select.
                ReportingRate = SQLReader.GetDecimal(8)
                PerformanceRate1 = SQLReader.GetDecimal(9)
                PerformanceRate2 = SQLReader.GetDecimal(10)
                PerformanceRate3 = SQLReader.GetDecimal(11)
            End If
        Catch ex As Exception
            ' Errors are shown to the user and then swallowed. Execution goes on to InsertMetric
            ' with whatever values were set before the failure.
            MessageBox.Show(ex.ToString)
        Finally
            ' SQLReader is still Nothing if ExecuteReader threw, which is why it is checked here.
            If SQLReader IsNot Nothing Then SQLReader.Close()
        End Try
        ' Labels are assigned only for the age bands 2-17, 2-11 and 12-17. Any other pair leaves
        ' the three header strings as Nothing.
        If FromAge = 2 And ToAge = 17 Then
            HeaderText1 = "NQF 0024 Pop 1.1"
            HeaderText2 = "NQF 0024 Pop 1.2"
            HeaderText3 = "NQF 0024 Pop 1.3"
        Else
            If FromAge = 2 And ToAge = 11 Then
                HeaderText1 = "NQF 0024 Pop 2.1"
                HeaderText2 = "NQF 0024 Pop 2.2"
                HeaderText3 = "NQF 0024 Pop 2.3"
            Else
                If FromAge = 12 And ToAge = 17 Then
                    HeaderText1 = "NQF 0024 Pop 3.1"
                    HeaderText2 = "NQF 0024 Pop 3.2"
                    HeaderText3 = "NQF 0024 Pop 3.3"
                End If
            End If
        End If
        ' One metric is written per level. All three share the eligible, excluded and
        ' reporting-rate totals, but each gets its own met count and performance rate.
        InsertMetric(HeaderText1, XMLText & ".1", "", Eligible, Eligible1, Excluded, Excluded1, ReportingRate, PerformanceRate1)
        InsertMetric(HeaderText2, XMLText & ".2", "", Eligible, Eligible2, Excluded, Excluded2, ReportingRate, PerformanceRate2)
        InsertMetric(HeaderText3, XMLText & ".3", "", Eligible, Eligible3, Excluded, Excluded3, ReportingRate, PerformanceRate3)
        Return True
    End Function

End Class
