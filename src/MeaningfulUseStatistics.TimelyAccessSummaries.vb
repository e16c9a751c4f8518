' Computes two meaningful-use measures for the provider and date range picked on the form, each as
' an eligible count, a met count and a percentage. Each measure function builds one T-SQL batch
' from dtpFromDate, dtpToDate and cmbProvider, runs it on gDBConnection1 through
' dbHelper.ExecuteReader, and copies the single result row into its ByRef arguments. Both
' functions use the same three-way rule to tie a visit to the provider. Both also return numerator
' and denominator SELECT text for patient listings without running it. The clinical summary
' measure also fills a temporary table, and its numerator text later reads that table.
Imports SWControls = Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.swWindowControls
Imports Melralin.Solutions.swForms
Imports Melralin.Solutions.swdbHelper
Imports Melralin.Solutions.globals
Imports System.Data
Imports System.Data.SqlClient
Imports swConstants
Imports Crystal
Imports Crystal.SwiftReportHelper
Imports melralin.WindowControlsSB

Partial Public Class MeaningfulUseStatistics
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region "Core 14B"
    ''' <summary>
    ''' Counts distinct patients seen for the selected provider in the range as eligible, and those
    ''' of them with any patient_vdt_activity row as met; GetHealthVaultStats runs first. Eligible,
    ''' PerformanceMet and PerformanceRate are written only when the batch returns a row. If the
    ''' query throws, the exception text is shown and they keep the values the caller passed in.
    ''' NumeratorSQL and DenominatorSQL are rebuilt after the query either way.
    ''' </summary>
    Private Function MEASURE_TimelyAccess14B(ByRef Eligible As Int32, ByRef PerformanceMet As Int32, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim mySQL As String
        Dim myReader As SqlDataReader

        'refresh health vault stats
        GetHealthVaultStats()

        ' The decimal(7,2) copies of the counts exist so that the rate below is worked out with
        ' decimal division rather than integer division.
        mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "
        ' These zero defaults matter: when either count is zero the rate block is skipped, and the
        ' final select then returns 0 for the rate.
        mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "

        'eligible population
        mySQL += " select @nEligible = count(distinct a.patient_id) "
        mySQL += " from visits a, patient b, cases c "
        ' ToShortDateString writes the dates as text in the current culture's short date format,
        ' and SQL Server then parses that text.
        mySQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        mySQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        ' A visit belongs to the provider when one of its daily treatment rows names that provider
        ' as treating provider. The next two branches fall back to the case's provider_id when the
        ' visit has a treatment row with no treating provider, or has no treatment rows at all.
        ' Example: a visit with one row for provider 7 on a case owned by provider 9 counts for 7.
        ' It counts for 9 only if it also has a row with a null treating provider.
        mySQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        mySQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        mySQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        mySQL += "  "
        mySQL += "  "

        'performance met
        mySQL += " select @nPerformanceMet = count(distinct a.patient_id) "
        mySQL += " from visits a, patient b, cases c "
        mySQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        mySQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        mySQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        mySQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        mySQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Met repeats every eligible filter and adds this test, so met is a subset of the eligible
        ' patients and cannot exceed that count.
        mySQL += " and exists (select * from patient_vdt_activity where patient_id = a.patient_id )"
        mySQL += " "

        mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
        mySQL += " begin"
        mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Example: eligible 8 and met 3 give 3.00 / 8.00 = 0.375, which rounds to 0.3750 and times
        ' 100 becomes 37.50 in the decimal(7,2) rate.
        mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        mySQL += " end "
        ' The column order here fixes the reader ordinals 0, 1 and 2 used below.
        mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            myReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
            If myReader.Read Then
                'Has Rows
                Eligible = intNullToEmpty(myReader(0))
                PerformanceMet = intNullToEmpty(myReader(1))
                ' Column 2 can be read with GetDecimal because @nPerformanceRate is declared
                ' decimal and starts at 0, so it is never null.
                PerformanceRate = myReader.GetDecimal(2)
            End If
        Catch oExcept As Exception
            MessageBox.Show(oExcept.ToString())
        Finally
            ' Closing in Finally releases the reader after both success and failure.
            If myReader IsNot Nothing Then myReader.Close()
        End Try


        'denominator sql
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
        ' The listing text repeats the eligible filters word for word, so any change to the
        ' population rule must be made in both places.
        DenominatorSQL += " from visits a, patient b, cases c "
        DenominatorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        'numerator sql
        NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
        ' patient_vdt_activity is joined here under alias d, and distinct collapses the repeated
        ' rows from patients with several activity rows. Inside the exists subqueries below, d
        ' refers to phys_exam_daily_treatments instead.
        NumeratorSQL += " from visits a, patient b, cases c, patient_vdt_activity d "
        NumeratorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        NumeratorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id and a.patient_id = d.patient_id"
        NumeratorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        NumeratorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        NumeratorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        NumeratorSQL += " and exists (select * from patient_vdt_activity where patient_id = a.patient_id )"


        Return True
    End Function

#End Region

#Region "Core 15"
    ''' <summary>
    ''' Eligible counts each office visit (visit_type.office_visit = 'Y') tied to the provider in
    ''' the range, so it counts visits, not patients. Met counts distinct patient and request date
    ''' pairs from successful SUMM communications that match a provider visit on the same date and
    ''' pass the stage timing test. Each match is also stored in #clinical_summary. Error handling
    ''' and the returned SQL follow the 14B pattern.
    ''' </summary>
    Private Function MEASURE_ClinicalSummaries15(ByRef Eligible As Int32, ByRef PerformanceMet As Int32, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
        Dim mySQL As String
        Dim myReader As SqlDataReader


        mySQL = "declare @nEligible int, @nPerformanceMet int, @nPerformanceRate decimal(7,2), @nPatientId int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @dtRequestDt smalldatetime, @nCount int "
        mySQL += " select @nEligible = 0, @nPerformanceMet = 0, @nPerformanceRate = 0 "

        'eligible population
        mySQL += " select @nEligible = count(a.visit_id) "
        mySQL += " from visits a, patient b, cases c, visit_type d "
        mySQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        mySQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        mySQL += " and a.visit_type_id = d.visit_type_id and d.office_visit = 'Y' "
        mySQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        mySQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        mySQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        mySQL += "  "
        mySQL += "  "

        'performance met
        mySQL += " IF object_id('tempdb..#clinical_summary') is not null  BEGIN DROP TABLE #clinical_summary End "
        mySQL += " create table #clinical_summary(patient_id int, request_dt smalldatetime) "
        ' Each distinct patient and request date among successful SUMM requests in the range is
        ' checked once. Repeated requests for the same patient and day add one to the met count.
        mySQL += " declare clinical cursor for "
        mySQL += " select distinct patient_id, request_dt "
        mySQL += " from patient_communication "
        mySQL += " where request_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        mySQL += " and success = 'Y' and communication_type = 'SUMM' "
        mySQL += "  "
        mySQL += " open clinical "
        mySQL += " fetch next from clinical into @nPatientId, @dtRequestDt "
        mySQL += " while @@FETCH_STATUS = 0 "
        mySQL += " begin "
        ' @nCount is recomputed for each cursor row. Only whether it is above zero matters, so
        ' several matching visits on that date still add just one.
        mySQL += "   select @nCount = count(*) "
        mySQL += "   from visits a, cases c "
        ' The equality test matches only visits whose visit_date equals the request_dt value
        ' exactly, including any time part.
        mySQL += "   where a.patient_id = @nPatientId and visit_date = @dtRequestDt "
        mySQL += "   and a.patient_id = c.patient_id and a.case_id = c.case_id "
        mySQL += "   and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        mySQL += "   or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        mySQL += "   or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        ' The timing test looks for any SUMM communication for the patient created in the range,
        ' up to 23:59 on the end date, with business_days of at most 3 or at most 1. Any stage
        ' text other than exactly "Stage 1" takes the one-day branch.
        If cmbStage.Text = "Stage 1" Then
            'for stage 1 within three business days
            mySQL += "   and exists (select * from patient_communication where patient_id = a.patient_id and create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and business_days <= 3 and communication_type = 'SUMM')"
        Else
            'for stage 2 in the same business day, otherwise, next working day
            mySQL += "   and exists (select * from patient_communication where patient_id = a.patient_id and create_dt between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & " 23:59' and business_days <= 1 and communication_type = 'SUMM')"
        End If

        mySQL += "   if @nCount > 0 "
        mySQL += "   begin "
        mySQL += "       select @nPerformanceMet = @nPerformanceMet + 1 "
        ' Because rows are inserted only alongside the increment, #clinical_summary holds exactly
        ' the pairs counted in @nPerformanceMet.
        mySQL += "       insert into #clinical_summary(patient_id, request_dt) values (@nPatientId, @dtRequestDt) "
        mySQL += "   end "
        mySQL += "   fetch next from clinical into @nPatientId, @dtRequestDt "
        mySQL += " end "

        ' Closing and deallocating the named cursor frees the name clinical, so the batch can
        ' declare it again on a later run in the same session.
        mySQL += " close clinical deallocate clinical"

        mySQL += " "
        mySQL += " if @nEligible > 0 and @nPerformanceMet > 0 "
        mySQL += " begin"
        mySQL += "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' This uses the same formula as 14B: for example, 5 met out of 20 eligible gives 0.2500
        ' times 100, which is 25.00.
        mySQL += "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        mySQL += " end "
        mySQL += " select @nEligible, @nPerformanceMet, @nPerformanceRate"

        Try
            myReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, mySQL)
            If myReader.Read Then
                'Has Rows
                Eligible = intNullToEmpty(myReader(0))
                PerformanceMet = intNullToEmpty(myReader(1))
                PerformanceRate = myReader.GetDecimal(2)
            End If
        Catch oExcept As Exception
            MessageBox.Show(oExcept.ToString())
        Finally
            If myReader IsNot Nothing Then myReader.Close()
        End Try

        'denominator sql
        DenominatorSQL = " select distinct first_name, last_name, a.patient_id, a.visit_date "
        ' This lists one row per patient and visit date using the eligible filters. Here
        ' visit_type is aliased d, while d inside the exists subqueries means
        ' phys_exam_daily_treatments.
        DenominatorSQL += " from visits a, patient b, cases c , visit_type d "
        DenominatorSQL += " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        DenominatorSQL += " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
        DenominatorSQL += " and a.visit_type_id = d.visit_type_id and d.office_visit = 'Y' "
        DenominatorSQL += " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        DenominatorSQL += " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        DenominatorSQL += " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "

        'numerator sql
        NumeratorSQL = " select first_name, last_name, a.patient_id, request_dt "
        ' This text reads #clinical_summary, which the batch above fills, so it returns those rows
        ' only while that temporary table still exists on the connection where the text is run.
        NumeratorSQL += " from #clinical_summary a, patient b "
        NumeratorSQL += " where a.patient_id = b.patient_id order by last_name "

        ' Returns True on every path that reaches the end, including after a caught query error.
        Return True
    End Function
#End Region


End Class
