Imports System.Data.SqlClient
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports melralin.solutions.chirowrite.officeactivities

Public Class PatientTests

    Private Shared Function Scalar(ByVal sSql As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Using cmd As New SqlCommand(sSql, swglobals.gDBConnection1)
            cmd.Parameters.AddRange(parameters)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Adds a patient and returns its id.</summary>
    Private Shared Function AddPatient(ByVal sLast As String, ByVal sFirst As String, ByVal sNick As String) As Integer
        Connect()
        Return CInt(Scalar("insert into patient (last_name, first_name, nick_name) values (@last, @first, @nick); select scope_identity()",
            New SqlParameter("@last", sLast), New SqlParameter("@first", sFirst), New SqlParameter("@nick", sNick)))
    End Function

    Private Shared Function RowOf(ByVal screen As CheckInOut, ByVal PatientId As Integer) As ListViewItem
        Return Find(Of ListView)(screen, "lvCheckedIn").Items.Cast(Of ListViewItem)().SingleOrDefault(Function(li) li.Text = PatientId.ToString)
    End Function

    ''' <summary>Presses In, finds the patient by last name in the search window and picks it.</summary>
    Private Shared Sub CheckIn(ByVal screen As CheckInOut, ByVal sLast As String)
        Find(Of Button)(screen, "pbSearch").PerformClick()
        Dim search As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) TypeOf f Is melralin.solutions.chirowrite.patient.PatientSearch)
        Find(Of TextBox)(search, "txtLastName").Text = sLast
        Find(Of Button)(search, "btnSearch").PerformClick()
        Find(Of Button)(search, "btnSelect").PerformClick()
    End Sub

    <DatabaseFact>
    Public Sub CheckInListsThePatientOnceWithTheNicknameAndChecksOut()
        Dim sLast As String = "Checkin" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim iPatientId As Integer = AddPatient(sLast, "Robert", "Bob")
        swglobals.gNickNameRule = "Replace"
        Using screen As New CheckInOut()
            screen.Show()
            CheckIn(screen, sLast)
            CheckIn(screen, sLast)
            Assert.Equal(1, CInt(Scalar("select count(*) from checked_in where patient_id = @id and status = 'CheckedIn'", New SqlParameter("@id", iPatientId))))
            Dim row As ListViewItem = RowOf(screen, iPatientId)
            Assert.Equal({sLast, "Bob"}, {row.SubItems(1).Text, row.SubItems(2).Text})
            Assert.Matches("^\d{1,2}:\d\d [AP]M \d{4}-\d\d-\d\d$", row.SubItems(3).Text)

            row.Selected = True
            Find(Of Button)(screen, "pbCheckOut").PerformClick()
            Assert.Null(RowOf(screen, iPatientId))
            Assert.Equal("CheckedOut", Scalar("select status from checked_in where patient_id = @id", New SqlParameter("@id", iPatientId)))
        End Using
    End Sub

    <DatabaseFact>
    Public Sub AssignStoresTheRoomAndTheListShowsIt()
        Dim sLast As String = "Room" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim iPatientId As Integer = AddPatient(sLast, "Ann", "")
        Dim iRoomId As Integer = CInt(Scalar("select isnull(max(room_id), 0) + 1 from rooms"))
        Scalar("insert into rooms (room_id, room_code) values (@id, @code)", New SqlParameter("@id", iRoomId), New SqlParameter("@code", "Room " & iRoomId.ToString))
        Using screen As New CheckInOut()
            screen.Show()
            CheckIn(screen, sLast)
            screen.Activate()
            RowOf(screen, iPatientId).Selected = True
            Find(Of Button)(screen, "pbAssignRoom").PerformClick()
            Dim assign As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) TypeOf f Is SchedulerShared.CheckInAssign)
            Dim rooms As ListBox = Find(Of ListBox)(assign, "lbRooms")
            rooms.SelectedIndex = rooms.FindStringExact("Room " & iRoomId.ToString)
            Find(Of Button)(assign, "btnAssign").PerformClick()
            Assert.Equal("Room " & iRoomId.ToString, RowOf(screen, iPatientId).SubItems(4).Text)
        End Using
    End Sub

    <DatabaseFact>
    Public Sub TheTimerRefreshesTheListUnlessStopped()
        Dim iPatientId As Integer = AddPatient("Timer" & Guid.NewGuid().ToString("N").Substring(0, 8), "Tom", "")
        Using screen As New CheckInOut()
            screen.Show()
            Scalar("insert into checked_in (patient_id, status, create_dt) values (@id, 'CheckedIn', getdate())", New SqlParameter("@id", iPatientId))
            Dim tick = Sub() GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(screen.tUpdateTimer, {EventArgs.Empty})
            Find(Of CheckBox)(screen, "cbStopRefresh").Checked = True
            tick()
            Assert.Null(RowOf(screen, iPatientId))
            Find(Of CheckBox)(screen, "cbStopRefresh").Checked = False
            tick()
            Assert.NotNull(RowOf(screen, iPatientId))
        End Using
    End Sub

    <DatabaseFact>
    Public Sub OutAndAssignWithNoRowSelectedAskForARow()
        Connect()
        Using screen As New CheckInOut()
            screen.Show()
            Find(Of ListView)(screen, "lvCheckedIn").SelectedItems.Clear()
            Assert.Equal({"Please choose a row before pressing Select"}, MessagesOf(Sub() Find(Of Button)(screen, "pbCheckOut").PerformClick()))
            Assert.Equal({"Please choose a row before pressing Select"}, MessagesOf(Sub() Find(Of Button)(screen, "pbAssignRoom").PerformClick()))
        End Using
    End Sub

End Class
