Imports System.Data.SqlClient
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.swWindowControls

''' <summary>db/schema.sql as the screens use it: its combo lists, its functions and its reminder trigger.</summary>
Public Class SchemaTests

    Private Shared Function Texts(ByVal comboBoxId As Integer) As String()
        ' Each combo is hosted on a throwaway form before it loads, and both are disposed when the
        ' texts have been read.
        Using form As New Form(), combo As New swComboBox With {.ZComboBoxId = comboBoxId}
            form.Controls.Add(combo)
            combo.LoadComboBox()
            Return combo.Items.Cast(Of Object)().Select(Function(item) item.ToString()).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub TheStageListEndsAndTheProviderListStartsBlankSoAScreenCanTellNoChoice()
        Connect()
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
            "insert into providers (provider_id, first_name, last_name) values (9101, 'Ann', 'Zyler')")
        ' The stage list (-70) ends with a blank entry, while the provider list (5) starts with
        ' one. Providers are listed as "last, first".
        Assert.Equal({"Stage 1", "Stage 2", ""}, Texts(-70))
        Dim providers As String() = Texts(5)
        Assert.Equal("", providers(0))
        Assert.Contains("Zyler, Ann", providers)
    End Sub

    <Fact>
    Public Sub GetAgeCountsWholeYearsAndOffsetDateMovesByHours()
        Connect()
        ' Whole years only: the day before the 70th birthday still counts 69, and the birthday
        ' itself counts 70.
        Assert.Equal(69, CInt(Sql("select dbo.GetAge('3/15/1950', '3/14/2020')")))
        Assert.Equal(70, CInt(Sql("select dbo.GetAge('3/15/1950', '3/15/2020')")))
        ' dbo.offsetdate(2) lands about 120 minutes after now, and the range allows a minute
        ' either way for rounding and timing.
        Assert.InRange(CInt(Sql("select datediff(minute, getdate(), dbo.offsetdate(2))")), 119, 121)
    End Sub

    <Fact>
    Public Sub AStatusRowGetsItsNextDateFromTheRulesFrequency()
        Connect()
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
            "insert into clinical_decisions (decision_id, name, status, rule_type, freq_count, freq_period) values (9101, 'Spine check', 'Active', 'Reminder', 3, 'Months')")
        ' The row as Reminders' Apply writes it.
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
            "INSERT into patient_reminders_status (patient_id,communication_dt,action,decision_id,communicate_by_preference, provider_id) values (9101,'1/31/2024','Done',9101,'N',9101)")
        ' Three months after January 31 has no 31st, so the expected next date is April 30, the
        ' end of that month.
        Assert.Equal(New Date(2024, 4, 30), CDate(Sql("select next_communication_dt from patient_reminders_status where patient_id = 9101")))
    End Sub

End Class
