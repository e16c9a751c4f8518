' Shows the patients whose checked_in row has status CheckedIn, joined to patient and rooms, and
' lets staff check a patient in through a patient search, check the selected visit out, or open
' room assignment for it. Every change writes SQL and then calls Populate, which rebuilds the list
' and reselects the previously selected patient id. A timer also calls Populate unless
' cbStopRefresh is ticked. When gLaunchCheckinAssignments is on, a search check-in sets
' bJustDidCheckin, and the next Activated event opens room assignment for the selected row.
Imports melralin.solutions.chirowrite.patient
Imports melralin.solutions.globals.swglobals

Public Class CheckInOut

	Public Event PatientSelected(ByVal PatientId As Integer, ByVal PatientName As String, ByVal PatientFromMenu As Boolean)

	''' <summary>
	''' Set only by PatientSearched, and read and cleared by the next Activated event.
	''' </summary>
	Dim bJustDidCheckin As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

           Populate()
           ' Preselects the first row so the buttons act on it straight away; skipped when nobody
           ' is checked in.
           If lvCheckedIn.Items.Count > 0 Then
               lvCheckedIn.Focus()
               lvCheckedIn.Items(0).Selected = True
               lvCheckedIn.Select()
           End If

	End Sub

	Public Sub Populate()
		Dim rst As SqlClient.SqlDataReader
		Dim sFirstName As String = ""
		Dim sLastName As String = ""
		Dim li As ListViewItem
		Dim lRowId As Integer
		Dim sNickName As String = ""
		Dim sSelect As String
		Dim li2 As ListViewItem

		'Save the patient id of the current selection so we can select it again later
		If Me.lvCheckedIn.SelectedItems.Count > 0 Then
			' The patient id text is implicitly converted to Integer; with no selection lRowId
			' stays 0.
			lRowId = Me.lvCheckedIn.SelectedItems(0).SubItems(0).Text
		End If
		Me.lvCheckedIn.Items.Clear()
		' Column order matters: rst.IsDBNull(4) reads room_code by ordinal.
		sSelect = "select a.patient_id, a.last_name, a.first_name, b.create_dt, c.room_code, checked_in_id, a.nick_name " & _
				  "  from patient a " & _
				  " inner join checked_in b on a.patient_id = b.patient_id " & _
				  " left outer join rooms c on b.room_id = c.room_id " & _
				  " where b.status = 'CheckedIn' "
           If gEnableMultiOffice Then
               sSelect += " and b.office_id = " & gSystemOfficeId.ToString()
           End If

           ' Sorts by the second selected column, last_name.
           sSelect += " order by 2"
		rst = melralin.solutions.swdbhelper.dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSelect)
		Do While rst.Read
               li = New ListViewItem(CType(rst("patient_id"), String))
               sFirstName = sNullToEmpty(rst("first_name"))
               sLastName = sNullToEmpty(rst("last_name"))
               sNickName = sNullToEmpty(rst("nick_name"))
               li.SubItems.Add(sLastName)
               ' With first name Robert and nickname Bob, the Replace rule shows Bob and the
               ' Combine rule shows Robert "Bob"; any other rule value leaves Robert.
               If sNickName <> "" Then
                   If gNickNameRule = "Replace" Then
                       sFirstName = sNickName
                   ElseIf gNickNameRule = "Combine" Then
                       sFirstName += " """ & sNickName & """"
                   End If
               End If
               li.SubItems.Add(sFirstName)
               ' The "u" format begins with yyyy-MM-dd, so Substring(0, 10) keeps just the date,
               ' giving "h:mm tt yyyy-MM-dd".
               li.SubItems.Add(CType(rst("create_dt"), Date).ToString("h:mm tt") & " " & CType(rst("create_dt"), Date).ToString("u").Substring(0, 10))

               ' room_code is null from the left join when no room is assigned.
               If Not rst.IsDBNull(4) Then
                   li.SubItems.Add(rst("room_code"))
               Else
                   li.SubItems.Add("")
               End If
               ' Sub-item 5 holds checked_in_id, which checkout and room assignment read to
               ' identify the visit.
               li.SubItems.Add(rst("checked_in_id").ToString)

               lvCheckedIn.AddRow(li)
		Loop
		rst.Close()

		' Restores the earlier selection by matching the patient id saved before the list was
		' cleared.
		For Each li2 In Me.lvCheckedIn.Items
			If Not li2.SubItems(0) Is Nothing Then
				If CInt(li2.SubItems(0).Text) = lRowId Then
					Me.lvCheckedIn.SelectedIndices.Add(li2.Index)
				End If
			End If
		Next li2

	End Sub

	Private Sub pbSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbSearch.Click
		Dim frmPatientSearch As PatientSearch

		' Tell patient search to just get the patient selected and not pass it
		'  on to the other part of the system.
		frmPatientSearch = New PatientSearch(2)
		CenterMdiWindow(frmPatientSearch)
		AddHandler frmPatientSearch.PatientSearch, AddressOf PatientSearched
		frmPatientSearch.Show()
	End Sub

	Private Sub pbOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCheckOut.Click
		Dim sSql As String

		If Me.lvCheckedIn.SelectedItems.Count > 0 Then
			' Matches on both patient id and checked_in_id so only the selected visit is closed.
			sSql = "update checked_in set status = 'CheckedOut', checked_out_dt = dbo.offsetdate(" & gTimeOffset.ToString() & ") where patient_id = " & _
			   Me.lvCheckedIn.SelectedItems(0).SubItems(0).Text & " and checked_in_id = " & Me.lvCheckedIn.SelectedItems(0).SubItems(5).Text
			melralin.solutions.swdbhelper.dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)
			Me.Populate()
		Else
			MessageBox.Show("Please choose a row before pressing Select")
		End If

	End Sub
	Private Sub PatientSearched(ByVal PatientId As Integer)
		Dim iRow As Integer = 0
		Dim sSql As String

           ' office_id is written as SQL null when gSystemOfficeId is 0 or less.
           Dim sOfficeId As String = "null"
           If gSystemOfficeId > 0 Then
               sOfficeId = gSystemOfficeId.ToString()
           End If
		' The not-exists guard skips the insert when the patient is already checked in, so no
		' duplicate visit is created; the list is still refreshed.
		sSql = "if not exists (select * from checked_in where patient_id = " & PatientId.ToString & " and status = 'CheckedIn') "
           sSql += " insert into checked_in (patient_id, room_location, status, create_dt, create_employee_id, office_id) values (" & _
                           PatientId.ToString & ", null, 'CheckedIn', dbo.offsetdate(" & gTimeOffset.ToString() & "), " & gnEmployeeId.ToString & ", " & sOfficeId & ")"
		melralin.solutions.swdbhelper.dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSql)
		Me.Populate()

		If gLaunchCheckinAssignments = True Then
			' Setting iRow to Count, followed by the increment, ends the loop after the first
			' match.
			Do While iRow < Me.lvCheckedIn.Items.Count
				If Me.lvCheckedIn.Items(iRow).SubItems(0).Text.Trim = PatientId.ToString.Trim Then
					Me.lvCheckedIn.Items(iRow).Selected() = True
					bJustDidCheckin = True
					iRow = Me.lvCheckedIn.Items.Count
				End If
				iRow = iRow + 1
			Loop
		End If


	End Sub

	Private Sub pbAssignRoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbAssignRoom.Click
		Dim frmCheckInAssign As SchedulerShared.CheckInAssign

		If Me.lvCheckedIn.SelectedItems.Count > 0 Then
			' Passes patient id, checked_in_id and a "first last" name built from sub-items 2 and
			' 1.
			frmCheckInAssign = New SchedulerShared.CheckInAssign(CInt(Me.lvCheckedIn.SelectedItems(0).SubItems(0).Text), CInt(Me.lvCheckedIn.SelectedItems(0).SubItems(5).Text), Me.lvCheckedIn.SelectedItems(0).SubItems(2).Text & " " & Me.lvCheckedIn.SelectedItems(0).SubItems(1).Text)
			' Lets the assignment form refresh this list after it saves.
			AddHandler frmCheckInAssign.PopulateCheckin, AddressOf Populate
			frmCheckInAssign.MdiParent = Me.MdiParent
			CenterMdiWindow(frmCheckInAssign)
			frmCheckInAssign.Show()
		Else
			MessageBox.Show("Please choose a row before pressing Select")
		End If

	End Sub

	Private Sub CheckInOut_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		' The flag is cleared whether or not it was set, so assignment opens only once per
		' check-in.
		If bJustDidCheckin = True Then
			pbAssignRoom_Click(Me, EventArgs.Empty)
		End If

		bJustDidCheckin = False
	End Sub

	Private Sub tUpdateTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tUpdateTimer.Tick
		If Me.cbStopRefresh.Checked = False Then
			Me.Populate()
		End If
	End Sub


End Class
