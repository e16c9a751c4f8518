' Computes two childhood and adult immunisation quality measures for the provider chosen in
' cmbProvider over the dtpFromDate to dtpToDate range. Each function builds one T-SQL batch of
' nested cursors, runs it on gDBConnection1 through ExecuteReader and reads back a single result
' row. NQF_0038 counts per-vaccine dose totals for each qualifying child and stores twelve metrics
' through InsertMetric, while NQF_0041 classifies patients aged 50 or more with influenza-season
' visits and stores one metric. Both hand their headline counts and rates back through ByRef
' parameters.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Math
Imports QRDABuilder
Imports Melralin.Solutions.SocketTools.MailMessage
Imports Melralin.Solutions.SocketTools.SmtpClient
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.SocketTools.PopClient
Imports melralin.solutions.globals.swglobals

Partial Public Class QualityReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

#Region " Windows Form Designer generated code "

#End Region

	''' <summary>
	''' Counts eligible children and, for each vaccine, how many reached the required number of
	''' doses, then stores one metric per numerator. Each metric's not-met value is computed here as
	''' Eligible minus that numerator, and each metric gets -1 as its performance rate.
	''' </summary>
	Private Function NQF_0038(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

		Dim drData As SqlDataReader
		' Filled from result columns 16 and 17, which the batch fills with @Combination1 and
		' @Combination2.
		Dim WellChildVisitCount As Integer
		Dim FoerwelChildrenCount As Integer
        Dim nFourDTaPVisits As Integer
        Dim nThreeIPV As Integer
        Dim nOneMMR As Integer
        Dim nTwoHib As Integer
        Dim nThreeHepB As Integer
        Dim nOneVZV As Integer
        Dim nFourPCV As Integer
        Dim nAtLeastTwoHepA As Integer
        Dim nAtLeastTwoRV As Integer
        Dim nAtLeastTwoFlu As Integer

		Dim strSQL As String = "declare @dtDateOfBirth smalldatetime, @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int,@nExclusionCount int, @nInfluenzaGivenCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2) "

		strSQL &= " declare @ChildDtap int, @ChildIpv int, @ChildMmr int, @ChildHib int, @ChildHepb int, @ChildVzv int, @ChildPcv int, @ChildHepa int, @ChildRv int, @ChildFlu int, @Combination1 int, @Combination2 int "
		strSQL &= " declare @tmpChildDtap int, @tmpChildIpv int, @tmpChildMmr int, @tmpChildHib int, @tmpChildHepb int, @tmpChildVzv int, @tmpChildPcv int, @tmpChildHepa int, @tmpChildRv int, @tmpChildFlu int , @tmpChildMumps int , @tmpChildMeasles int , @tmpChildRubella int "
        strSQL &= " declare @sPrimaryCare varchar(3), @dtVisitDate smalldatetime, @sChildDtap varchar(3), @sChildIpv varchar(3), @sChildMmr varchar(3), @sChildHib varchar(3), @sChildHepb varchar(3), @sChildVzv varchar(3), @sChildPcv varchar(3), @sChildHepa varchar(3), @sChildRv varchar(3), @sChildFlu varchar(3), @sChildMumps varchar(3), @sChildMeasles varchar(3), @sChildRubella varchar(3)"

		' T-SQL variables start as NULL and NULL + 1 stays NULL, so every accumulator must be
		' zeroed before the cursor loops add to it.
		strSQL &= " select @ChildDtap = 0, @ChildIpv = 0, @ChildMmr = 0, @ChildHib = 0, @ChildHepb = 0, @ChildVzv = 0, @ChildPcv = 0, @ChildHepa = 0, @ChildRv = 0, @ChildFlu = 0, @Combination1 = 0, @Combination2 = 0 "

		' @nReportingRate is fixed at 100 and nothing later in the batch changes it.
		strSQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
		strSQL &= " declare nqf cursor for "
		' The outer cursor yields each patient once, however many visits they had in the period;
		' the birth date is carried along for the per-dose age checks.
		strSQL &= " select distinct a.patient_id, b.date_of_birth "
		strSQL &= " from visits a, patient b, cases e "
		strSQL &= " where visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'"
		' Eligibility uses dbo.GetAge twice: with the birth date against the day before the from
		' date it must be at least 1, and against the from date it must be at most 2. Dates are
		' inlined as short-date strings in the client's culture, so the server must parse that
		' format.
		strSQL &= " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & Me.dtpFromDate.Value.AddDays(-1).ToShortDateString & "') >= 1 and dbo.GetAge(b.Date_Of_Birth, '" & Me.dtpFromDate.Value.ToShortDateString & "') <= 2 "
		strSQL &= " and a.patient_id = e.patient_id and a.case_id = e.case_id "
		' A visit belongs to the provider in one of three ways: a daily treatment row names the
		' provider; treatment rows exist but give no provider, and the case's provider matches; or
		' the visit has no treatment rows and the case's provider matches.
		strSQL &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
		strSQL &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
		strSQL &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "
		strSQL &= " "
		strSQL &= " open nqf "
		strSQL &= " fetch next from nqf into @nPatientId, @dtDateOfBirth "
		strSQL &= " while @@FETCH_STATUS = 0 "
		strSQL &= " begin "
		strSQL &= "   select @nEligible = @nEligible + 1 "
		' Per-child dose counters are reset on every outer iteration so one child's doses never
		' carry over to the next.
		strSQL &= "   select @tmpChildDtap = 0, @tmpChildIpv = 0, @tmpChildMmr = 0, @tmpChildHib = 0, @tmpChildHepb = 0, @tmpChildVzv = 0, @tmpChildPcv = 0, @tmpChildHepa = 0, @tmpChildRv = 0, @tmpChildFlu = 0, @tmpChildMumps = 0, @tmpChildMeasles = 0, @tmpChildRubella = 0 "
		strSQL &= "   declare nqf2 cursor for "
		strSQL &= "   select visit_date, child_dtap, child_ipv, child_mmr, child_hib, child_hepb, child_vzv, child_pcv, child_hepa, child_rv, child_flu, child_mumps, child_measles, child_rubella "
		strSQL &= "   from visits a, phys_exam_quality_measures b, cases e "
		strSQL &= "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
		' Only an upper date bound applies here, so every dose recorded up to the end date counts,
		' including doses before the reporting period.
		strSQL &= "   and visit_date <= '" & Me.dtpToDate.Value.ToShortDateString & "'"
		strSQL &= "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
		strSQL &= "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
		strSQL &= "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
		strSQL &= "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "
		strSQL &= "   open nqf2 "
		strSQL &= "   fetch next from nqf2 into @dtVisitDate, @sChildDtap, @sChildIpv, @sChildMmr, @sChildHib, @sChildHepb, @sChildVzv, @sChildPcv, @sChildHepa, @sChildRv, @sChildFlu, @sChildMumps, @sChildMeasles, @sChildRubella "
		strSQL &= "   while @@FETCH_STATUS = 0 "
		strSQL &= "   begin "
		' A dose counts only when flagged 'Y', given at least 42 days after birth, and dbo.GetAge
		' at the visit is below 2. For example, a dose on day 30 is ignored and a dose on day 42
		' counts. The same 42-day rule applies to IPV, Hib, PCV and rotavirus.
		strSQL &= "       if @sChildDtap = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 42 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildDtap = @tmpChildDtap + 1 "
		strSQL &= "       if @sChildIpv = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 42 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildipv = @tmpChildipv + 1 "
		' MMR, its separate mumps, measles and rubella components, HepB, VZV and HepA have no
		' minimum-day check, only the age bound.
		strSQL &= "       if @sChildMmr = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildmmr = @tmpChildmmr + 1 "
		strSQL &= "       if @sChildMumps = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildMumps = @tmpChildMumps + 1 "
		strSQL &= "       if @sChildMeasles = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildMeasles = @tmpChildMeasles + 1 "
		strSQL &= "       if @sChildRubella = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildRubella = @tmpChildRubella + 1 "
		strSQL &= "       if @sChildHib = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 42 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildhib = @tmpChildhib + 1 "
		strSQL &= "       if @sChildHepb = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildhepb = @tmpChildhepb + 1 "
		strSQL &= "       if @sChildVzv = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildvzv = @tmpChildvzv + 1 "
		strSQL &= "       if @sChildPcv = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 42 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildpcv = @tmpChildpcv + 1 "
		strSQL &= "       if @sChildHepa = 'Y' and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildhepa = @tmpChildhepa + 1 "
		strSQL &= "       if @sChildRv = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 42 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildrv = @tmpChildrv + 1 "
		' Influenza doses need at least 180 days since birth instead of 42.
		strSQL &= "       if @sChildFlu = 'Y' and datediff(day,@dtDateOfBirth,@dtVisitDate) >= 180 and dbo.GetAge(@dtDateOfBirth, @dtVisitDate) < 2 "
		strSQL &= "           select @tmpChildFlu = @tmpChildFlu + 1 "
		strSQL &= "       fetch next from nqf2 into @dtVisitDate, @sChildDtap, @sChildIpv, @sChildMmr, @sChildHib, @sChildHepb, @sChildVzv, @sChildPcv, @sChildHepa, @sChildRv, @sChildFlu, @sChildMumps, @sChildMeasles, @sChildRubella "
		strSQL &= "   end "
		' Closing and deallocating the inner cursor frees the name nqf2, so the next outer
		' iteration can declare it again.
		strSQL &= "   close nqf2 deallocate nqf2"
		' Dose thresholds per child are DTaP 4, IPV 3, MMR 1, Hib 2, HepB 3, VZV 1, PCV 4, HepA 2,
		' rotavirus 2 and influenza 2. Each child who meets one adds one to that vaccine's total.
		strSQL &= "   if @tmpChildDtap >= 4 "
		strSQL &= "       select @ChildDtap = @ChildDtap + 1 "
		strSQL &= "   if @tmpChildIpv >= 3 "
		strSQL &= "       select @ChildIpv = @ChildIpv + 1 "
		strSQL &= "   if @tmpChildMmr >= 1 "
        strSQL &= "       select @ChildMmr = @ChildMmr + 1 "
        ' A child with no combined MMR dose still counts when mumps, measles and rubella were each
        ' given at least once. Because this is an else, a child with both kinds of record is
        ' counted once.
        strSQL &= "   else if @tmpChildMumps >= 1 and @tmpChildMeasles >= 1 and @tmpChildRubella >= 1"
        strSQL &= "       select @ChildMmr = @ChildMmr + 1 "
		strSQL &= "   if @tmpChildHib >= 2 "
		strSQL &= "       select @ChildHib = @ChildHib + 1 "
		strSQL &= "   if @tmpChildHepb >= 3 "
		strSQL &= "       select @ChildHepb = @ChildHepb + 1 "
		strSQL &= "   if @tmpChildVzv >= 1 "
		strSQL &= "       select @ChildVzv = @ChildVzv + 1 "
		strSQL &= "   if @tmpChildPcv >= 4 "
		strSQL &= "       select @ChildPcv = @ChildPcv + 1 "
		strSQL &= "   if @tmpChildHepa >= 2 "
		strSQL &= "       select @ChildHepa = @ChildHepa + 1 "
		strSQL &= "   if @tmpChildRv >= 2 "
		strSQL &= "       select @ChildRv = @ChildRv + 1 "
		strSQL &= "   if @tmpChildFlu >= 2 "
		strSQL &= "       select @ChildFlu = @ChildFlu + 1 "
		' Combination 1 tests @tmpChildMmr directly, so the separate mumps, measles and rubella
		' path does not satisfy it. Combination 2 adds PCV of at least 4 to the same conditions.
		strSQL &= "   if @tmpChildDtap >= 4 and @tmpChildIpv >= 3 and @tmpChildMmr >= 1 and @tmpChildVzv >= 1 and @tmpChildHepb >= 3 "
		strSQL &= "       select @Combination1 = @Combination1 + 1 "
		strSQL &= "   if @tmpChildDtap >= 4 and @tmpChildIpv >= 3 and @tmpChildMmr >= 1 and @tmpChildVzv >= 1 and @tmpChildHepb >= 3 and @tmpChildPcv >= 4 "
		strSQL &= "       select @Combination2 = @Combination2 + 1 "
        ' This fetch has to come after the inner loop ends, because @@FETCH_STATUS reflects the
        ' most recent fetch of any cursor. The outer while test must see this fetch rather than
        ' nqf2's last one.
        strSQL &= "   fetch next from nqf into @nPatientId, @dtDateOfBirth "
		strSQL &= " end "
		strSQL &= " close nqf deallocate nqf"
		strSQL &= " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
		' The guard skips the division when nothing is eligible. The decimal copies avoid integer
		' division; the worked example is in NQF_0041.
		strSQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
		strSQL &= " begin"
		strSQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
		strSQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
		strSQL &= " end "
        ' Column order here must match the reader indices 0 to 17 read below.
        strSQL &= " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate, @ChildDtap, @ChildIpv, @ChildMmr, @ChildHib, @ChildHepb, @ChildVzv, @ChildPcv, @ChildHepa, @ChildRv, @ChildFlu, @Combination1, @Combination2"

		Try
			' Every other select in the batch assigns variables and returns no rows, so the first
			' Read sees this final row.
			drData = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

			If drData.Read Then
				Eligible = intNullToEmpty(drData(0))
				PerformanceMet = intNullToEmpty(drData(1))
				Excluded = intNullToEmpty(drData(2))
				PerformancecNotMet = intNullToEmpty(drData(3))
				' GetDecimal is read without a null check; both rate variables are initialised in
				' the batch, so they are never NULL.
				ReportingRate = drData.GetDecimal(4)
				PerformanceRate = drData.GetDecimal(5)
				nFourDTaPVisits = intNullToEmpty(drData(6))
				nThreeIPV = intNullToEmpty(drData(7))
                nOneMMR = intNullToEmpty(drData(8))
				nTwoHib = intNullToEmpty(drData(9))
				nThreeHepB = intNullToEmpty(drData(10))
				nOneVZV = intNullToEmpty(drData(11))
				nFourPCV = intNullToEmpty(drData(12))
				nAtLeastTwoHepA = intNullToEmpty(drData(13))
                nAtLeastTwoRV = intNullToEmpty(drData(14))
                nAtLeastTwoFlu = intNullToEmpty(drData(15))
                WellChildVisitCount = intNullToEmpty(drData(16))
                FoerwelChildrenCount = intNullToEmpty(drData(17))
			End If

		Catch exec As Exception
			' After a failure no metrics below are inserted and the function returns False.
			MessageBox.Show(exec.ToString)
			Return False
		Finally
			' drData is still Nothing if ExecuteReader threw, hence the check before Close.
			' Finally also runs on the Return False path.
			If drData IsNot Nothing Then drData.Close()
		End Try

		' Each numerator gets its own identifier, built by adding a suffix to XMLText, from -1 to
		' -12.
		InsertMetric("NQF 0038 Num 1", XMLText & "-1", "", Eligible, nFourDTaPVisits, Excluded, Eligible - nFourDTaPVisits, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 2", XMLText & "-2", "", Eligible, nThreeIPV, Excluded, Eligible - nThreeIPV, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 3", XMLText & "-3", "", Eligible, nOneMMR, Excluded, Eligible - nOneMMR, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 4", XMLText & "-4", "", Eligible, nTwoHib, Excluded, Eligible - nTwoHib, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 5", XMLText & "-5", "", Eligible, nThreeHepB, Excluded, Eligible - nThreeHepB, ReportingRate, -1)
		InsertMetric("NQF 0038 Num 6", XMLText & "-6", "", Eligible, nOneVZV, Excluded, Eligible - nOneVZV, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 7", XMLText & "-7", "", Eligible, nFourPCV, Excluded, Eligible - nFourPCV, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 8", XMLText & "-8", "", Eligible, nAtLeastTwoHepA, Excluded, Eligible - nAtLeastTwoHepA, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 9", XMLText & "-9", "", Eligible, nAtLeastTwoRV, Excluded, Eligible - nAtLeastTwoRV, ReportingRate, -1)
		InsertMetric("NQF 0038 Num 10", XMLText & "-10", "", Eligible, nAtLeastTwoFlu, Excluded, Eligible - nAtLeastTwoFlu, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 11", XMLText & "-11", "", Eligible, WellChildVisitCount, Excluded, Eligible - WellChildVisitCount, ReportingRate, -1)
        InsertMetric("NQF 0038 Num 12", XMLText & "-12", "", Eligible, FoerwelChildrenCount, Excluded, Eligible - FoerwelChildrenCount, ReportingRate, -1)

		Return True

	End Function

	''' <summary>
	''' Reports influenza vaccination for patients aged 50 or more who had enough visits in the
	''' period's January, February or September to December months. Excluded patients are counted
	''' apart from those who met the measure.
	''' </summary>
	Private Function NQF_0041(ByVal HeaderText As String, ByVal XMLText As String, ByRef Eligible As Integer, ByRef PerformanceMet As Integer, ByRef Excluded As Integer, ByRef PerformancecNotMet As Integer, ByRef ReportingRate As Decimal, ByRef PerformanceRate As Decimal) As Boolean

		Dim drData As SqlDataReader

		Dim strSQL As String = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nCount2 int,@nExclusionCount int, @nInfluenzaGivenCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2), @sInfluenzaVaccination varchar(3), @sInfluenzaExclusion varchar(70), @sInfluenzaEncounter varchar(70) "
		strSQL &= " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 "
		strSQL &= " declare nqf cursor for "
		strSQL &= " select distinct a.patient_id "
		strSQL &= " from visits a, patient b, cases e "
		strSQL &= " where visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'"
		' The age test uses dbo.GetAge against the from date, and the month list keeps only visits
		' in months 1, 2 and 9 to 12.
		strSQL &= " and a.patient_id = b.patient_id and dbo.GetAge(b.Date_Of_Birth, '" & Me.dtpFromDate.Value.ToShortDateString & "') >= 50 "
		strSQL &= " and month(visit_date) in (1,2,9,10,11,12) "
		strSQL &= " and a.patient_id = e.patient_id and a.case_id = e.case_id "
		strSQL &= " and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
		strSQL &= " or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
		strSQL &= " or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "
		strSQL &= " "
		strSQL &= " open nqf "
		strSQL &= " fetch next from nqf into @nPatientId "
		strSQL &= " while @@FETCH_STATUS = 0 "
		strSQL &= " begin "
		' The four per-patient counters are reset for each patient so visit tallies never leak
		' between patients.
		strSQL &= "   select @nCount = 0, @nCount2 = 0, @nInfluenzaGivenCount = 0, @nExclusionCount = 0 "
		strSQL &= "   declare nqf2 cursor for "
		strSQL &= "   select infuenza_vaccination, influenza_exclusion, influenza_encounter "
		strSQL &= "   from visits a, phys_exam_quality_measures b, cases e "
		strSQL &= "   where a.patient_id = @nPatientId and a.visit_id = b.visit_id "
		' Unlike NQF_0038, the inner cursor uses the same period and month limits as the outer
		' one, so only in-period, in-season visits are tallied.
		strSQL &= "   and visit_date between '" & Me.dtpFromDate.Value.ToShortDateString & "' and '" & Me.dtpToDate.Value.ToShortDateString & "'"
		strSQL &= "   and month(visit_date) in (1,2,9,10,11,12) "
		strSQL &= "   and a.patient_id = e.patient_id and a.case_id = e.case_id "
		strSQL &= "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & Me.cmbProvider.SelectedValue.ToString & "))"
		strSQL &= "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ") "
		strSQL &= "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & Me.cmbProvider.SelectedValue.ToString & ")) "
		strSQL &= "   open nqf2 "
		strSQL &= "   fetch next from nqf2 into @sInfluenzaVaccination, @sInfluenzaExclusion, @sInfluenzaEncounter "
		strSQL &= "   while @@FETCH_STATUS = 0 "
		strSQL &= "   begin "
		' Any exclusion text that is not empty marks the visit, and one such visit is enough to
		' exclude the patient below.
		strSQL &= "       if @sInfluenzaExclusion is not null and @sInfluenzaExclusion != '' "
		strSQL &= "           select @nExclusionCount = @nExclusionCount + 1"
		' Each visit lands in exactly one tally: @nCount2 when it has encounter text, otherwise
		' @nCount.
		strSQL &= "       if @sInfluenzaEncounter is not null and @sInfluenzaEncounter != '' "
        strSQL &= "           select @nCount2 = @nCount2 + 1 "
        strSQL &= "       else  "
		strSQL &= "           select @nCount = @nCount + 1 "
		strSQL &= "       if @sInfluenzaVaccination = 'Y' "
		strSQL &= "           select @nInfluenzaGivenCount = @nInfluenzaGivenCount + 1"
		strSQL &= "       fetch next from nqf2 into @sInfluenzaVaccination, @sInfluenzaExclusion, @sInfluenzaEncounter "
		strSQL &= "   end "
		strSQL &= "   close nqf2 deallocate nqf2"
		' A patient is eligible with two visits without encounter text or one visit with it. For
		' example, a single plain visit does not qualify, but one plain visit plus one with
		' encounter text does.
		strSQL &= "   if @nCount >= 2 or @nCount2 >= 1 "
		strSQL &= "   begin "
		strSQL &= "       select @nEligible = @nEligible + 1 "
		' Exclusion is tested first and performance sits in an else, so an excluded patient is
		' never counted as met even when vaccinated. Excluded patients still stay in @nEligible.
		strSQL &= "       if @nExclusionCount > 0 "
		strSQL &= "           select @nExcluded = @nExcluded + 1"
        strSQL &= "       else if @nInfluenzaGivenCount > 0"
        strSQL &= "           select @nPerformanceMet = @nPerformanceMet + 1 "
        strSQL &= "   end "
        strSQL &= "   fetch next from nqf into @nPatientId "
        strSQL &= " end "
        strSQL &= " close nqf deallocate nqf"
        ' Not-met is eligible minus met, so excluded patients are included in it.
        strSQL &= " select @nPerformanceNotMet = @nEligible - @nPerformanceMet "
        strSQL &= " if @nEligible > 0 and @nPerformanceMet > 0 "
        strSQL &= " begin"
        ' Copying into decimal(7,2) variables before dividing avoids integer division. For
        ' example, 7 met of 9 eligible gives 0.7778, and times 100 gives 77.78; integer 7 / 9
        ' would give 0.
        strSQL &= "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet"
        strSQL &= "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100 "
        strSQL &= " end "
        ' Six columns are returned, read by index 0 to 5 below.
        strSQL &= " select @nEligible, @nPerformanceMet, @nExcluded, @nPerformanceNotMet, @nReportingRate, @nPerformanceRate"

		Try
			drData = ExecuteReader(gDBConnection1, CommandType.Text, strSQL)

			If drData.Read Then
				Eligible = intNullToEmpty(drData(0))
				PerformanceMet = intNullToEmpty(drData(1))
				Excluded = intNullToEmpty(drData(2))
				PerformancecNotMet = intNullToEmpty(drData(3))
				ReportingRate = drData.GetDecimal(4)
                PerformanceRate = drData.GetDecimal(5)
            End If
        Catch exec As Exception
            ' The full exception text, stack trace included, is shown to the user before returning
            ' False.
            MessageBox.Show(exec.ToString)
            Return False
        Finally
            If drData IsNot Nothing Then drData.Close()
        End Try

        ' The metric is stored only when the query succeeded, using the ByRef values as they stand.
        InsertMetric(HeaderText, XMLText, "", Eligible, PerformanceMet, Excluded, PerformancecNotMet, ReportingRate, PerformanceRate)

        Return True

	End Function


End Class
