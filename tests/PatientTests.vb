Imports System.Data.SqlClient
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>
''' Each test drives the screen only through its controls, which Find looks up by name, and then
''' checks both the list and the checked_in rows. Each patient gets a last name made of a prefix
''' plus the first eight hex digits of a new GUID, so searches and rows left in the database by
''' earlier runs cannot match it.
''' </summary>
Public Class PatientTests

    ''' <summary>Adds a patient and returns its id.</summary>
    Private Shared Function AddPatient(ByVal sLast As String, ByVal sFirst As String, ByVal sNick As String) As Integer
        Connect()
        ' The scope_identity() select runs in the same batch as the insert, so Sql returns the new
        ' patient's identity as its scalar result, and CInt converts it from the numeric type that
        ' SQL Server hands back.
        Return CInt(Sql("insert into patient (last_name, first_name, nick_name) values (@p0, @p1, @p2); select scope_identity()", sLast, sFirst, sNick))
    End Function

    Private Shared Function RowOf(ByVal screen As CheckInOut, ByVal PatientId As Integer) As ListViewItem
        ' The list shows the patient id as each item's text. SingleOrDefault returns Nothing when
        ' the patient is not listed, which the tests assert after a check-out. It throws when the
        ' patient is listed twice, so every lookup also checks for duplicate rows.
        Return Find(Of ListView)(screen, "lvCheckedIn").Items.Cast(Of ListViewItem)().SingleOrDefault(Function(li) li.Text = PatientId.ToString)
    End Function

    ''' <summary>Presses In, finds the patient by last name in the search window and picks it.</summary>
    Private Shared Sub CheckIn(ByVal screen As CheckInOut, ByVal sLast As String)
        Find(Of Button)(screen, "pbSearch").PerformClick()
        ' Last takes the search window that opened most recently, so a window left open by an
        ' earlier step is not used.
        Dim search As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) TypeOf f Is melralin.solutions.chirowrite.patient.PatientSearch)
        Find(Of TextBox)(search, "txtLastName").Text = sLast
        Find(Of Button)(search, "btnSearch").PerformClick()
        ' The last name is unique to the test, so the search should find only the patient that was
        ' just added before Select picks it.
        Find(Of Button)(search, "btnSelect").PerformClick()
    End Sub

    <Fact>
    Public Sub CheckInListsThePatientOnceWithTheNicknameAndChecksOut()
        Dim sLast As String = "Checkin" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim iPatientId As Integer = AddPatient(sLast, "Robert", "Bob")
        ' The rule is set before the screen is built, and with "Replace" the test expects the
        ' nickname "Bob" rather than "Robert" in the list.
        swglobals.gNickNameRule = "Replace"
        Using screen As New CheckInOut()
            screen.Show()
            CheckIn(screen, sLast)
            ' The second check-in of the same patient must leave one CheckedIn row and one list
            ' row; RowOf would throw on two list rows.
            CheckIn(screen, sLast)
            Assert.Equal(1, CInt(Sql("select count(*) from checked_in where patient_id = @p0 and status = 'CheckedIn'", iPatientId)))
            Dim row As ListViewItem = RowOf(screen, iPatientId)
            ' Subitem 1 holds the last name, 2 the nickname, 3 the check-in time and 4 the room,
            ' as the room test reads it.
            Assert.Equal({sLast, "Bob"}, {row.SubItems(1).Text, row.SubItems(2).Text})
            ' The time text is the hour, minutes and AM or PM, then a yyyy-MM-dd date, for example
            ' "9:05 AM" followed by the day's date.
            Assert.Matches("^\d{1,2}:\d\d [AP]M \d{4}-\d\d-\d\d$", row.SubItems(3).Text)

            ' Out acts on the selected row; with no row selected it shows the message that the
            ' last test checks.
            row.Selected = True
            Find(Of Button)(screen, "pbCheckOut").PerformClick()
            Assert.Null(RowOf(screen, iPatientId))
            ' Checking out removes the list row, but the checked_in row stays in the table with
            ' its status changed to CheckedOut.
            Assert.Equal("CheckedOut", Sql("select status from checked_in where patient_id = @p0", iPatientId))
        End Using
    End Sub

    <Fact>
    Public Sub AssignStoresTheRoomAndTheListShowsIt()
        Dim sLast As String = "Room" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim iPatientId As Integer = AddPatient(sLast, "Ann", "")
        ' The new room id is one past the highest id in the table, and isnull gives 1 on an empty
        ' table, so the room code "Room n" is new.
        Dim iRoomId As Integer = CInt(Sql("select isnull(max(room_id), 0) + 1 from rooms"))
        Sql("insert into rooms (room_id, room_code) values (@p0, @p1)", iRoomId, "Room " & iRoomId.ToString)
        Using screen As New CheckInOut()
            screen.Show()
            CheckIn(screen, sLast)
            ' Focus comes back to the screen from the search window before the row is selected and
            ' the assign window is opened.
            screen.Activate()
            RowOf(screen, iPatientId).Selected = True
            Find(Of Button)(screen, "pbAssignRoom").PerformClick()
            Dim assign As Form = Application.OpenForms.Cast(Of Form)().Last(Function(f) TypeOf f Is SchedulerShared.CheckInAssign)
            Dim rooms As ListBox = Find(Of ListBox)(assign, "lbRooms")
            ' FindStringExact returns -1 when the room is not listed, and setting SelectedIndex to
            ' -1 leaves no room selected.
            rooms.SelectedIndex = rooms.FindStringExact("Room " & iRoomId.ToString)
            Find(Of Button)(assign, "btnAssign").PerformClick()
            ' After Assign, column 4 of the patient's row shows the room code.
            Assert.Equal("Room " & iRoomId.ToString, RowOf(screen, iPatientId).SubItems(4).Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheTimerRefreshesTheListUnlessStopped()
        Dim iPatientId As Integer = AddPatient("Timer" & Guid.NewGuid().ToString("N").Substring(0, 8), "Tom", "")
        Using screen As New CheckInOut()
            screen.Show()
            ' The row is inserted after the screen has loaded its list, so only a refresh can show
            ' it.
            Sql("insert into checked_in (patient_id, status, create_dt) values (@p0, 'CheckedIn', getdate())", iPatientId)
            ' OnTick is protected on Timer, so reflection calls it on the screen's tUpdateTimer.
            ' This raises Tick at once without waiting for the timer's interval.
            Dim tick = Sub() GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(screen.tUpdateTimer, {EventArgs.Empty})
            Find(Of CheckBox)(screen, "cbStopRefresh").Checked = True
            ' With cbStopRefresh checked, the tick must leave the list unchanged.
            tick()
            Assert.Null(RowOf(screen, iPatientId))
            Find(Of CheckBox)(screen, "cbStopRefresh").Checked = False
            tick()
            Assert.NotNull(RowOf(screen, iPatientId))
        End Using
    End Sub

    ''' <summary>Sets a setting of the start, as its config would, and has the start read the settings again.</summary>
    Private Shared Sub UseSetting(ByVal sName As String, ByVal oValue As Object)
        ' The settings class sits in the OfficeActivities assembly and is found by name, and its
        ' shared Default instance is changed through the indexer. Save is never called, so the
        ' value is changed only in memory.
        Dim settings As Configuration.ApplicationSettingsBase = CType(GetType(OfficeActivities.Program).Assembly.GetType("OfficeActivities.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        settings(sName) = oValue
        OfficeActivities.Program.Connect()
    End Sub

    <Fact>
    Public Sub EnableMultiOfficeListsThisOfficesCheckInsOnly()
        Dim sLast As String = "Office" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim iHere As Integer = AddPatient(sLast, "Ann", "")
        Dim iThere As Integer = AddPatient(sLast, "Ben", "")
        ' Settings are shared by every test in the process, so Finally turns the setting off again
        ' even when an assertion fails.
        UseSetting("EnableMultiOffice", True)
        Try
            ' Both patients are checked in, one at this office (gSystemOfficeId) and one at the
            ' next office id. With multi-office on, only the first should be listed.
            Sql("insert into checked_in (patient_id, status, create_dt, office_id) values (@p0, 'CheckedIn', getdate(), @p1), (@p2, 'CheckedIn', getdate(), @p3)",
                iHere, swglobals.gSystemOfficeId, iThere, swglobals.gSystemOfficeId + 1)
            Using screen As New CheckInOut()
                screen.Show()
                Assert.NotNull(RowOf(screen, iHere))
                Assert.Null(RowOf(screen, iThere))
            End Using
        Finally
            UseSetting("EnableMultiOffice", False)
        End Try
    End Sub

    <Fact>
    Public Sub LaunchCheckinAssignmentsOpensTheRoomWindowAfterACheckIn()
        Dim sLast As String = "Launch" & Guid.NewGuid().ToString("N").Substring(0, 8)
        AddPatient(sLast, "Ann", "")
        UseSetting("LaunchCheckinAssignments", True)
        Try
            Using screen As New CheckInOut()
                screen.Show()
                CheckIn(screen, sLast)
                ' Focus comes back to the screen from the search window.
                GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(screen, {EventArgs.Empty})
                ' Single checks that exactly one room window opened, titled with this patient's
                ' first and last name. Closing it keeps the window from staying open into later
                ' tests.
                Application.OpenForms.OfType(Of SchedulerShared.CheckInAssign)().Single(Function(f) f.Text = "Assign a room to Ann " & sLast).Close()
            End Using
        Finally
            UseSetting("LaunchCheckinAssignments", False)
        End Try
    End Sub

    <Fact>
    Public Sub OutAndAssignWithNoRowSelectedAskForARow()
        Connect()
        Using screen As New CheckInOut()
            screen.Show()
            ' The list may hold rows from other tests, so any selection is cleared first.
            Find(Of ListView)(screen, "lvCheckedIn").SelectedItems.Clear()
            ' MessagesOf returns the message texts shown while the click runs. Out and Assign each
            ' give the same single message.
            Assert.Equal({"Please choose a row before pressing Select"}, MessagesOf(Sub() Find(Of Button)(screen, "pbCheckOut").PerformClick()))
            Assert.Equal({"Please choose a row before pressing Select"}, MessagesOf(Sub() Find(Of Button)(screen, "pbAssignRoom").PerformClick()))
        End Using
    End Sub

End Class

''' <summary>
''' Runs the intake service in process on a background thread, and the candidates it serves are JSON
''' files in a temporary folder. The screen is shown against that service, and the tests check its
''' grid, the patient and case tables, downloaded_candidates and the PDF output.
''' </summary>
Public Class IntakeTests

    ''' <summary>
    ''' The URL is Shared and is Nothing until the service starts, so it also marks that the service
    ''' is already running for the remaining tests.
    ''' </summary>
    Private Shared sServiceURL As String
    Private Shared sCandidates As String

    ''' <summary>Starts the intake service stand-in once, on a loopback port, serving a fresh candidate folder.</summary>
    Private Shared Sub StartService()
        Connect()
        If sServiceURL Is Nothing Then
            ' Port 0 has the OS pick a free loopback port. The listener is stopped straight away
            ' so the service can bind to the same port.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            sServiceURL = "http://127.0.0.1:" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString & "/"
            listener.Stop()
            sCandidates = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
            IO.Directory.CreateDirectory(sCandidates)
            ' The thread is a background thread so it does not keep the test process alive. The
            ' 300 ms sleep gives the service time to start listening before the first request.
            Dim service As New Threading.Thread(Sub() IntakeService.Main({sServiceURL, sCandidates})) With {.IsBackground = True}
            service.Start()
            Threading.Thread.Sleep(300)
        End If
        ' The URL is set on every call because the globals are shared with other test classes.
        swglobals.gGetChiroIntakePatientsURLDebug = sServiceURL
        ' Candidate files from earlier tests are deleted so each test sees only the candidates it
        ' writes.
        For Each file As String In IO.Directory.GetFiles(sCandidates)
            IO.File.Delete(file)
        Next
        ' The screen writes its PDFs into the output folder, which
        ' GeneratePdfWritesTheCandidatesPdf then searches.
        IO.Directory.CreateDirectory(swglobals.gApplicationDirectory & "output")
    End Sub

    ''' <summary>Writes a candidate created today and returns its id.</summary>
    Private Shared Function AddCandidate(ByVal sFirst As String, ByVal sLast As String) As Long
        ' Random.Next excludes its upper bound, so the id falls between 100000 and 999999998. The
        ' same id is used as the file name and as CandidateId.
        Dim lId As Long = New Random().Next(100000, 999999999)
        ' The JSON is built by concatenation, so names must not contain quotes. CreateDate is
        ' today, so the candidate falls in the screen's default date range, which the search test
        ' shows starts and ends today.
        IO.File.WriteAllText(IO.Path.Combine(sCandidates, lId.ToString & ".json"),
            "{""CandidateId"": " & lId.ToString & ", ""Name"": """ & sFirst & " " & sLast & """, ""DateOfBirth"": ""1980-02-01"", ""Address"": ""1 Main St"", " &
            """Phone"": ""555-0100"", ""CreateDate"": """ & Today.ToString("yyyy-MM-dd") & """, ""Data"": {""Demographics"": {""FirstName"": """ & sFirst &
            """, ""LastName"": """ & sLast & """, ""DateOfBirth"": ""1980-02-01"", ""Sex"": ""F"", ""City"": ""Dayton""}, ""Insurance"": {""Company"": ""Acme""}}}")
        Return lId
    End Function

    Private Shared Function Rows(ByVal screen As ChiroIntakePatients) As List(Of C1.Win.C1FlexGrid.Row)
        ' Skip(1) drops the grid's header row, so the list holds only candidate rows.
        Return screen.fgPatientList.Rows.Cast(Of C1.Win.C1FlexGrid.Row)().Skip(1).ToList()
    End Function

    <Fact>
    Public Sub SearchListsTheCandidatesAndHidesDownloadedOnesUnlessAsked()
        StartService()
        AddCandidate("Ann", "Able")
        Dim lDownloaded As Long = AddCandidate("Ben", "Baker")
        Sql("insert into downloaded_candidates (candidate_id, create_dt) values (@p0, getdate())", lDownloaded)
        Using screen As New ChiroIntakePatients()
            screen.Show()
            ' The downloaded candidate stays in the grid as a hidden row rather than being left
            ' out, so both rows are counted.
            Assert.Equal(2, Rows(screen).Count)
            Assert.Equal({lDownloaded.ToString}, Rows(screen).Where(Function(r) Not r.Visible).Select(Function(r) r("candidate_id").ToString))
            ' The Patient column ends with the first name and then the last name. The "1980-02-01"
            ' birth date is expected as month/day/year, trimmed.
            Assert.Contains(Rows(screen), Function(r) r("Patient").ToString.EndsWith("Ann Able") AndAlso r("Address").ToString = "1 Main St" AndAlso r("Date_of_Birth").ToString.Trim = "2/1/1980")
            Assert.Equal({Today.ToShortDateString, Today.ToShortDateString}, {screen.dtpFromDate.Text, screen.dtpToDate.Text})
            screen.cbIncludeDownloaded.Checked = True
            Assert.True(Rows(screen).All(Function(r) r.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub DownloadCreatesThePatientAndMarksTheCandidate()
        StartService()
        Dim sLast As String = "Intake" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim lId As Long = AddCandidate("Cora", sLast)
        Using screen As New ChiroIntakePatients()
            screen.Show()
            ' Setting the row's "select" cell marks that candidate for the download.
            Rows(screen).Single()("select") = True
            Assert.Equal({"Patients have been added to your system."}, MessagesOf(Sub() screen.btnDownloadClients.PerformClick()))
        End Using
        Assert.Equal("Cora", Sql("select first_name from patient where last_name = @p0", sLast))
        ' A download creates the patient and also exactly one case for it.
        Assert.Equal(1, CInt(Sql("select count(*) from cases c, patient p where c.patient_id = p.patient_id and p.last_name = @p0", sLast)))
        ' The candidate id is recorded in downloaded_candidates, which is what hides it in later
        ' searches.
        Assert.Equal(1, CInt(Sql("select count(*) from downloaded_candidates where candidate_id = @p0", lId)))
    End Sub

    <Fact>
    Public Sub GeneratePdfWritesTheCandidatesPdf()
        StartService()
        Dim sLast As String = "Pdf" & Guid.NewGuid().ToString("N").Substring(0, 6)
        AddCandidate("Dora", sLast)
        Using screen As New ChiroIntakePatients()
            screen.Show()
            Rows(screen).Single()("select") = True
            ' Mono can't hand a document to a viewer (Process.Start of a PDF fails), so the screen shows that error
            ' after writing the file and counts it as not opened.
            Assert.StartsWith("PDF(s) Done generating.", MessagesOf(Sub() screen.pbGeneratePDF.PerformClick()).Last())
            ' The PDF's file name contains the first name run into the last name, for example
            ' "Dora" followed by "Pdf" and six hex digits. Single checks that exactly one such
            ' file was written.
            Dim pdf As String = IO.Directory.GetFiles(swglobals.gApplicationDirectory & "output", "*Dora" & sLast & "*.pdf").Single()
            ' A PDF file starts with the "%PDF" header.
            Assert.StartsWith("%PDF", IO.File.ReadAllText(pdf).Substring(0, 4))
        End Using
    End Sub

End Class
