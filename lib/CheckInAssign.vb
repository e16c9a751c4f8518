Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper

Namespace SchedulerShared

    ''' <summary>Assigns a room from the rooms table to a checked-in patient.</summary>
    Public Class CheckInAssign
        Inherits Form

        ''' <summary>Raised once the room is stored, so the check-in list refreshes.</summary>
        Public Event PopulateCheckin()

        ''' <summary>
        ''' The check-in row that the chosen room is written to. It is the only constructor argument
        ''' that the click handler reads.
        ''' </summary>
        Private ReadOnly iCheckedInId As Integer
        Friend WithEvents lbRooms As New ListBox()
        Friend WithEvents btnAssign As New Button()

        Public Sub New(ByVal PatientId As Integer, ByVal CheckedInId As Integer, ByVal PatientName As String)
            Dim rooms As New DataTable()
            iCheckedInId = CheckedInId
            Text = "Assign a room to " & PatientName
            ClientSize = New Size(260, 260)
            lbRooms.SetBounds(10, 10, 240, 200)
            btnAssign.Text = "Assign"
            btnAssign.SetBounds(170, 220, 80, 26)
            lbRooms.Name = "lbRooms"
            btnAssign.Name = "btnAssign"
            Controls.AddRange(New Control() {lbRooms, btnAssign})
            ' The reader is read fully into the table and disposed before the list is bound, so
            ' the list does not depend on an open reader.
            Using rst As SqlDataReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, "select room_id, room_code from rooms order by room_code")
                rooms.Load(rst)
            End Using
            ' DisplayMember and ValueMember are set before DataSource, so the first bind already
            ' shows room_code and SelectedValue yields room_id.
            lbRooms.DisplayMember = "room_code"
            lbRooms.ValueMember = "room_id"
            lbRooms.DataSource = rooms
        End Sub

        Private Sub btnAssign_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAssign.Click, lbRooms.DoubleClick
            ' SelectedValue stays Nothing when the rooms table has no rows. A double-click on the
            ' list also arrives here, through the second Handles clause.
            If lbRooms.SelectedValue Is Nothing Then
                MessageBox.Show("Please choose a room.")
                Exit Sub
            End If
            dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, "update checked_in set room_id = @room where checked_in_id = @id",
                New SqlParameter("@room", CInt(lbRooms.SelectedValue)), New SqlParameter("@id", iCheckedInId))
            ' The event is raised before Close, so its handlers run while this form is still open.
            RaiseEvent PopulateCheckin()
            Close()
        End Sub

    End Class

End Namespace
