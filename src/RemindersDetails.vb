' Shows one patient's contact details and one clinical decision's name and description, loaded
' once when the form is constructed. The constructor stores both ids and then calls Populate.
' Populate runs two parameterized queries in turn on the shared connection, closing the first
' reader before opening the second.
Option Explicit On

Imports Melralin.Solutions.swdbhelper.dbHelper

Public Class RemindersDetails

    Private patientId As String
    Private decisionId As String

    Public Sub New(ByVal id As String, ByVal patient As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Populate reads decisionId and patientId, so both must be assigned before it is called.
        decisionId = id
        patientId = patient
        Populate()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Populate()
        Dim dtrReader As SqlClient.SqlDataReader
        Dim strSql As String
        Dim i As Integer
        strSql = "select p.patient_id, p.last_name, p.first_name, p.address_1, p.city, p.zip, p.state," & _
        "p.contact_pref, p.phone_1, p.email_address from patient p WHERE p.patient_id = @patientId"

        dtrReader = ExecuteReader(Globals.swglobals.gDBConnection1, CommandType.Text, strSql, New SqlClient.SqlParameter("@patientId", patientId))

        ' If several rows come back, the last row's values stay in the text boxes; if none come
        ' back, the boxes keep whatever text they already had.
        While dtrReader.Read()
            txtLastName.Text = Globals.swglobals.sNullToEmpty(dtrReader("last_name"))
            txtFirstName.Text = Globals.swglobals.sNullToEmpty(dtrReader("first_name"))
            txtContactPref.Text = Globals.swglobals.sNullToEmpty(dtrReader("contact_pref"))
            ' Parts are joined as "address, city, state zip", and the separators appear even when
            ' a part is empty.
            txtAddress.Text = Globals.swglobals.sNullToEmpty(dtrReader("address_1")) & ", " & Globals.swglobals.sNullToEmpty(dtrReader("city")) & ", " & Globals.swglobals.sNullToEmpty(dtrReader("state")) & " " & Globals.swglobals.sNullToEmpty(dtrReader("zip"))
            txtPhone.Text = Globals.swglobals.sNullToEmpty(dtrReader("phone_1"))
            txtEmail.Text = Globals.swglobals.sNullToEmpty(dtrReader("email_address"))

        End While
        ' The first reader is closed here, before the second ExecuteReader reuses gDBConnection1.
        dtrReader.Close()
        strSql = "select name, description from clinical_decisions WHERE decision_id = @decisionId"

        dtrReader = ExecuteReader(Globals.swglobals.gDBConnection1, CommandType.Text, strSql, New SqlClient.SqlParameter("@decisionId", decisionId))
        While dtrReader.Read()
            txtRuleName.Text = Globals.swglobals.sNullToEmpty(dtrReader("name"))
            txtMessage.Text = Globals.swglobals.sNullToEmpty(dtrReader("description"))
        End While
        dtrReader.Close()

    End Sub
End Class
