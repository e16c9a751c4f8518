Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper

Namespace Melralin.Solutions.chirowrite.patient

    ''' <summary>Finds a patient by name in the patient table and hands the chosen one to the caller.</summary>
    Public Class PatientSearch
        Inherits Form

        ''' <summary>Raised in mode 2: the caller only wants the chosen patient.</summary>
        Public Event PatientSearch(ByVal PatientId As Integer)
        ''' <summary>Raised in the other modes: the patient is passed on to the caller's screen.</summary>
        Public Event PatientSelected(ByVal PatientId As Integer, ByVal PatientName As String, ByVal PatientFromMenu As Boolean, ByVal VisitId As Integer)

        ''' <summary>
        ''' Set once in the constructor and read only by btnSelect_Click to choose which event to
        ''' raise.
        ''' </summary>
        Private ReadOnly iMode As Integer
        Friend WithEvents txtLastName As New TextBox()
        Friend WithEvents txtFirstName As New TextBox()
        Friend WithEvents btnSearch As New Button()
        Friend WithEvents btnSelect As New Button()
        Friend WithEvents btnDetails As New Button()
        Friend WithEvents lvPatients As New ListView()

        Public Sub New(ByVal Mode As Integer)
            iMode = Mode
            Text = "Patient Search"
            ClientSize = New Size(480, 320)
            AddLabel("Last name", 10, 12)
            txtLastName.SetBounds(80, 10, 130, 20)
            AddLabel("First name", 220, 12)
            txtFirstName.SetBounds(290, 10, 100, 20)
            btnSearch.Text = "Search"
            btnSearch.SetBounds(400, 8, 70, 24)
            lvPatients.SetBounds(10, 40, 460, 240)
            lvPatients.View = View.Details
            lvPatients.FullRowSelect = True
            lvPatients.MultiSelect = False
            lvPatients.HideSelection = False
            lvPatients.Columns.Add("Id", 50)
            lvPatients.Columns.Add("Last name", 150)
            lvPatients.Columns.Add("First name", 130)
            lvPatients.Columns.Add("Date of birth", 100)
            btnSelect.Text = "Select"
            btnSelect.SetBounds(400, 288, 70, 24)
            btnDetails.Text = "Details"
            btnDetails.SetBounds(320, 288, 70, 24)
            ' Hidden until the caller calls ShowDetailsButton.
            btnDetails.Visible = False
            txtLastName.Name = "txtLastName"
            btnSearch.Name = "btnSearch"
            btnSelect.Name = "btnSelect"
            Controls.AddRange(New Control() {txtLastName, txtFirstName, btnSearch, lvPatients, btnSelect, btnDetails})
            ' Pressing Enter in either text box runs the search.
            AcceptButton = btnSearch
        End Sub

        ''' <summary>
        ''' Each label gets fixed 70 × 20 bounds at the given position. It has no name and no
        ''' handlers.
        ''' </summary>
        Private Sub AddLabel(ByVal sText As String, ByVal x As Integer, ByVal y As Integer)
            Dim lbl As New Label()
            lbl.Text = sText
            lbl.SetBounds(x, y, 70, 20)
            Controls.Add(lbl)
        End Sub

        ''' <summary>Shows the button that displays the chosen patient's details.</summary>
        Public Sub ShowDetailsButton()
            btnDetails.Visible = True
        End Sub

        Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
            Dim li As ListViewItem
            Dim rst As SqlDataReader
            ' The list is cleared first, so repeated searches replace the results instead of
            ' adding to them.
            lvPatients.Items.Clear()
            ' Both boxes are prefix matches, because "%" is appended to the trimmed text: "Sm"
            ' finds Smith and Smythe, and empty boxes match every name. Rows with a NULL last or
            ' first name never satisfy LIKE and are not listed.
            rst = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text,
                "select patient_id, last_name, first_name, date_of_birth from patient where last_name like @last and first_name like @first order by last_name, first_name",
                New SqlParameter("@last", txtLastName.Text.Trim & "%"), New SqlParameter("@first", txtFirstName.Text.Trim & "%"))
            Do While rst.Read
                ' The item's Text is the patient id. btnSelect_Click and btnDetails_Click read it
                ' back with CInt.
                li = New ListViewItem(rst("patient_id").ToString)
                li.SubItems.Add(sNullToEmpty(rst("last_name")))
                li.SubItems.Add(sNullToEmpty(rst("first_name")))
                ' Column 3 of this query is date_of_birth. A NULL birth date shows as blank
                ' instead of failing the Date cast.
                li.SubItems.Add(If(rst.IsDBNull(3), "", CType(rst("date_of_birth"), Date).ToShortDateString))
                lvPatients.Items.Add(li)
            Loop
            rst.Close()
            ' Selecting the first match lets Select or a double-click act on it without the user
            ' picking a row first.
            If lvPatients.Items.Count > 0 Then lvPatients.Items(0).Selected = True
        End Sub

        Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect.Click, lvPatients.DoubleClick
            Dim li As ListViewItem
            If lvPatients.SelectedItems.Count = 0 Then
                MessageBox.Show("Please choose a patient.")
                Exit Sub
            End If
            li = lvPatients.SelectedItems(0)
            ' Mode 2 passes only the id. Other modes pass the id and "First Last" built from
            ' columns 2 and 1, with False for the menu flag and 0 for the visit id.
            If iMode = 2 Then
                RaiseEvent PatientSearch(CInt(li.Text))
            Else
                RaiseEvent PatientSelected(CInt(li.Text), li.SubItems(2).Text & " " & li.SubItems(1).Text, False, 0)
            End If
            ' The form closes only after the event's handlers have returned.
            Close()
        End Sub

        Private Sub btnDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDetails.Click
            Dim rst As SqlDataReader
            Dim sDetails As String = ""
            ' With no row selected, the button does nothing and shows no message.
            If lvPatients.SelectedItems.Count = 0 Then Exit Sub
            rst = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text,
                "select first_name, last_name, date_of_birth, sex, address_1, city, state, zip, phone_1 from patient where patient_id = @id",
                New SqlParameter("@id", CInt(lvPatients.SelectedItems(0).Text)))
            ' When no row matches the id, sDetails stays "" and an empty message box is shown.
            If rst.Read Then
                ' In this query, date_of_birth is column 2, so the NULL test uses index 2.
                sDetails = sNullToEmpty(rst("first_name")) & " " & sNullToEmpty(rst("last_name")) & vbCrLf &
                    "Born: " & If(rst.IsDBNull(2), "", CType(rst("date_of_birth"), Date).ToShortDateString) & "  Sex: " & sNullToEmpty(rst("sex")) & vbCrLf &
                    sNullToEmpty(rst("address_1")) & vbCrLf & sNullToEmpty(rst("city")) & " " & sNullToEmpty(rst("state")) & " " & sNullToEmpty(rst("zip")) & vbCrLf &
                    "Phone: " & sNullToEmpty(rst("phone_1"))
            End If
            rst.Close()
            MessageBox.Show(sDetails, "Patient Details")
        End Sub

    End Class

End Namespace
