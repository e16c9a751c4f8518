' Computes four quality measures for the provider chosen in cmbProvider over the dtpFromDate to
' dtpToDate range: two tobacco screening measures, and two BMI screening measures split by age
' band. Each function builds one T-SQL batch as a string. The batch opens a cursor over qualifying
' patients, counts eligible, met and excluded patients in variables, derives the not-met count and
' a percentage rate, and ends with a single-row select. The VB code reads that row into the ByRef
' arguments, hands them with the header and XML text to InsertMetric, and reports success through
' its Boolean result. All four cursor queries use the same three-way test to attribute a visit to
' the selected provider, and every batch runs on gDBConnection1.
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals.swglobals
Imports System.text

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Eligible patients are those aged 18 or over by dbo.GetAge at the From date who have at least
    ''' two attributed visits in the range. A patient is met when any attributed visit in the range
    ''' has a quality-measures row with a non-empty smoker value. The results land in the ByRef
    ''' arguments and are recorded through InsertMetric, and the Boolean says whether the batch ran
    ''' without an exception.
    ''' </summary>
    Private Function NQF_0028a(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

        Dim sCommand As String
        ' Stays Nothing until ExecuteReader returns, which is how the Finally block tells whether
        ' there is a reader to close.
        Dim oDR As SqlDataReader

        ' 0028 Preventive Care & Screening Measure Pair: Tobacco Use
        '      Screening (2011 Denominator)
        '      Tobacco Use Screening - The percentage of patients aged 18 years and older who were
        '      screened for tobacco use one or more times within two years.

        sCommand = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), "
        ' @nTmpEligible and @nTmpPerformanceMet are decimal so that the rate division later is
        ' done in decimal. Dividing the two int counters directly would be integer division and
        ' would give 0 for any rate below 100 percent.
        sCommand = sCommand & "@nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
        ' For this measure, ReportingRate stays fixed at 100 and Excluded stays 0; only the
        ' eligible and met counters change inside the loop.
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sCommand = sCommand & " declare nqf cursor for "
        sCommand = sCommand & " select a.patient_id, count(*) "
        ' The tables are comma-joined, so each visit row is paired with its patient and its case
        ' only through the key conditions in the where clause below.
        sCommand = sCommand & " from visits a, patient b, cases e "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 18 "
        sCommand = sCommand & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        ' The three OR branches attribute a visit to the selected provider in one of three ways. A
        ' daily-treatment row names that provider; or a daily-treatment row has no treating
        ' provider and the case's provider matches; or the visit has no daily-treatment rows and
        ' the case's provider matches. A visit whose treatment rows all name other providers is
        ' not attributed, even when the case belongs to the selected provider. CLng runs while the
        ' string is built, before the Try, so a SelectedValue that cannot convert raises to the
        ' caller.
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        ' Keeping only groups with a count of two or more means a patient needs at least two
        ' attributed visits in the range. A patient with one such visit gets a count of 1 and
        ' never enters the cursor.
        sCommand = sCommand & " group by a.patient_id having count(*) >= 2 "
        sCommand = sCommand & " open nqf "
        sCommand = sCommand & " fetch next from nqf into @nPatientId, @nCount2 "
        ' @@FETCH_STATUS is 0 only while the last fetch returned a row. The loop body ends with
        ' the next fetch, so this test always sees the latest result.
        sCommand = sCommand & " while @@FETCH_STATUS = 0 "
        sCommand = sCommand & " begin "
        sCommand = sCommand & "   select @nEligible = @nEligible + 1 "
        ' Counts this patient's attributed visits in the range that have a quality-measures row
        ' with a recorded smoker value. One such visit is enough for the patient to be met.
        sCommand = sCommand & "   select @nCount = count(*) from visits a, phys_exam_quality_measures b, cases e "
        sCommand = sCommand & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sCommand = sCommand & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & "   and smoker is not null and smoker != '' "
        sCommand = sCommand & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        sCommand = sCommand & "   if @nCount > 0 select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   fetch next from nqf into @nPatientId, @nCount2 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " close nqf deallocate nqf"
        ' Not met is derived rather than counted: it is every eligible patient who did not pass
        ' the check.
        sCommand = sCommand & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        ' The guard avoids a division by zero when no patient qualified. It also leaves the rate
        ' at its initial 0 when nobody met the measure.
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Example: 3 met of 7 eligible gives 3/7, about 0.428571. That rounds to 0.4286 and times
        ' 100 gives 42.86, which fits decimal(7,2).
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        ' This is the only statement in the batch that returns rows. Its column order must match
        ' the ordinals read below.
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

        Try
            ' The whole batch, cursor included, runs as one command. Assignment selects and
            ' fetches into variables return no result sets, so the reader's first result is the
            ' final select.
            oDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            ' If no row is read, the ByRef arguments keep whatever the caller passed in. Those
            ' values are still handed to InsertMetric below.
            If oDR.Read = True Then
                Eligible = intNullToEmpty(oDR(0))
                PerformanceMet = intNullToEmpty(oDR(1))
                Excluded = intNullToEmpty(oDR(2))
                PerformancecNotMet = intNullToEmpty(oDR(3))
                ' GetDecimal is read directly because both rate variables are initialized at the
                ' start of the batch and are never null.
                ReportingRate = oDR.GetDecimal(4)
                PerformanceRate = oDR.GetDecimal(5)
            End If
        Catch ex As Exception
            ' On any error the message is shown and the function returns False without
            ' recording a metric.
            MessageBox.Show(ex.ToString)
            Return (False)
        Finally
            ' Runs on the normal path and also after the Return in the Catch. oDR is still Nothing
            ' when ExecuteReader itself threw.
            If oDR IsNot Nothing Then oDR.Close()
        End Try

        ' InsertMetric runs only when the query did not fail. Every
        ' path that reaches here returns True.
        Me.InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return (True)

    End Function

    ''' <summary>
    ''' Uses the same population as NQF_0028a: adults with two or more attributed visits in the
    ''' range. Here, though, the denominator holds only patients who had an attributed visit
    ''' recorded with one of three current-smoker values. Met patients are those with any visit in
    ''' the range marked with smoking_intervention 'Y'. Patients screened as non-smokers are counted
    ''' nowhere in this measure.
    ''' </summary>
    Private Function NQF_0028b(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

        Dim sCommand As String
        Dim oDR As SqlDataReader

        ' 0028 Preventive Care & Screening Measure Pair: Tobacco Use
        '      Screening (2012 Denominator)
        '      Tobacco Use Screening - The percentage of patients aged 18 years or older who were screened for 
        '      tobacco use and who received cessation counseling intervention if identified as a tobacco user.

        sCommand = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), "
        sCommand = sCommand & "@nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
        ' As in NQF_0028a, Excluded stays 0 and ReportingRate stays 100.
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sCommand = sCommand & " declare nqf cursor for "
        sCommand = sCommand & " select a.patient_id, count(*) "
        sCommand = sCommand & " from visits a, patient b, cases e "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 18"
        sCommand = sCommand & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        sCommand = sCommand & " group by a.patient_id having count(*) >= 2 "
        sCommand = sCommand & " open nqf "
        sCommand = sCommand & " fetch next from nqf into @nPatientId, @nCount2 "
        sCommand = sCommand & " while @@FETCH_STATUS = 0 "
        sCommand = sCommand & " begin "
        ' Unlike NQF_0028a, this loop does not increment the eligible counter for every cursor
        ' row. The counter is raised only after this count finds a current-smoker visit.
        sCommand = sCommand & "   select @nCount = count(*) from visits a, phys_exam_quality_measures b, cases e "
        sCommand = sCommand & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sCommand = sCommand & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' The smoker value must equal one of these three strings as the database's collation
        ' compares them. Any other recorded status, including an empty one, leaves the patient out
        ' of the denominator.
        sCommand = sCommand & "   and smoker in ('Current every day smoker','Current some day smoker','Smoker, current status unknown') "
        sCommand = sCommand & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        sCommand = sCommand & "   if @nCount > 0 "
        sCommand = sCommand & "   begin "
        sCommand = sCommand & "       select @nEligible = @nEligible + 1 "
        ' This second count reuses @nCount, overwriting the smoker count, which is no longer
        ' needed. It joins only visits and quality measures and applies no provider test. An
        ' intervention recorded on any of the patient's visits in the range therefore counts, even
        ' a different visit from the one with the smoker status.
        sCommand = sCommand & "       select @nCount = count(*) from visits a, phys_exam_quality_measures b "
        sCommand = sCommand & "       where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sCommand = sCommand & "       and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & "       and smoking_intervention = 'Y' "
        ' Example: a current smoker with two visits in the range, where only the later visit has
        ' smoking_intervention 'Y', is counted as met.
        sCommand = sCommand & "       if @nCount > 0 select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   end "
        sCommand = sCommand & "   fetch next from nqf into @nPatientId, @nCount2 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " close nqf deallocate nqf"
        ' Because Eligible here holds only smokers, not met means smokers without a recorded
        ' intervention.
        sCommand = sCommand & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Example: 4 smokers, 1 with an intervention, gives 1/4 = 0.25, then 0.2500 times 100 =
        ' 25.00.
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

        Try
            oDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            ' As in NQF_0028a, the ByRef values are left unchanged when no row comes back.
            If oDR.Read = True Then
                Eligible = intNullToEmpty(oDR(0))
                PerformanceMet = intNullToEmpty(oDR(1))
                Excluded = intNullToEmpty(oDR(2))
                PerformancecNotMet = intNullToEmpty(oDR(3))
                ReportingRate = oDR.GetDecimal(4)
                PerformanceRate = oDR.GetDecimal(5)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return (False)
        Finally
            ' Closes the reader on both the success and the failure path.
            If oDR IsNot Nothing Then oDR.Close()
        End Try

        ' Recorded the same way as in NQF_0028a, with an empty third argument.
        Me.InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return (True)

    End Function

    ''' <summary>
    ''' BMI screening for patients 65 and over with at least one attributed visit. The most recent
    ''' attributed BMI from six months before the From date through the To date decides the result: excluded if
    ''' an exclusion is recorded, met if the BMI is normal or follow-up is 'Y'.
    ''' </summary>
    Private Function NQF_0421_1(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

        ' 0421 Preventive Care & Screening Measure Pair: Body Mass Index (BMI) screening and Follow-up (2012 Denominator)
        '      Population Criteria:
        '      Summary of Population Criteria
        '          Initial Patient Population = all patients aged 65 years and older.
        '          Denominator = equals Initial Patient Population.
        '          Denominator Exclusions = Patients who refuse to participate or あmedical reason
        '      Patient's who are moderately or severely demented are not expected to be able to comprehend or participate in 
        '      weight reduction programs.
        '      Numerator = Patients with a documented BMI during the current encounter or during the previous six months AND, 
        '      when the most recent BMI is outside of normal parameters, a follow-up plan is documented

        Dim sCommand As String
        ' Assigned only by ExecuteReader, so the Finally test relies on it still being Nothing if
        ' that call fails.
        Dim oDR As SqlDataReader
        ' Start of the BMI look-back window, six months before the From date, so a BMI taken
        ' before the reporting range can still count. AddMonths keeps the day of the month where
        ' it exists and otherwise uses the last day of the target month.
        Dim dtDate As DateTime = (dtpFromDate.Value).AddMonths(-6)

        sCommand = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), "
        sCommand = sCommand & "@nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @nBMI decimal(7,2), @WeightFollowUp varchar(3), "
        sCommand = sCommand & "@nAge int, @sWeightExclusion varchar(50) "
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sCommand = sCommand & " declare nqf cursor for "
        ' Selecting distinct patient id and age gives one cursor row per patient. The age depends
        ' only on the birth date and the fixed From date. A single attributed visit in the range
        ' is enough here, unlike the two the tobacco measures require.
        sCommand = sCommand & " select distinct a.patient_id, dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') "
        sCommand = sCommand & " from visits a, patient b, cases e "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' dbo.GetAge is evaluated at the From date, not at each visit's date, so the cut-off does
        ' not move within the range.
        sCommand = sCommand & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 65"
        sCommand = sCommand & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        sCommand = sCommand & " "
        sCommand = sCommand & " open nqf "
        sCommand = sCommand & " fetch next from nqf into @nPatientId, @nAge "
        sCommand = sCommand & " while @@FETCH_STATUS = 0 "
        sCommand = sCommand & " begin "
        sCommand = sCommand & "   select @nEligible = @nEligible + 1 "
        ' The reset matters because an assignment select that matches no row leaves the variables
        ' unchanged. Without it, a patient with no BMI would inherit the previous patient's
        ' values. With it, such a patient has a BMI of 0 and an empty follow-up, passes no met
        ' branch, and ends up in not met.
        sCommand = sCommand & "   select @nBMI = 0, @WeightFollowUp = '', @sWeightExclusion = '' "
        ' A vital_bmi_score that does not fit decimal(5,2), that is 1000 or more, raises a
        ' conversion error. That error stops the whole batch and reaches the Catch.
        sCommand = sCommand & "   select @nBMI = convert(decimal(5,2),vital_bmi_score), @WeightFollowUp = weight_follow_up, @sWeightExclusion = weight_exclusion from visits a, phys_exam_quality_measures b, cases e "
        sCommand = sCommand & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        ' The latest date is taken across this patient's BMI visits in the window that are
        ' attributed to this provider, and the outer query applies the same provider test. If several
        ' rows match that date, the values come from whichever row is assigned last.
        sCommand = sCommand & "   and visit_date = (select max(visit_date) from visits a, phys_exam_quality_measures b, cases e where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        ' The six-month window and the non-null BMI test apply only inside this subquery. When the
        ' patient has no matching visit, max returns null, the visit_date comparison matches
        ' nothing, and the reset values stand.
        sCommand = sCommand & "   and visit_date between '" & dtDate.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & "   and vital_bmi_score is not null "
        sCommand = sCommand & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))) "
        sCommand = sCommand & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        ' Exclusion is tested before BMI, so an excluded patient is never counted as met. Eligible
        ' is reduced by each exclusion, so an excluded patient is not part of PerformanceNotMet,
        ' which is Eligible minus PerformanceMet.
        sCommand = sCommand & "   if @sWeightExclusion is not null and @sWeightExclusion != ''"
        sCommand = sCommand & "       select @nExcluded = @nExcluded + 1, @nEligible = @nEligible - 1"
        ' Branch order with numbers: a BMI of 27.5 is met without follow-up; 21.9 with follow-up
        ' 'Y' is met; 30.0 with 'N' is not met. A null follow-up compares as unknown, so it never
        ' equals 'Y'.
        sCommand = sCommand & "   else if @nBMI >= 22 and @nBMI < 30 "
        sCommand = sCommand & "       select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   else if @nBMI < 22 and @WeightFollowUp = 'Y' "
        sCommand = sCommand & "       select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   else if @nBMI >= 30 and @WeightFollowUp = 'Y' "
        sCommand = sCommand & "       select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   fetch next from nqf into @nPatientId, @nAge "
        sCommand = sCommand & " end "
        sCommand = sCommand & " close nqf deallocate nqf"
        ' Example: 10 patients in the cursor, 2 of them excluded and 5 met, gives Eligible 8 and
        ' not met 3. The rate is 5/8 = 0.625, shown as 62.50, and Excluded is returned as 2.
        sCommand = sCommand & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' The rate uses Eligible after the exclusions have been subtracted, so excluded patients
        ' raise neither part of the ratio.
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

        Try
            oDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            If oDR.Read = True Then
                ' Eligible as read here is already net of exclusions, while Excluded is reported
                ' separately.
                Eligible = intNullToEmpty(oDR(0))
                PerformanceMet = intNullToEmpty(oDR(1))
                Excluded = intNullToEmpty(oDR(2))
                PerformancecNotMet = intNullToEmpty(oDR(3))
                ReportingRate = oDR.GetDecimal(4)
                PerformanceRate = oDR.GetDecimal(5)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return (False)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try

        ' The recorded counts satisfy PerformanceMet plus PerformancecNotMet equal to Eligible,
        ' with Excluded outside that total.
        Me.InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return (True)

    End Function

    ''' <summary>
    ''' Same procedure as NQF_0421_1, for patients aged 18 through 64 at the From date. The normal
    ''' range is a BMI from 18.5 up to but not including 25, instead of 22 up to 30. The six-month
    ''' look-back, the latest-visit choice and the exclusion handling are unchanged.
    ''' </summary>
    Private Function NQF_0421_2(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

        ' 0421 Preventive Care & Screening Measure Pair: Body Mass Index (BMI) screening and Follow-up (2012 Denominator)
        '      Population Criteria:
        '      Summary of Population Criteria
        '          Initial Patient Population = all patients aged 18 - 64 years .
        '          Denominator = equals Initial Patient Population.
        '          Denominator Exclusions = Patients who refuse to participate or あmedical reason
        '      Patient's who are moderately or severely demented are not expected to be able to comprehend or participate in 
        '      weight reduction programs.
        '      Numerator = Patients with a documented BMI during the current encounter or during the previous six months AND, 
        '      when the most recent BMI is outside of normal parameters, a follow-up plan is documented

        Dim sCommand As String
        Dim oDR As SqlDataReader
        ' Same six-month look-back start as in NQF_0421_1.
        Dim dtDate As DateTime = (dtpFromDate.Value).AddMonths(-6)

        sCommand = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), "
        sCommand = sCommand & "@nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @nBMI decimal(7,2), @WeightFollowUp varchar(3), "
        sCommand = sCommand & "@nAge int, @sWeightExclusion varchar(50) "
        sCommand = sCommand & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sCommand = sCommand & " declare nqf cursor for "
        sCommand = sCommand & " select distinct a.patient_id, dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') "
        sCommand = sCommand & " from visits a, patient b, cases e "
        sCommand = sCommand & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' Both bounds are inclusive, so a patient aged 64 falls here and one aged 65 falls in
        ' NQF_0421_1. Patients under 18 are in neither measure.
        sCommand = sCommand & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 18 and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 64"
        sCommand = sCommand & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        sCommand = sCommand & " "
        sCommand = sCommand & " open nqf "
        sCommand = sCommand & " fetch next from nqf into @nPatientId, @nAge "
        sCommand = sCommand & " while @@FETCH_STATUS = 0 "
        sCommand = sCommand & " begin "
        sCommand = sCommand & "   select @nEligible = @nEligible + 1 "
        ' Reset per patient for the same reason as in NQF_0421_1: a patient without a BMI in the
        ' window keeps a BMI of 0 and lands in not met.
        sCommand = sCommand & "   select @nBMI = 0, @WeightFollowUp = '', @sWeightExclusion = '' "
        sCommand = sCommand & "   select @nBMI = convert(decimal(5,2),vital_bmi_score), @WeightFollowUp = weight_follow_up, @sWeightExclusion = weight_exclusion "
        sCommand = sCommand & "   from visits a, phys_exam_quality_measures b, cases e "
        sCommand = sCommand & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        ' As in NQF_0421_1, the subquery picks the latest attributed visit date with a BMI in the
        ' window, and a null result matches no row.
        sCommand = sCommand & "   and visit_date = (select max(visit_date) from visits a, phys_exam_quality_measures b, cases e where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sCommand = sCommand & "   and visit_date between '" & dtDate.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sCommand = sCommand & "   and vital_bmi_score is not null "
        sCommand = sCommand & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))) "
        sCommand = sCommand & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sCommand = sCommand & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & CLng(cmbProvider.SelectedValue).ToString & "))"
        sCommand = sCommand & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ") "
        sCommand = sCommand & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & CLng(cmbProvider.SelectedValue).ToString & ")) "
        ' Exclusion is checked first here as well, and excluded patients are also removed from
        ' Eligible, so they are not counted in PerformanceNotMet.
        sCommand = sCommand & "       if @sWeightExclusion is not null and @sWeightExclusion != ''"
        sCommand = sCommand & "           select @nExcluded = @nExcluded + 1, @nEligible = @nEligible - 1"
        ' Examples: a BMI of 24.99 is met without follow-up; 25.00 needs follow-up 'Y'; 18.4 with
        ' 'Y' is met; 18.4 with an empty follow-up is not met.
        sCommand = sCommand & "       else if @nBMI >= 18.5 and @nBMI < 25 "
        sCommand = sCommand & "           select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "       else if @nBMI < 18.5 and @WeightFollowUp = 'Y' "
        sCommand = sCommand & "           select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "       else if @nBMI >= 25 and @WeightFollowUp = 'Y' "
        sCommand = sCommand & "           select @nPerformanceMet = @nPerformanceMet + 1 "
        sCommand = sCommand & "   fetch next from nqf into @nPatientId, @nAge "
        sCommand = sCommand & " end "
        sCommand = sCommand & " close nqf deallocate nqf"
        ' Not met and the rate are derived exactly as in NQF_0421_1, from Eligible after
        ' exclusions.
        sCommand = sCommand & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sCommand = sCommand & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sCommand = sCommand & " begin"
        sCommand = sCommand & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sCommand = sCommand & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sCommand = sCommand & " end "
        sCommand = sCommand & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

        Try
            oDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sCommand)
            If oDR.Read = True Then
                ' The columns are read in the same order as the final select in the batch.
                Eligible = intNullToEmpty(oDR(0))
                PerformanceMet = intNullToEmpty(oDR(1))
                Excluded = intNullToEmpty(oDR(2))
                PerformancecNotMet = intNullToEmpty(oDR(3))
                ReportingRate = oDR.GetDecimal(4)
                PerformanceRate = oDR.GetDecimal(5)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return (False)
        Finally
            ' Closes the reader whether the batch succeeded or failed.
            If oDR IsNot Nothing Then oDR.Close()
        End Try

        ' Recorded the same way as the other three measures, with an empty third argument.
        Me.InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return (True)

    End Function

End Class
