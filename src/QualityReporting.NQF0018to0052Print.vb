' Computes four patient-quality measures for the provider chosen in cmbProvider over the
' dtpFromDate to dtpToDate range, and prints the collected results. Each NQF function builds one
' T-SQL batch. A cursor walks the distinct qualifying patients, and per-patient queries decide
' whether each patient meets the measure. The batch returns a single row of counts and rates,
' which is copied into the ByRef outputs and passed to InsertMetric. The functions read the form's
' date and provider controls directly, so those must hold values before any call. SetToZero can
' reset the outputs between measures, and the print handler hands the grid and filter captions to
' a report viewer.
Option Strict Off
Imports system.text
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper.dbhelper
Imports System.Data.SqlClient
Imports Melralin.Solutions.Reports
Imports patient.swPatientsData
Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Counts patients with a 401-family diagnosis on an attributed visit in range, aged 17 to 84
    ''' at the start date. A patient meets the measure when their latest in-range blood pressure
    ''' reading is below 140/90. This is the only measure function that returns False on a database
    ''' error.
    ''' </summary>
    Private Function NQF_0018(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean
        Dim sSQL As String

        Dim dReader As SqlDataReader

        ' @nTmpEligible and @nTmpPerformanceMet are decimal so the rate division is not integer
        ' division, which would give 0 for any partial rate.
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nVitalPart1 int, @nVitalPart2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
        ' Nothing later in the batch changes @nExcluded or @nReportingRate, so they come back as 0
        ' and 100.
        sSQL = sSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sSQL = sSQL & " declare nqf cursor for "
        sSQL = sSQL & " select distinct a.patient_id "
        sSQL = sSQL & " from visits a, phys_exam_diagnosis b, diagnostic_codes c, patient d, cases e "
        sSQL = sSQL & " where a.visit_id = b.visit_id and b.diagnostic_id = c.diagnostic_id and "
        sSQL = sSQL & " c.code in ('401','401.0', '401.1', '401.9') "
        ' BETWEEN includes both ends, so visits on the from and to dates both count.
        sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' Age comes from dbo.GetAge at the from date, and both bounds are inclusive: a patient who
        ' is 17 or 84 on that date qualifies.
        sSQL = sSQL & " and a.patient_id = d.patient_id and dbo.GetAge(d.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 17 and dbo.GetAge(d.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') <= 84"
        sSQL = sSQL & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        ' A visit belongs to the provider in three cases. A treatment row names the provider.
        ' Treatment rows exist with a null provider and the case's provider matches. The visit has
        ' no treatment rows and the case's provider matches. The same three-way test is repeated
        ' in every per-patient query that filters by provider.
        sSQL = sSQL & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & " open nqf "
        sSQL = sSQL & " fetch next from nqf into @nPatientId "
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        ' The cursor yields each patient once, so the eligible count is a count of distinct
        ' patients, not visits.
        sSQL = sSQL & "   select @nEligible = @nEligible + 1 "
        ' These sentinels survive when the next SELECT finds no row, because a T-SQL assignment
        ' SELECT over zero rows leaves variables unchanged. 500 fails the below-140/90 test, so a
        ' patient with no usable reading counts as not met.
        sSQL = sSQL & "   select @nVitalPart1 = 500, @nVitalPart2 = 500 "
        ' If several rows share the latest date, the variables end up with the values of whichever
        ' row the server processes last. A stored reading that cannot convert to int makes the
        ' batch fail, so the method returns False.
        sSQL = sSQL & "   select @nVitalPart1 = convert(int,vital_bp_part1), @nVitalPart2 = convert(int,vital_bp_part2) "
        sSQL = sSQL & "   from visits a, phys_exam_quality_measures b, cases e "
        sSQL = sSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != ''"
        ' The subquery picks the patient's latest dated reading with no provider filter. If that
        ' reading came from another provider's visit, the outer query finds no row and the
        ' sentinel 500 stays, so the patient is not met.
        sSQL = sSQL & "   and visit_date = (select max(visit_date) from visits a, phys_exam_quality_measures b where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != '')  "
        sSQL = sSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Both parts must be strictly below the limits. 139/89 is met, while 140/80 or 130/90 is
        ' not.
        sSQL = sSQL & "   if @nVitalPart1 < 140 and @nVitalPart2 < 90 select @nPerformanceMet = @nPerformanceMet + 1 "
        sSQL = sSQL & "   fetch next from nqf into @nPatientId "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close nqf deallocate nqf"
        ' Every eligible patient who did not meet the measure is counted as not met, since nothing
        ' is ever excluded.
        sSQL = sSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        ' This guard avoids dividing by zero when no patient qualified. When nobody met the
        ' measure, the rate also stays at its initial 0.
        sSQL = sSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL = sSQL & " begin"
        sSQL = sSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        ' Example: 2 met of 3 eligible gives 0.666..., which rounds to 0.6667 and becomes 66.67
        ' after multiplying by 100. Likewise 3 of 8 gives 37.50.
        sSQL = sSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL = sSQL & " end "
        ' The column order here must match the ordinals read below: 0 to 3 are counts, and 4 and 5
        ' are the decimal rates.
        sSQL = sSQL & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"
        Try
            ' On any error the message is shown, no metric row is recorded and the method
            ' returns False.
            dReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            ' If no row comes back, the ByRef outputs keep whatever values the caller passed in,
            ' and InsertMetric records those.
            If dReader.Read Then
                With dReader
                    Eligible = intNullToEmpty(.Item(0))
                    PerformanceMet = intNullToEmpty(.Item(1))
                    Excluded = intNullToEmpty(.Item(2))
                    PerformancecNotMet = intNullToEmpty(.Item(3))
                    ' GetDecimal works here because both rate columns are declared decimal(7,2) in
                    ' the batch.
                    ReportingRate = .GetDecimal(4)
                    PerformanceRate = .GetDecimal(5)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            Return False
        Finally
            ' The Finally block closes the reader on both paths, including the error path that
            ' returns False.
            If dReader IsNot Nothing Then dReader.Close()
        End Try
        ' This runs only after a successful read or an empty result. The third argument is empty
        ' for this measure.
        InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)
        Return True
    End Function
    ''' <summary>
    ''' Eligible patients are those aged at least 17 on the day before the from date, with an
    ''' attributed visit of a type other than -5. The window runs from one year before the from date
    ''' to the to date. nNumerator1 counts eligible patients recorded as smokers on an attributed
    ''' visit. PerformanceMet counts smokers with any smoking discussion in the window. Errors are
    ''' only displayed, so the method always returns True.
    ''' </summary>
    Private Function NQF_0027(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean
        Dim sSQL As String
        Dim nNumerator1 As Integer
        Dim dReader As SqlDataReader

        ' @nNumerator1 is the extra seventh result column, holding the count of smokers
        ' identified.
        sSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @nNumerator1 int"
        sSQL = sSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0, @nNumerator1 = 0 "
        sSQL = sSQL & " declare nqf cursor for "
        sSQL = sSQL & " select distinct a.patient_id"
        sSQL = sSQL & " from visits a, patient b, cases e "
        ' The window reaches back a full year. A range starting on the first of a month begins on
        ' the same day one year earlier.
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.AddYears(-1).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' Age here is measured on the day before the from date, not on the from date itself as in
        ' the other measures.
        sSQL = sSQL & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 17"
        sSQL = sSQL & " and a.patient_id = e.patient_id and a.case_id = e.case_id and a.visit_type_id != -5 "
        sSQL = sSQL & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & " open nqf "
        sSQL = sSQL & " fetch next from nqf into @nPatientId "
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   select @nEligible = @nEligible + 1 "
        sSQL = sSQL & "   select @nCount = count(*) from visits a, phys_exam_quality_measures b, cases e "
        sSQL = sSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and visit_date between '" & dtpFromDate.Value.AddYears(-1).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' These are exact string matches. Any other spelling or status stored in smoker does not
        ' count as a smoker.
        sSQL = sSQL & "   and smoker in ('Current every day smoker','Current some day smoker','Smoker, current status unknown') "
        sSQL = sSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Only patients identified as smokers are checked for a discussion, so PerformanceMet can
        ' never exceed @nNumerator1.
        sSQL = sSQL & "   if @nCount > 0 "
        sSQL = sSQL & "   begin "
        sSQL = sSQL & "       select @nNumerator1 = @nNumerator1 + 1 "
        ' This count has no provider filter and no cases join. A discussion recorded at any visit
        ' of the patient in the window counts.
        sSQL = sSQL & "       select @nCount = count(*) from visits a, phys_exam_quality_measures b "
        sSQL = sSQL & "       where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "       and visit_date between '" & dtpFromDate.Value.AddYears(-1).ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & "       and smoking_discussion = 'Y' "
        sSQL = sSQL & "       if @nCount > 0 select @nPerformanceMet = @nPerformanceMet + 1 "
        sSQL = sSQL & "   end "
        sSQL = sSQL & "   fetch next from nqf into @nPatientId "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close nqf deallocate nqf"
        sSQL = sSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sSQL = sSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL = sSQL & " begin"
        sSQL = sSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL = sSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL = sSQL & " end "
        sSQL = sSQL & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate, @nNumerator1"
        Try
            dReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dReader.Read Then
                With dReader
                    Eligible = intNullToEmpty(.Item(0))
                    PerformanceMet = intNullToEmpty(.Item(1))
                    Excluded = intNullToEmpty(.Item(2))
                    PerformancecNotMet = intNullToEmpty(.Item(3))
                    ReportingRate = .GetDecimal(4)
                    PerformanceRate = .GetDecimal(5)
                    ' The seventh column exists only in this batch. Reading ordinal 6 elsewhere
                    ' would fail.
                    nNumerator1 = intNullToEmpty(.Item(6))
                End With
            End If
        Catch ex As Exception
            ' There is no Return here, unlike NQF_0018. Execution falls through to InsertMetric
            ' with whatever values were read before the error, or with the caller's original
            ' values.
            MessageBox.Show(ex.ToString)
        Finally
            If dReader IsNot Nothing Then dReader.Close()
        End Try
        ' The first metric treats smokers identified as the met count, and eligible patients minus
        ' smokers as not met. It passes -1 in the rate position instead of a computed rate.
        InsertMetric(HeaderText, XMLText, "", Eligible, nNumerator1, Excluded, Eligible - nNumerator1, ReportingRate, -1)
        ' The second metric is added only when at least one discussion was found. Its header gains
        ' ".2" and XMLText moves to the third argument. Its rate is relative to all eligible
        ' patients, not to smokers. Example: 10 eligible, 4 smokers, 3 discussed gives a rate of
        ' 30.00 and 7 not met.
        If PerformanceMet > 0 Then
            InsertMetric(HeaderText & ".2", "", XMLText, Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Counts patients aged 65 or older at the from date with an attributed visit in range. A
    ''' patient meets the measure when any attributed in-range visit records pneumonia_vaccination
    ''' as 'Y'. Errors are only displayed, and the method always returns True.
    ''' </summary>
    Private Function NQF_0043(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean
        Dim sSQL As String

        Dim dReader As SqlDataReader

        sSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @PneumococcalVaccine varchar(3) "
        sSQL = sSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sSQL = sSQL & " declare nqf cursor for "
        sSQL = sSQL & " select distinct a.patient_id "
        sSQL = sSQL & " from visits a, patient b, cases e "
        sSQL = sSQL & " where visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' Only the lower age bound applies here, inclusive at 65.
        sSQL = sSQL & " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 65"
        sSQL = sSQL & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & " "
        sSQL = sSQL & " open nqf "
        sSQL = sSQL & " fetch next from nqf into @nPatientId "
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   select @nEligible = @nEligible + 1 "
        sSQL = sSQL & "   select @nCount = count(*) from visits a, phys_exam_quality_measures b, cases e "
        sSQL = sSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & "   and pneumonia_vaccination = 'Y' "
        sSQL = sSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' Any number of matching visits adds just one, because the cursor gives each patient once.
        ' A patient vaccinated at three visits still counts once.
        sSQL = sSQL & "   if @nCount > 0 "
        sSQL = sSQL & "   begin "
        sSQL = sSQL & "       select @nPerformanceMet = @nPerformanceMet + 1 "
        sSQL = sSQL & "   end "
        sSQL = sSQL & "   fetch next from nqf into @nPatientId "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close nqf deallocate nqf"
        sSQL = sSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sSQL = sSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL = sSQL & " begin"
        sSQL = sSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL = sSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL = sSQL & " end "
        sSQL = sSQL & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"
        Try
            dReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dReader.Read Then
                With dReader
                    Eligible = intNullToEmpty(.Item(0))
                    PerformanceMet = intNullToEmpty(.Item(1))
                    Excluded = intNullToEmpty(.Item(2))
                    PerformancecNotMet = intNullToEmpty(.Item(3))
                    ReportingRate = .GetDecimal(4)
                    PerformanceRate = .GetDecimal(5)
                End With
            End If
        Catch ex As Exception
            ' As in NQF_0027, the error is displayed and the metric is still recorded with the
            ' current output values.
            MessageBox.Show(ex.ToString)
        Finally
            If dReader IsNot Nothing Then dReader.Close()
        End Try
        InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)
        Return True
    End Function
    ''' <summary>
    ''' Counts patients with one of the listed spine or back diagnosis codes on an attributed visit
    ''' in range. A patient meets the measure when any attributed in-range visit records
    ''' imaging_study as 'Y'. Errors are only displayed, and the method always returns True.
    ''' </summary>
    Private Function NQF_0052(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean
        Dim sSQL As String

        Dim dReader As SqlDataReader

        sSQL = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)"
        sSQL = sSQL & " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
        sSQL = sSQL & " declare nqf cursor for "
        sSQL = sSQL & " select distinct a.patient_id "
        sSQL = sSQL & " from visits a, phys_exam_diagnosis b, diagnostic_codes c, patient d, cases e "
        sSQL = sSQL & " where a.visit_id = b.visit_id and b.diagnostic_id = c.diagnostic_id and "
        ' Codes match exactly as text, so '724.9' or '846' would not qualify even though similar
        ' codes are listed.
        sSQL = sSQL & " c.code in ('721.3', '722.10', '722.32', '722.52', '722.93', '724', '724.02', '724.2', '724.3', '724.5', '724.7', '738.5', '739.3', '739.4', '846.0', '846.1', '846.2', '846.3', '846.8', '846.9') "
        sSQL = sSQL & " and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        ' The two age bounds use different reference dates: at least 18 on the from date and at
        ' most 49 on the to date. A patient who turns 50 inside the range is excluded, and so is
        ' one who is 17 at the start and 18 later.
        sSQL = sSQL & " and a.patient_id = d.patient_id and dbo.GetAge(d.Date_Of_Birth, '" & dtpFromDate.Value.ToShortDateString & "') >= 18  and dbo.GetAge(d.Date_Of_Birth, '" & dtpToDate.Value.ToShortDateString & "') <= 49"
        sSQL = sSQL & " and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        sSQL = sSQL & " open nqf "
        sSQL = sSQL & " fetch next from nqf into @nPatientId "
        sSQL = sSQL & " while @@FETCH_STATUS = 0 "
        sSQL = sSQL & " begin "
        sSQL = sSQL & "   select @nEligible = @nEligible + 1 "
        sSQL = sSQL & "   select @nCount = count(*) from visits a, phys_exam_quality_measures b, cases e "
        sSQL = sSQL & "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
        sSQL = sSQL & "   and visit_date between '" & dtpFromDate.Value.ToShortDateString & "' and '" & dtpToDate.Value.ToShortDateString & "'"
        sSQL = sSQL & "   and imaging_study = 'Y' "
        sSQL = sSQL & "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
        sSQL = sSQL & "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & cmbProvider.SelectedValue.ToString & "))"
        sSQL = sSQL & "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ") "
        sSQL = sSQL & "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & cmbProvider.SelectedValue.ToString & ")) "
        ' One matching visit is enough. Patients with no such visit fall into the not-met count
        ' computed after the loop.
        sSQL = sSQL & "   if @nCount > 0 select @nPerformanceMet = @nPerformanceMet + 1 "
        sSQL = sSQL & "   fetch next from nqf into @nPatientId "
        sSQL = sSQL & " end "
        sSQL = sSQL & " close nqf deallocate nqf"
        sSQL = sSQL & " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        sSQL = sSQL & " if @nEligible > 0 and @nPerformanceMet > 0 "
        sSQL = sSQL & " begin"
        sSQL = sSQL & "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        sSQL = sSQL & "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        sSQL = sSQL & " end "
        ' This is the same six-column layout as NQF_0018 and NQF_0043, so the reads below use the
        ' same ordinals.
        sSQL = sSQL & " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"
        Try
            dReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            If dReader.Read Then
                With dReader
                    Eligible = intNullToEmpty(.Item(0))
                    PerformanceMet = intNullToEmpty(.Item(1))
                    Excluded = intNullToEmpty(.Item(2))
                    PerformancecNotMet = intNullToEmpty(.Item(3))
                    ReportingRate = .GetDecimal(4)
                    PerformanceRate = .GetDecimal(5)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        Finally
            If dReader IsNot Nothing Then dReader.Close()
        End Try
        InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)
        Return True
    End Function
    ''' <summary>
    ''' Resets all six outputs to 0, including ReportingRate, which the batches otherwise return as
    ''' 100. This matters because a measure whose query returns no row leaves the outputs untouched
    ''' before InsertMetric records them.
    ''' </summary>
    Private Sub SetToZero(ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal)
        Eligible = 0
        PerformanceMet = 0
        Excluded = 0
        PerformancecNotMet = 0
        ReportingRate = 0
        PerformanceRate = 0
    End Sub

    ''' <summary>
    ''' Prints the current contents of fgQualityMetrics rather than recomputing any measure. The
    ''' filter values are passed as the controls' display text, so the report shows the visible
    ''' dates, provider and office captions.
    ''' </summary>
    Private Sub pbPrintMetrics_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbPrintMetrics.Click

        Dim sShowReportViewer As New ShowReportViewer(fgQualityMetrics, Nothing, dtpFromDate.Text, dtpToDate.Text, cmbProvider.Text, cmbOffice.Text, 2)
        ' The viewer is centered within the MDI parent and then shown modelessly, so this handler
        ' returns at once.
        CenterMdiWindow(sShowReportViewer)
        sShowReportViewer.Show()

    End Sub

End Class
