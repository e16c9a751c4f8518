' Computes three vital-signs quality measures for the provider chosen in cmbProvider over the
' dtpFromDate to dtpToDate range. Each measure builds one T-SQL batch, runs it through
' ExecuteReader on gDBConnection1 and reads back a single row: eligible count, met count and
' percentage rate. Inside the batch a cursor walks each distinct patient with a matching visit and
' counts that patient's vital-sign records. Every walked patient goes into a denominator temp
' table, and a patient who qualifies also goes into a numerator temp table. The returned
' NumeratorSQL and DenominatorSQL strings select names from those # temp tables, so they can only
' find rows when run later in the same database session that ran the batch.
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.globals.swglobals
Imports System.Data.SqlClient
Imports System.Windows.Forms.DialogResult
Imports Melralin.Solutions.officeactivities.officeactivitiesCode

Partial Public Class MeaningfulUseStatistics
  Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Stage 1 Meaningful Use "

#Region " Stage 1 Meaningful Use - Core "

#End Region

#Region " Stage 1 Meaningful Use - Menu "

#End Region

#End Region

#Region " Stage 2 Meaningful Use "

#Region " Stage 2 Meaningful Use - Core"

#Region " CLINICAL QUALITY MEASURES "

    ''' <summary>
    ''' Measure A counts a patient as met when the patient has at least one attributed record with
    ''' both blood pressure parts, one with both height parts and one with weight. When
    ''' mu_setup.vitals_from_2_years_old is not 'Y', a patient younger than 3 at the start date
    ''' needs only height and weight.
    ''' </summary>
    Private Function MEASURE_VitalSigns10A(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
      Dim strSQL As String
      Dim dr As SqlClient.SqlDataReader

      'sets up variables
      strSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nHeightCount int, @nWeightCount int, @nBoodPressureCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
      strSQL = strSQL & "declare @sNotDoingBloodPressure char(1), @sNotDoingHeightWeight char(1), @sVitalsFromAge2 char(1), @nStartAge int, @dtDateOfBirth datetime  "
      strSQL = strSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
      ' If mu_setup has no rows, the variables keep their null values from declare. The next three
      ' lines then turn a null or blank flag into 'N'.
      strSQL = strSQL & " select @sNotDoingBloodPressure = no_blood_pressure, @sNotDoingHeightWeight = no_height_weight, @sVitalsFromAge2 = vitals_from_2_years_old from mu_setup "
      strSQL = strSQL & " if  @sNotDoingBloodPressure is null or @sNotDoingBloodPressure = '' select @sNotDoingBloodPressure = 'N' "
      strSQL = strSQL & " if  @sNotDoingHeightWeight is null or @sNotDoingHeightWeight = '' select @sNotDoingHeightWeight = 'N' "
      ' A missing or blank setting therefore behaves like 'N', which sends every patient through
      ' the age-dependent else branch further down.
      strSQL = strSQL & " if  @sVitalsFromAge2 is null or @sVitalsFromAge2 = '' select @sVitalsFromAge2 = 'N' "
      strSQL = strSQL & " if  @sVitalsFromAge2 = 'Y' select @nStartAge = 2 else select @nStartAge = 0"

      ' Dropping any leftover table first lets the measure run again in the same session without
      ' the create failing. It also means a rerun replaces the previous patient lists instead of
      ' adding to them.
      strSQL = strSQL & " IF object_id('tempdb..#vitals_a_den') is not null  BEGIN DROP TABLE #vitals_a_den End "
      strSQL = strSQL & " create table #vitals_a_den(patient_id int) "
      strSQL = strSQL & " IF object_id('tempdb..#vitals_a_num') is not null  BEGIN DROP TABLE #vitals_a_num End "
      strSQL = strSQL & " create table #vitals_a_num(patient_id int) "
      ' The cursor yields one row per distinct patient and birth date pair with a visit in the
      ' range. A patient with several visits is therefore walked, and counted eligible, once.
      strSQL = strSQL & " declare nqf cursor for "
      strSQL = strSQL & " select distinct a.patient_id, b.date_of_birth "
      strSQL = strSQL & " from visits a, patient b, cases c "
      ' Both dates are embedded as short-date strings, and BETWEEN includes both the start and end
      ' dates.
      strSQL = strSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
      strSQL = strSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
      ' A visit is attributed to the provider in any of three cases. A daily treatment row names
      ' the provider. A treatment row with a null treating provider exists and the case provider
      ' matches. No treatment rows exist and the case provider matches. For example, with provider
      ' 5 selected, a visit whose only treatment row names provider 7 is excluded even if its case
      ' belongs to 5.
      strSQL = strSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      strSQL = strSQL & "  "
      strSQL = strSQL & " open nqf "
      ' The usual cursor loop: fetch once before the loop, then fetch again at the end of each
      ' pass until @@FETCH_STATUS is no longer 0.
      strSQL = strSQL & " fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " while @@FETCH_STATUS = 0 "
      strSQL = strSQL & " begin "
      strSQL = strSQL & "   select @nHeightCount = 0, @nWeightCount = 0, @nBoodPressureCount = 0 "
      ' Counts blood pressure records, which need both parts non-null and non-empty. The visit
      ' attribution rule is reapplied here, but there is no visit date filter, so vitals from any
      ' attributed visit of this patient count, including visits outside the range.
      strSQL = strSQL & "   select @nBoodPressureCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != ''"
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      ' Height counts only when both feet and inches are filled. A record with feet but blank
      ' inches adds nothing.
      strSQL = strSQL & "   select @nHeightCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_height_feet is not null and vital_height_feet != '' and vital_height_inches is not null and vital_height_inches != ''"
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      ' Weight needs only the single weight column to be non-null and non-empty.
      strSQL = strSQL & "   select @nWeightCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_weight is not null and vital_weight != '' "
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      ' With 'Y', all three counts must be positive whatever the patient's age.
      strSQL = strSQL & "   if @sVitalsFromAge2 = 'Y' "
      strSQL = strSQL & "   begin "
      strSQL = strSQL & "       if @nBoodPressureCount > 0 and @nHeightCount > 0 and @nWeightCount > 0"
      strSQL = strSQL & "       begin"
      strSQL = strSQL & "           select @nPerformanceMet = @nPerformanceMet + 1 "
      strSQL = strSQL & "           insert into #vitals_a_num values (@nPatientId)"
      strSQL = strSQL & "       end "
      strSQL = strSQL & "   end "
      strSQL = strSQL & "   else "
      strSQL = strSQL & "   begin "
      ' With any other setting, blood pressure is required only when dbo.GetAge from the birth
      ' date to the start date is 3 or more. For example, a patient aged 2 with height and weight
      ' but no blood pressure is met here, but would not be met under 'Y'.
      strSQL = strSQL & "       if @nHeightCount > 0 and @nWeightCount > 0 and ((dbo.GetAge(@dtDateOfBirth, '" & dtpFromDate.Value.ToShortDateString & "') >= 3 and @nBoodPressureCount > 0) or dbo.GetAge(@dtDateOfBirth, '" & dtpFromDate.Value.ToShortDateString & "') < 3)"
      strSQL = strSQL & "       begin "
      strSQL = strSQL & "           select @nPerformanceMet = @nPerformanceMet + 1 "
      strSQL = strSQL & "           insert into #vitals_a_num values (@nPatientId)"
      strSQL = strSQL & "       end "
      strSQL = strSQL & "   end "
      ' Each walked patient is added to the denominator after the numerator check, with no
      ' exclusions. So the numerator table is always a subset of the denominator table.
      strSQL = strSQL & "   select @nEligible = @nEligible + 1 "
      strSQL = strSQL & "   insert into #vitals_a_den values (@nPatientId)"
      strSQL = strSQL & "   fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " end "
      strSQL = strSQL & " close nqf deallocate nqf"
      strSQL = strSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
      ' This guard skips the division when nothing is eligible, which also avoids dividing by
      ' zero. When no patient is met, the rate stays at its initial 0.
      strSQL = strSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
      strSQL = strSQL & " begin"
      ' The counts are copied into decimal(7,2) variables so the division is not integer division,
      ' which would give 0 for any partial rate. These variables hold values up to 99,999.99.
      strSQL = strSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
      ' Worked example: 7 met of 9 eligible gives 0.7777..., which rounds to 0.7778, times 100 is
      ' 77.78, and that fits @nPerformanceRate's two decimal places.
      strSQL = strSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
      strSQL = strSQL & " end "
      ' Variable assignments and inserts return no result sets, so this three-column row is the
      ' first and only result the reader sees.
      strSQL = strSQL & " select @nEligible, @nPerformanceMet, @nPerformanceRate"

      Try
        ' The whole batch, including the cursor and temp tables, runs as one command on
        ' gDBConnection1.
        dr = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
        If dr.Read Then
          ' Columns 0 and 1 are the eligible and met counts, read in the order the final select
          ' lists them.
          Eligible = intNullToEmpty(dr(0))
          PerformanceMet = intNullToEmpty(dr(1))
          ' The batch starts the rate at 0, so column 2 is never null when read with GetDecimal.
          PerformanceRate = dr.GetDecimal(2)
        End If
      Catch ex As Exception
        ' On any error the full exception text is shown. The ByRef outputs keep whatever values
        ' the caller passed in.
        MessageBox.Show(ex.ToString)
      Finally
        ' Closes the reader whether the read succeeded or the catch ran.
        If dr IsNot Nothing Then dr.Close()
      End Try

      'handles parts of the query that are the same regardless
      DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
      ' These strings are not executed here. They join the temp tables to patient for names, and
      ' this measure orders its lists by last name.
      DenominatorSQL = DenominatorSQL & " from #vitals_a_den a, patient b "
      DenominatorSQL = DenominatorSQL & " where a.patient_id = b.patient_id order by last_name "
      NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
      NumeratorSQL = NumeratorSQL & " from #vitals_a_num a, patient b "
      NumeratorSQL = NumeratorSQL & " where a.patient_id = b.patient_id order by last_name "

      ' True is returned on every path, including after an error message has been shown.
      Return True
    End Function

    ''' <summary>
    ''' Measure B counts a patient as met with at least one attributed record having both height
    ''' parts and one having weight. It has no blood pressure requirement and no age condition, so
    ''' the vitals_from_2_years_old setting has no effect on the result.
    ''' </summary>
    Private Function MEASURE_VitalSigns10B(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
      Dim strSQL As String
      Dim dr As SqlClient.SqlDataReader

      'sets up variables
      strSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nHeightCount int, @nWeightCount int, @nBoodPressureCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
      strSQL = strSQL & "declare @sNotDoingBloodPressure char(1), @sNotDoingHeightWeight char(1), @sVitalsFromAge2 char(1), @nStartAge int, @dtDateOfBirth datetime  "
      strSQL = strSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
      ' Reads the same mu_setup flags as measure A. Null or blank values become 'N' on the
      ' following lines.
      strSQL = strSQL & " select @sNotDoingBloodPressure = no_blood_pressure, @sNotDoingHeightWeight = no_height_weight, @sVitalsFromAge2 = vitals_from_2_years_old from mu_setup "
      strSQL = strSQL & " if  @sNotDoingBloodPressure is null or @sNotDoingBloodPressure = '' select @sNotDoingBloodPressure = 'N' "
      strSQL = strSQL & " if  @sNotDoingHeightWeight is null or @sNotDoingHeightWeight = '' select @sNotDoingHeightWeight = 'N' "
      strSQL = strSQL & " if  @sVitalsFromAge2 is null or @sVitalsFromAge2 = '' select @sVitalsFromAge2 = 'N' "
      strSQL = strSQL & " if  @sVitalsFromAge2 = 'Y' select @nStartAge = 2 else select @nStartAge = 0"

      ' Uses its own #vitals_b_* tables, separate from measure A's, so each measure's patient
      ' lists survive when both run in one session.
      strSQL = strSQL & " IF object_id('tempdb..#vitals_b_den') is not null  BEGIN DROP TABLE #vitals_b_den End "
      strSQL = strSQL & " create table #vitals_b_den(patient_id int) "
      strSQL = strSQL & " IF object_id('tempdb..#vitals_b_num') is not null  BEGIN DROP TABLE #vitals_b_num End "
      strSQL = strSQL & " create table #vitals_b_num(patient_id int) "
      ' Same patient cursor and provider attribution as measure A, with no age filter.
      strSQL = strSQL & " declare nqf cursor for "
      strSQL = strSQL & " select distinct a.patient_id, b.date_of_birth "
      strSQL = strSQL & " from visits a, patient b, cases c "
      strSQL = strSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
      strSQL = strSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
      strSQL = strSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      strSQL = strSQL & "  "
      strSQL = strSQL & " open nqf "
      strSQL = strSQL & " fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " while @@FETCH_STATUS = 0 "
      strSQL = strSQL & " begin "
      strSQL = strSQL & "   select @nHeightCount = 0, @nWeightCount = 0, @nBoodPressureCount = 0 "
      ' As in measure A, the height and weight counts span every attributed visit of the patient,
      ' not only visits inside the date range.
      strSQL = strSQL & "   select @nHeightCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_height_feet is not null and vital_height_feet != '' and vital_height_inches is not null and vital_height_inches != ''"
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      strSQL = strSQL & "   select @nWeightCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_weight is not null and vital_weight != '' "
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      ' Both counts must be positive. For example, a patient with three weight records but no
      ' complete height record stays out of the numerator.
      strSQL = strSQL & "   if  @nHeightCount > 0 and @nWeightCount > 0 "
      strSQL = strSQL & "   begin "
      strSQL = strSQL & "       select @nPerformanceMet = @nPerformanceMet + 1 "
      strSQL = strSQL & "       insert into #vitals_b_num values (@nPatientId)"
      strSQL = strSQL & "   end "
      ' Every walked patient is counted eligible and stored in the denominator, whether met or
      ' not.
      strSQL = strSQL & "   select @nEligible = @nEligible + 1 "
      strSQL = strSQL & "   insert into #vitals_b_den values (@nPatientId)"
      strSQL = strSQL & "   fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " end "
      strSQL = strSQL & " close nqf deallocate nqf"
      strSQL = strSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
      ' The same zero guard and decimal conversion as measure A. For example, 0 met of 12 eligible
      ' leaves the rate at 0, and 3 of 4 gives 75.00.
      strSQL = strSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
      strSQL = strSQL & " begin"
      strSQL = strSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
      strSQL = strSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
      strSQL = strSQL & " end "
      strSQL = strSQL & " select @nEligible, @nPerformanceMet, @nPerformanceRate"

      Try
        ' Runs the batch. Only the final select returns a row, which gives the counts and rate.
        dr = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
        If dr.Read Then
          Eligible = intNullToEmpty(dr(0))
          PerformanceMet = intNullToEmpty(dr(1))
          ' The rate is initialised to 0 in the batch, so GetDecimal always receives a value here.
          PerformanceRate = dr.GetDecimal(2)
        End If
      Catch ex As Exception
        ' Errors are shown to the user, and the outputs keep the values they had on entry.
        MessageBox.Show(ex.ToString)
      Finally
        If dr IsNot Nothing Then dr.Close()
      End Try

      'handles parts of the query that are the same regardless
      DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
      DenominatorSQL = DenominatorSQL & " from #vitals_b_den a, patient b "
      ' Unlike measure A, measure B's lists are ordered by patient id rather than by last name.
      DenominatorSQL = DenominatorSQL & " where a.patient_id = b.patient_id order by a.patient_id "
      NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
      NumeratorSQL = NumeratorSQL & " from #vitals_b_num a, patient b "
      NumeratorSQL = NumeratorSQL & " where a.patient_id = b.patient_id order by a.patient_id "

      ' Returns True on every path.
      Return True
    End Function

    ''' <summary>
    ''' Measure C admits only patients aged 3 or more at the start date. A patient is met with at
    ''' least one attributed record holding both blood pressure parts. Height and weight play no
    ''' part.
    ''' </summary>
    Private Function MEASURE_VitalSigns10C(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef PerformanceRate As Decimal, ByRef NumeratorSQL As String, ByRef DenominatorSQL As String) As Boolean
      Dim strSQL As String
      Dim dr As SqlClient.SqlDataReader

      'sets up variables
      strSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nHeightCount int, @nWeightCount int, @nBoodPressureCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
      strSQL = strSQL & "declare @sNotDoingBloodPressure char(1), @sNotDoingHeightWeight char(1), @sVitalsFromAge2 char(1), @nStartAge int, @dtDateOfBirth datetime  "
      strSQL = strSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
      ' The flags are read and defaulted as in the other measures, but nothing later in this batch
      ' branches on them.
      strSQL = strSQL & " select @sNotDoingBloodPressure = no_blood_pressure, @sNotDoingHeightWeight = no_height_weight, @sVitalsFromAge2 = vitals_from_2_years_old from mu_setup "
      strSQL = strSQL & " if  @sNotDoingBloodPressure is null or @sNotDoingBloodPressure = '' select @sNotDoingBloodPressure = 'N' "
      strSQL = strSQL & " if  @sNotDoingHeightWeight is null or @sNotDoingHeightWeight = '' select @sNotDoingHeightWeight = 'N' "
      strSQL = strSQL & " if  @sVitalsFromAge2 is null or @sVitalsFromAge2 = '' select @sVitalsFromAge2 = 'N' "
      strSQL = strSQL & " if  @sVitalsFromAge2 = 'Y' select @nStartAge = 2 else select @nStartAge = 0"

      ' Separate #vitals_c_* tables keep this measure's lists apart from measures A and B in the
      ' same session.
      strSQL = strSQL & " IF object_id('tempdb..#vitals_c_den') is not null  BEGIN DROP TABLE #vitals_c_den End "
      strSQL = strSQL & " create table #vitals_c_den(patient_id int) "
      strSQL = strSQL & " IF object_id('tempdb..#vitals_c_num') is not null  BEGIN DROP TABLE #vitals_c_num End "
      strSQL = strSQL & " create table #vitals_c_num(patient_id int) "
      strSQL = strSQL & " declare nqf cursor for "
      strSQL = strSQL & " select distinct a.patient_id, b.date_of_birth "
      strSQL = strSQL & " from visits a, patient b, cases c "
      strSQL = strSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
      strSQL = strSQL & " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id "
      ' The age filter sits in the cursor query, so a patient under 3 is left out of both the
      ' numerator and the denominator rather than counted as not met. Age is taken by dbo.GetAge
      ' at the start date, not at the visit date.
      strSQL = strSQL & " and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 3 "
      ' Same three-way provider attribution as the other measures.
      strSQL = strSQL & " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      strSQL = strSQL & "  "
      strSQL = strSQL & " open nqf "
      strSQL = strSQL & " fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " while @@FETCH_STATUS = 0 "
      strSQL = strSQL & " begin "
      strSQL = strSQL & "   select @nHeightCount = 0, @nWeightCount = 0, @nBoodPressureCount = 0 "
      ' Counts blood pressure records from any attributed visit of the patient, with no date range
      ' filter. Both parts must be non-null and non-empty.
      strSQL = strSQL & "   select @nBoodPressureCount = count(*) "
      strSQL = strSQL & "   from visits a, phy_exam_vital_men_post b, cases e "
      strSQL = strSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
      strSQL = strSQL & "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != ''"
      strSQL = strSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
      strSQL = strSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
      strSQL = strSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
      strSQL = strSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
      ' A single qualifying blood pressure record is enough for the patient to be met.
      strSQL = strSQL & "   if  @nBoodPressureCount > 0 "
      strSQL = strSQL & "   begin "
      strSQL = strSQL & "       select @nPerformanceMet = @nPerformanceMet + 1 "
      strSQL = strSQL & "       insert into #vitals_c_num values (@nPatientId)"
      strSQL = strSQL & "   end "
      ' Each patient that passed the age filter is counted eligible and stored in the denominator.
      strSQL = strSQL & "   select @nEligible = @nEligible + 1 "
      strSQL = strSQL & "   insert into #vitals_c_den values (@nPatientId)"
      strSQL = strSQL & "   fetch next from nqf into @nPatientId, @dtDateOfBirth "
      strSQL = strSQL & " end "
      strSQL = strSQL & " close nqf deallocate nqf"
      strSQL = strSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
      ' Skips the division for empty results, as in the other measures. For example, 5 met of 8
      ' eligible gives 0.625, which becomes 62.50.
      strSQL = strSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
      strSQL = strSQL & " begin"
      strSQL = strSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
      ' Rounding to four places before multiplying by 100 keeps exactly two decimal places of
      ' percentage.
      strSQL = strSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
      strSQL = strSQL & " end "
      strSQL = strSQL & " select @nEligible, @nPerformanceMet, @nPerformanceRate"

      Try
        ' Runs the batch and reads its single result row.
        dr = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)
        If dr.Read Then
          Eligible = intNullToEmpty(dr(0))
          PerformanceMet = intNullToEmpty(dr(1))
          PerformanceRate = dr.GetDecimal(2)
        End If
      Catch ex As Exception
        ' Shows the exception text, and the output arguments stay as passed.
        MessageBox.Show(ex.ToString)
      Finally
        If dr IsNot Nothing Then dr.Close()
      End Try

      'handles parts of the query that are the same regardless
      DenominatorSQL = " select distinct first_name, last_name, a.patient_id "
      ' The patient lists are ordered by patient id. They read the #vitals_c_* tables, so they
      ' must run in the same session as the batch above.
      DenominatorSQL = DenominatorSQL & " from #vitals_c_den a, patient b "
      DenominatorSQL = DenominatorSQL & " where a.patient_id = b.patient_id order by a.patient_id "
      NumeratorSQL = " select distinct first_name, last_name, a.patient_id "
      NumeratorSQL = NumeratorSQL & " from #vitals_c_num a, patient b "
      NumeratorSQL = NumeratorSQL & " where a.patient_id = b.patient_id order by a.patient_id "

      ' Returns True on every path.
      Return True
    End Function

#End Region

#End Region

#End Region

End Class
