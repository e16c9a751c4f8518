Imports System.Data.SqlClient
Imports Xunit

''' <summary>The SQL Server stand-in (stubs/sqlserver), reached through System.Data.SqlClient as the
''' program reaches it, running the statements and batches the screens send.</summary>
Public Class SqlServerTests

    Private Const ConnectionString As String = "Data Source=127.0.0.1,14330;Initial Catalog=chirowrite;User ID=sa;Password=office;Pooling=false"
    Private Const Provider As String = "9051"
    Private Const VitalsProvider As String = "9061"

    Private Shared Function Open() As SqlConnection
        Dim cn As New SqlConnection(ConnectionString)
        cn.Open()
        Return cn
    End Function

    Private Shared Function Exec(cn As SqlConnection, sql As String) As Integer
        Using cmd As New SqlCommand(sql, cn)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function Rows(cn As SqlConnection, sql As String) As List(Of Object())
        Dim list As New List(Of Object())
        Using cmd As New SqlCommand(sql, cn), r = cmd.ExecuteReader()
            While r.Read()
                Dim row(r.FieldCount - 1) As Object
                r.GetValues(row)
                list.Add(row)
            End While
        End Using
        Return list
    End Function

    ''' <summary>The tables these tests use, where db/schema.sql has not made them.</summary>
    Private Shared Sub EnsureTables(cn As SqlConnection)
        Exec(cn, "if object_id('patient') is null create table patient (patient_id int identity(1,1) primary key, last_name varchar(50), first_name varchar(50), nick_name varchar(50), date_of_birth datetime, sex varchar(20), race varchar(100), ethnicity_id int, contact_pref varchar(20)) " &
            "if object_id('checked_in') is null create table checked_in (checked_in_id int identity(1,1) primary key, patient_id int, room_id int, room_location varchar(50), status varchar(20), create_dt datetime, checked_out_dt datetime, create_employee_id int, office_id int) " &
            "if object_id('rooms') is null create table rooms (room_id int primary key, room_code varchar(20)) " &
            "if object_id('visits') is null create table visits (visit_id int identity(1,1) primary key, patient_id int, case_id int, visit_date datetime, no_known_problems char(1)) " &
            "if object_id('cases') is null create table cases (case_id int identity(1,1) primary key, patient_id int, provider_id int, insurance_id int) " &
            "if object_id('phys_exam_daily_treatments') is null create table phys_exam_daily_treatments (visit_id int, treating_provider_id int) " &
            "if object_id('phy_exam_vital_men_post') is null create table phy_exam_vital_men_post (visit_id int, vital_bp_part1 varchar(10), vital_bp_part2 varchar(10), vital_height_feet varchar(10), vital_height_inches varchar(10), vital_weight varchar(10)) " &
            "if object_id('mu_setup') is null create table mu_setup (no_blood_pressure char(1), no_height_weight char(1), vitals_from_2_years_old char(1)) " &
            "if object_id('ethnicity') is null create table ethnicity (ethnicity_id int primary key, description varchar(100)) " &
            "if object_id('cpt_codes') is null create table cpt_codes (cpt_code_id int identity(1,1) primary key, cpt_code varchar(20)) " &
            "if object_id('phys_exam_charges') is null create table phys_exam_charges (visit_id int, cpt_code_id int) " &
            "if object_id('phys_exam_quality_measures') is null create table phys_exam_quality_measures (visit_id int, snomed_visit_type_id int, pneumonia_code int) " &
            "if object_id('patient_reminders_status') is null create table patient_reminders_status (patient_id int, decision_id int, action varchar(50), communication_dt datetime, communicate_by_preference varchar(20)) " &
            "if object_id('clinical_decisions') is null create table clinical_decisions (decision_id int primary key, name varchar(100), description varchar(1000))")
        If Rows(cn, "select object_id('codes..cqm_value_sets')")(0)(0) Is DBNull.Value Then
            Exec(cn, "if db_id('codes') is null create database codes")
            Exec(cn, "create table codes..cqm_value_sets (cms_id int, value_set_name varchar(200), code varchar(50))")
        End If
        For Each f In {"offsetdate", "GetAge"}
            If Rows(cn, "select object_id('dbo." & f & "')")(0)(0) IsNot DBNull.Value Then Continue For
            Exec(cn, If(f = "offsetdate", "create function dbo.offsetdate(@offset int) returns datetime as begin return dateadd(hour, @offset, getdate()) end",
                "create function dbo.GetAge(@birth datetime, @asof datetime) returns int as begin return datediff(year, @birth, @asof) - case when dateadd(year, datediff(year, @birth, @asof), @birth) > @asof then 1 else 0 end end"))
        Next
    End Sub

    Private Shared Function NewPatient(cn As SqlConnection, last As String, born As String, Optional ethnicity As String = "null") As Integer
        Exec(cn, $"insert into patient (last_name, first_name, date_of_birth, sex, ethnicity_id) values ('{last}', 'Test', '{born}', 'Female', {ethnicity})")
        Return CInt(Rows(cn, "select scope_identity()")(0)(0))
    End Function

    <Fact>
    Public Sub CheckInListAndCheckOutRoundTrip()
        Using cn = Open()
            EnsureTables(cn)
            Dim id = NewPatient(cn, "Checkin", "4/5/1970")
            ' CheckInOut.PatientSearched: the guard keeps a second check-in from adding a row.
            Dim checkIn = "if not exists (select * from checked_in where patient_id = " & id & " and status = 'CheckedIn') " &
                " insert into checked_in (patient_id, room_location, status, create_dt, create_employee_id, office_id) values (" & id & ", null, 'CheckedIn', dbo.offsetdate(0), 7, null)"
            Assert.Equal(1, Exec(cn, checkIn))
            Exec(cn, checkIn)
            ' CheckInOut.Populate's list.
            Dim list = "select a.patient_id, a.last_name, a.first_name, b.create_dt, c.room_code, checked_in_id, a.nick_name " &
                "  from patient a  inner join checked_in b on a.patient_id = b.patient_id  left outer join rooms c on b.room_id = c.room_id " &
                " where b.status = 'CheckedIn'  order by 2"
            Dim mine = Rows(cn, list).Where(Function(r) CInt(r(0)) = id).ToList()
            Assert.Single(mine)
            Assert.Equal("Checkin", mine(0)(1))
            Assert.True(Math.Abs((CType(mine(0)(3), Date) - Date.Now).TotalMinutes) < 5)
            Assert.Equal(DBNull.Value, mine(0)(4))
            ' pbOut_Click, then the list again.
            Assert.Equal(1, Exec(cn, "update checked_in set status = 'CheckedOut', checked_out_dt = dbo.offsetdate(0) where patient_id = " & id & " and checked_in_id = " & mine(0)(5).ToString()))
            Assert.DoesNotContain(Rows(cn, list), Function(r) CInt(r(0)) = id)
        End Using
    End Sub

    <Fact>
    Public Sub ParameterisedQueryTypedResultsAndCollation()
        Using cn = Open()
            EnsureTables(cn)
            Dim id = NewPatient(cn, "Param", "12/15/1960")
            ' RemindersDetails: SqlClient sends this as sp_executesql with @patientId.
            Using cmd As New SqlCommand("select p.patient_id, p.last_name, p.date_of_birth from patient p WHERE p.patient_id = @patientId and p.last_name = @name", cn)
                cmd.Parameters.Add(New SqlParameter("@patientId", id))
                cmd.Parameters.Add(New SqlParameter("@name", "PARAM  "))
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal(id, r.GetInt32(0))
                    Assert.Equal(New Date(1960, 12, 15), r.GetDateTime(2))
                    Assert.False(r.Read())
                End Using
            End Using
            ' Decimal arithmetic keeps SQL Server's types; date literals compare as dates.
            Using cmd As New SqlCommand("select convert(decimal(7,2), 3) / convert(decimal(7,2), 7), round(convert(decimal(7,2), 3) / 7, 4) * 100, str(5), convert(float, 1) / 4, datediff(day, '12/15/2026', '2027-01-01 23:59') " &
                                        "select count(*) from patient where date_of_birth between '12/15/1960' and '12/15/1960 23:59' and patient_id = " & id, cn)
                Using r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal(0.4285714286D, r.GetDecimal(0))
                    Assert.Equal(42.86D, r.GetDecimal(1))
                    Assert.Equal("         5", r.GetString(2))
                    Assert.Equal(0.25, r.GetDouble(3))
                    Assert.Equal(17, r.GetInt32(4))
                    Assert.True(r.NextResult())
                    Assert.True(r.Read())
                    Assert.Equal(1, r.GetInt32(0))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FailingStatementComesBackAsSqlException()
        Using cn = Open()
            Dim ex = Assert.Throws(Of SqlException)(Sub() Exec(cn, "select no_such_column from no_such_table"))
            Assert.Contains("Invalid object name 'no_such_table'", ex.Message)
            ' The connection stays usable.
            Assert.Equal(2, CInt(Rows(cn, "select 1 + 1")(0)(0)))
        End Using
    End Sub

    ''' <summary>Rows for the measure batches: visits in 2031 by a provider of the test's own.</summary>
    Private Shared Function Visit(cn As SqlConnection, patient As Integer, provider As String, day As String, Optional treating As String = Nothing) As Integer
        Exec(cn, $"insert into cases (patient_id, provider_id) values ({patient}, {provider})")
        Dim caseId = CInt(Rows(cn, "select scope_identity()")(0)(0))
        Exec(cn, $"insert into visits (patient_id, case_id, visit_date) values ({patient}, {caseId}, '{day}')")
        Dim visitId = CInt(Rows(cn, "select scope_identity()")(0)(0))
        If treating IsNot Nothing Then Exec(cn, $"insert into phys_exam_daily_treatments (visit_id, treating_provider_id) values ({visitId}, {treating})")
        Return visitId
    End Function

    <Fact>
    Public Sub VitalSignsMeasureBatchCountsFromTheRows()
        Using cn = Open()
            EnsureTables(cn)
            Dim adult = Visit(cn, NewPatient(cn, "Vitals", "1/1/1980"), VitalsProvider, "3/3/2031")
            Exec(cn, $"insert into phy_exam_vital_men_post (visit_id, vital_bp_part1, vital_bp_part2, vital_height_feet, vital_height_inches, vital_weight) values ({adult}, '120', '80', '5', '10', '180')")
            Dim weightOnly = Visit(cn, NewPatient(cn, "Vitals", "1/1/1990"), "9052", "4/4/2031", VitalsProvider)
            Exec(cn, $"insert into phy_exam_vital_men_post (visit_id, vital_weight) values ({weightOnly}, '150')")
            Dim infant = Visit(cn, NewPatient(cn, "Vitals", "6/1/2030"), VitalsProvider, "5/5/2031")
            Exec(cn, $"insert into phy_exam_vital_men_post (visit_id, vital_height_feet, vital_height_inches, vital_weight) values ({infant}, '2', '1', '20')")
            Visit(cn, NewPatient(cn, "Vitals", "1/1/1980"), "9052", "3/3/2031")
            Visit(cn, NewPatient(cn, "Vitals", "1/1/1980"), VitalsProvider, "3/3/2030")
            ' MeaningfulUseStatistics.MEASURE_VitalSigns10A's batch, with the form's values in it.
            Dim p = VitalsProvider, fromDate = "1/1/2031", toDate = "12/31/2031"
            Dim sql = "declare @nEligible int, @nPerformanceMet int, @nExcluded int, @nPerformanceNotMet int, @nReportingRate decimal(7,2), @nPerformanceRate decimal(7,2), @nPatientId int, @nCount int, @nHeightCount int, @nWeightCount int, @nBoodPressureCount int, @nTmpEligible decimal(7,2), @nTmpPerformanceMet decimal(7,2)" &
                "declare @sNotDoingBloodPressure char(1), @sNotDoingHeightWeight char(1), @sVitalsFromAge2 char(1), @nStartAge int, @dtDateOfBirth datetime  " &
                " select @nEligible = 0, @nPerformanceMet = 0, @nExcluded = 0, @nPerformanceNotMet = 0, @nReportingRate = 100, @nPerformanceRate = 0 " &
                " select @sNotDoingBloodPressure = no_blood_pressure, @sNotDoingHeightWeight = no_height_weight, @sVitalsFromAge2 = vitals_from_2_years_old from mu_setup " &
                " if  @sNotDoingBloodPressure is null or @sNotDoingBloodPressure = '' select @sNotDoingBloodPressure = 'N' " &
                " if  @sNotDoingHeightWeight is null or @sNotDoingHeightWeight = '' select @sNotDoingHeightWeight = 'N' " &
                " if  @sVitalsFromAge2 is null or @sVitalsFromAge2 = '' select @sVitalsFromAge2 = 'N' " &
                " if  @sVitalsFromAge2 = 'Y' select @nStartAge = 2 else select @nStartAge = 0" &
                " IF object_id('tempdb..#vitals_a_den') is not null  BEGIN DROP TABLE #vitals_a_den End " &
                " create table #vitals_a_den(patient_id int) " &
                " IF object_id('tempdb..#vitals_a_num') is not null  BEGIN DROP TABLE #vitals_a_num End " &
                " create table #vitals_a_num(patient_id int) " &
                " declare nqf cursor for  select distinct a.patient_id, b.date_of_birth  from visits a, patient b, cases c " &
                " where visit_date between '" & fromDate & "' and '" & toDate & "'" &
                " and a.patient_id = b.patient_id and a.patient_id = c.patient_id and a.case_id = c.case_id " &
                " and ((exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id = " & p & "))" &
                " or (exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id and d.treating_provider_id is null) and c.provider_id = " & p & ") " &
                " or (not exists (select * from phys_exam_daily_treatments d where visit_id = a.visit_id) and c.provider_id = " & p & ")) " &
                "   open nqf  fetch next from nqf into @nPatientId, @dtDateOfBirth  while @@FETCH_STATUS = 0  begin " &
                "   select @nHeightCount = 0, @nWeightCount = 0, @nBoodPressureCount = 0 " &
                "   select @nBoodPressureCount = count(*)    from visits a, phy_exam_vital_men_post b, cases e    where a.patient_id = @nPatientId and a.visit_id = b.visit_id " &
                "   and vital_bp_part1 is not null and vital_bp_part1 != '' and vital_bp_part2 is not null and vital_bp_part2 != ''" &
                "   and a.patient_id = e.patient_id and a.case_id = e.case_id " &
                "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & p & "))" &
                "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & p & ") " &
                "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & p & ")) " &
                "   select @nHeightCount = count(*)    from visits a, phy_exam_vital_men_post b, cases e    where a.patient_id = @nPatientId and a.visit_id = b.visit_id " &
                "   and vital_height_feet is not null and vital_height_feet != '' and vital_height_inches is not null and vital_height_inches != ''" &
                "   and a.patient_id = e.patient_id and a.case_id = e.case_id " &
                "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & p & "))" &
                "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & p & ") " &
                "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & p & ")) " &
                "   select @nWeightCount = count(*)    from visits a, phy_exam_vital_men_post b, cases e    where a.patient_id = @nPatientId and a.visit_id = b.visit_id " &
                "   and vital_weight is not null and vital_weight != '' " &
                "   and a.patient_id = e.patient_id and a.case_id = e.case_id " &
                "   and ((exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id = " & p & "))" &
                "   or (exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id and t.treating_provider_id is null) and e.provider_id = " & p & ") " &
                "   or (not exists (select * from phys_exam_daily_treatments t where visit_id = a.visit_id) and e.provider_id = " & p & ")) " &
                "   if @sVitalsFromAge2 = 'Y'    begin        if @nBoodPressureCount > 0 and @nHeightCount > 0 and @nWeightCount > 0       begin" &
                "           select @nPerformanceMet = @nPerformanceMet + 1            insert into #vitals_a_num values (@nPatientId)       end    end " &
                "   else    begin " &
                "       if @nHeightCount > 0 and @nWeightCount > 0 and ((dbo.GetAge(@dtDateOfBirth, '" & fromDate & "') >= 3 and @nBoodPressureCount > 0) or dbo.GetAge(@dtDateOfBirth, '" & fromDate & "') < 3)" &
                "       begin            select @nPerformanceMet = @nPerformanceMet + 1            insert into #vitals_a_num values (@nPatientId)       end    end " &
                "   select @nEligible = @nEligible + 1    insert into #vitals_a_den values (@nPatientId)" &
                "   fetch next from nqf into @nPatientId, @dtDateOfBirth  end  close nqf deallocate nqf" &
                " select @nPerformanceNotMet = @nEligible - @nPerformanceMet " &
                " if @nEligible > 0 and @nPerformanceMet > 0  begin" &
                "   select @nTmpEligible = @nEligible, @nTmpPerformanceMet = @nPerformanceMet" &
                "   select @nPerformanceRate = round(@nTmpPerformanceMet / @nTmpEligible,4) * 100  end " &
                " select @nEligible, @nPerformanceMet, @nPerformanceRate"
            For run = 1 To 2
                ' A second run on the same connection reuses the cursor name and the temp tables.
                Using cmd As New SqlCommand(sql, cn), r = cmd.ExecuteReader()
                    Assert.True(r.Read())
                    Assert.Equal(3, r.GetInt32(0))
                    Assert.Equal(2, r.GetInt32(1))
                    Assert.Equal(66.67D, r.GetDecimal(2))
                End Using
            Next
            ' The listing SQL reads the temp table the batch left on this connection.
            Dim listed = Rows(cn, " select distinct first_name, last_name, a.patient_id  from #vitals_a_num a, patient b  where a.patient_id = b.patient_id order by last_name ")
            Assert.Equal(2, listed.Count)
        End Using
    End Sub

    <Fact>
    Public Sub QualityMeasurePopulationWithOldOuterJoin()
        Using cn = Open()
            EnsureTables(cn)
            Exec(cn, "if not exists (select * from ethnicity where ethnicity_id = 9051) insert into ethnicity values (9051, 'Not Hispanic or Latino')")
            Exec(cn, "insert into cpt_codes (cpt_code) values ('T9051')")
            Dim cpt = CInt(Rows(cn, "select scope_identity()")(0)(0))
            Exec(cn, "insert into codes..cqm_value_sets (cms_id, value_set_name, code) values (127, 'Office Visit', 'T9051')")
            Dim charged = Function(patient As Integer, day As String)
                              Dim v = Visit(cn, patient, Provider, day)
                              Exec(cn, $"insert into phys_exam_charges (visit_id, cpt_code_id) values ({v}, {cpt})")
                              Return v
                          End Function
            charged(NewPatient(cn, "Pneumo", "2/2/1950", "9051"), "6/1/2031")
            charged(NewPatient(cn, "Pneumo", "2/2/1955"), "6/2/2031")
            charged(NewPatient(cn, "Pneumo", "2/2/1990", "9051"), "6/3/2031")
            Visit(cn, NewPatient(cn, "Pneumo", "2/2/1950", "9051"), Provider, "6/4/2031")
            ' QualityReporting.CMS127_2014's initial population, as ExecuteAndStratify runs it.
            Dim p = Provider, fromDate = "1/1/2031", toDate = "12/31/2031", dayBefore = "12/31/2030"
            Dim population = " select distinct patient.patient_id, sex, race, ethnicity.description ethnicity into #population" &
                " from visits, patient, cases, ethnicity  where visits.visit_date between '" & fromDate & "' and '" & toDate & "'" &
                " and visits.patient_id = patient.patient_id  and visits.patient_id = cases.patient_id and visits.case_id = cases.case_id " &
                " and patient.ethnicity_id *= ethnicity.ethnicity_id  and dbo.GetAge(patient.Date_Of_Birth, '" & dayBefore & "') >= 65  and ( " &
                " (exists (select * from phys_exam_charges, cpt_codes where phys_exam_charges.visit_id = visits.visit_id and phys_exam_charges.cpt_code_id = cpt_codes.cpt_code_id and cpt_code in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction'))))" &
                " or (exists (select * from phys_exam_quality_measures where phys_exam_quality_measures.visit_id = visits.visit_id and str(snomed_visit_type_id) in (select code from codes..cqm_value_sets where cms_id = 127 and value_set_name in ('Office Visit','Face-to-Face Interaction'))))  ) " &
                " and ((exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id = " & p & "))" &
                " or (exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id and t.treating_provider_id is null) and cases.provider_id = " & p & ") " &
                " or (not exists (select * from phys_exam_daily_treatments t where visit_id = visits.visit_id) and cases.provider_id = " & p & ")) "
            For run = 1 To 2
                Exec(cn, "IF object_id('tempdb..#population') is not null  BEGIN DROP TABLE #population End")
                Exec(cn, population)
                Assert.Equal(2, CInt(Rows(cn, "select count(*) from #population")(0)(0)))
            Next
            Dim byEthnicity = Rows(cn, "select ethnicity, count(*) from #population group by ethnicity")
            Assert.Equal(2, byEthnicity.Count)
            Assert.Contains(byEthnicity, Function(r) r(0) Is DBNull.Value AndAlso CInt(r(1)) = 1)
            Assert.Contains(byEthnicity, Function(r) "Not Hispanic or Latino".Equals(r(0)) AndAlso CInt(r(1)) = 1)
            ' Another connection has its own session: the temp table is not there.
            Using other = Open()
                Assert.Throws(Of SqlException)(Sub() Rows(other, "select count(*) from #population"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RemindersCompletedListKeepsRowsWithoutADecision()
        Using cn = Open()
            EnsureTables(cn)
            Dim id = NewPatient(cn, "Reminded", "1/1/1970")
            Exec(cn, "if not exists (select * from clinical_decisions where decision_id = 9051) insert into clinical_decisions (decision_id, name, description) values (9051, 'Flu shot', 'Yearly')")
            Exec(cn, $"insert into patient_reminders_status (patient_id, decision_id, action, communication_dt, communicate_by_preference) values ({id}, 9051, 'Mailed', '7/1/2031', 'Mail'), ({id}, 9059, 'Called', '7/2/2031 10:30', 'Phone'), ({id}, 9051, 'Mailed', '7/1/2032', 'Mail')")
            ' Reminders' completed list, with the form's dates in it.
            Dim sql = "SELECT p.patient_id, p.last_name, p.first_name, p.contact_pref, prs.decision_id, prs.action,prs.communication_dt, cd.name, communicate_by_preference FROM patient_reminders_status prs, patient p, clinical_decisions cd" &
                " WHERE prs.patient_id = p.patient_id and prs.decision_id *= cd.decision_id " & " and prs.communication_dt between '1/1/2031' and '12/31/2031' "
            Dim mine = Rows(cn, sql).Where(Function(r) CInt(r(0)) = id).OrderBy(Function(r) CDate(r(6))).ToList()
            Assert.Equal(2, mine.Count)
            Assert.Equal("Flu shot", mine(0)(7))
            Assert.Equal(DBNull.Value, mine(1)(7))
            Assert.Equal(New Date(2031, 7, 2, 10, 30, 0), mine(1)(6))
        End Using
    End Sub

End Class
