Imports System.Data.SqlClient
Imports Xunit

''' <summary>The SQL Server stand-in (stubs/sqlserver), reached through System.Data.SqlClient as the
''' program reaches it, running the statements and batches the screens send.</summary>
Public Class SqlServerTests

    Private Const ConnectionString As String = "Data Source=127.0.0.1,14330;Initial Catalog=chirowrite;User ID=sa;Password=office;Pooling=false"
    Private Const Provider As String = "9051"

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

End Class
