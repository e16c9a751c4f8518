Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports Melralin.Solutions.swdbhelper

Namespace SchedulerShared

    ''' <summary>
    ''' Picks an existing patient and one of its cases for an intake download. On OK the chosen ids are left in
    ''' gTempInteger1 (patient) and gTempInteger2 (case, 0 for a new case).
    ''' </summary>
    Public Class SearchPatientAndCase
        Inherits Form

        Friend WithEvents txtName As New TextBox()
        Friend WithEvents btnSearch As New Button()
        Friend WithEvents lvPatients As New ListView()
        Friend WithEvents lvCases As New ListView()
        Friend WithEvents btnOK As New Button()

        Public Sub New(ByVal PatientName As String)
            Text = "Choose the patient and case"
            ClientSize = New Size(480, 360)
            txtName.SetBounds(10, 10, 370, 20)
            ' Keeps only the text after the first ", ", so "Smith, John" pre-fills the search box
            ' with "John" and a name without a comma is used whole.
            txtName.Text = If(PatientName.Contains(", "), PatientName.Substring(PatientName.IndexOf(", ") + 2), PatientName).Trim
            btnSearch.Text = "Search"
            btnSearch.SetBounds(390, 8, 80, 24)
            SetUpList(lvPatients, 40, 180, "Id", "Patient", "Date of birth")
            SetUpList(lvCases, 230, 90, "Case", "Created", "")
            btnOK.Text = "OK"
            btnOK.SetBounds(390, 328, 80, 26)
            Controls.AddRange(New Control() {txtName, btnSearch, lvPatients, lvCases, btnOK})
            ' Enter in the search box runs the search rather than OK, and no search runs until
            ' then, so both lists start empty.
            AcceptButton = btnSearch
        End Sub

        Private Sub SetUpList(ByVal lv As ListView, ByVal y As Integer, ByVal h As Integer, ByVal ParamArray columns() As String)
            lv.SetBounds(10, y, 460, h)
            lv.View = View.Details
            lv.FullRowSelect = True
            lv.MultiSelect = False
            lv.HideSelection = False
            For Each sColumn As String In columns
                ' The "Patient" column gets 250 pixels and every other column 100.
                lv.Columns.Add(sColumn, If(sColumn = "Patient", 250, 100))
            Next
        End Sub

        ''' <summary>
        ''' The first reader column becomes the item text, which the click handlers later read with
        ''' CInt as an id, and the second becomes the first sub-item.
        ''' </summary>
        Private Sub Fill(ByVal lv As ListView, ByVal rst As SqlDataReader)
            Dim li As ListViewItem
            lv.Items.Clear()
            Do While rst.Read
                li = New ListViewItem(rst(0).ToString)
                li.SubItems.Add(sNullToEmpty(rst(1)))
                ' Only the three-column patient query has a third column, read as a Date for the
                ' date of birth, so the case list's creation date comes through column 1 as plain
                ' text.
                If rst.FieldCount > 2 Then li.SubItems.Add(If(rst.IsDBNull(2), "", CType(rst(2), Date).ToShortDateString))
                lv.Items.Add(li)
            Loop
            rst.Close()
            ' Selecting the first patient raises SelectedIndexChanged, which loads that patient's
            ' cases; in the case list it preselects the lowest case id, so OK returns that case
            ' unless the user clears the selection.
            If lv.Items.Count > 0 Then lv.Items(0).Selected = True
        End Sub

        Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
            ' Wrapping the text in % matches it anywhere in "first last", "last first" or the last
            ' name, so "ohn" finds "John Smith".
            Fill(lvPatients, dbHelper.ExecuteReader(gDBConnection1, CommandType.Text,
                "select patient_id, last_name + ', ' + first_name, date_of_birth from patient " &
                "where first_name + ' ' + last_name like @name or last_name + ' ' + first_name like @name or last_name like @name order by last_name, first_name",
                New SqlParameter("@name", "%" & txtName.Text.Trim & "%")))
        End Sub

        Private Sub lvPatients_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvPatients.SelectedIndexChanged
            ' The event also fires when the selection is cleared; leaving here keeps the previous
            ' patient's cases on screen.
            If lvPatients.SelectedItems.Count = 0 Then Exit Sub
            Fill(lvCases, dbHelper.ExecuteReader(gDBConnection1, CommandType.Text,
                "select case_id, create_dt from cases where patient_id = @id order by case_id",
                New SqlParameter("@id", CInt(lvPatients.SelectedItems(0).Text))))
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            If lvPatients.SelectedItems.Count = 0 Then
                MessageBox.Show("Please choose a patient.")
                Exit Sub
            End If
            gTempInteger1 = CInt(lvPatients.SelectedItems(0).Text)
            ' With no case selected the case id becomes 0.
            gTempInteger2 = If(lvCases.SelectedItems.Count > 0, CInt(lvCases.SelectedItems(0).Text), 0)
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
