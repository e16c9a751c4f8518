Imports System.Data.SqlClient
Imports Melralin.Solutions.globals.swglobals
Imports PatientWebService

Namespace XAPI

    ''' <summary>Creates the patient and case rows of an intake candidate, or adds to the chosen ones.</summary>
    Public Class CreatePatient

        ''' <summary>
        ''' With PatientId 0 inserts a new patient from the candidate's demographics; with a chosen patient updates
        ''' its demographics when ImportDemographics is set. With CaseId 0 adds a case for the patient.
        ''' </summary>
        Public Function CreatePatient(ByVal PatientId As Integer, ByVal CaseId As Integer, ByVal dto As SubmitDataDTO, ByRef ErrorMessage As String, ByVal ImportDemographics As Boolean) As Boolean
            ' If dto.Demographics is Nothing, Execute adds no parameters. The insert or update
            ' then fails on the undeclared @ names, and the Catch turns that into a False result
            ' with the server's message.
            Dim d As DemographicsDTO = dto.Demographics
            Try
                If PatientId = 0 Then
                    Execute("insert into patient (last_name, first_name, date_of_birth, sex, address_1, city, state, zip, phone_1, email_address) " &
                            "values (@last, @first, @birth, @sex, @address, @city, @state, @zip, @phone, @email)", d)
                    ' The new patient's id is taken as the highest patient_id after the insert.
                    ' PatientId is ByVal, so this reassignment only feeds the case insert below.
                    PatientId = CInt(Execute("select max(patient_id) from patient", Nothing))
                ElseIf ImportDemographics Then
                    Execute("update patient set last_name = @last, first_name = @first, date_of_birth = @birth, sex = @sex, address_1 = @address, " &
                            "city = @city, state = @state, zip = @zip, phone_1 = @phone, email_address = @email where patient_id = " & PatientId.ToString, d)
                End If
                ' A nonzero CaseId leaves cases untouched. With CaseId 0, the new case belongs to
                ' the id chosen or created above, and its create date comes from dbo.offsetdate
                ' with the global gTimeOffset.
                If CaseId = 0 Then
                    Execute("insert into cases (patient_id, create_dt) values (" & PatientId.ToString & ", dbo.offsetdate(" & gTimeOffset.ToString & "))", Nothing)
                End If
            Catch ex As Exception
                ' ErrorMessage is written only on failure. Steps that already ran are not undone,
                ' so a patient inserted before a failing case insert stays in the table.
                ErrorMessage = ex.Message
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Serves the inserts, the update and the max query alike. ExecuteScalar returns the first
        ''' column of the first row, or Nothing for statements that return no rows.
        ''' </summary>
        Private Function Execute(ByVal sSql As String, ByVal d As DemographicsDTO) As Object
            Using cmd As New SqlCommand(sSql, gDBConnection1)
                If d IsNot Nothing Then
                    ' Nothing strings are sent as "", while a missing birth date becomes DBNull.
                    ' This makes date_of_birth the only column stored as NULL.
                    cmd.Parameters.AddWithValue("@last", If(d.LastName, ""))
                    cmd.Parameters.AddWithValue("@first", If(d.FirstName, ""))
                    cmd.Parameters.AddWithValue("@birth", If(d.DateOfBirth.HasValue, CObj(d.DateOfBirth.Value), DBNull.Value))
                    cmd.Parameters.AddWithValue("@sex", If(d.Sex, ""))
                    cmd.Parameters.AddWithValue("@address", If(d.Address1, ""))
                    cmd.Parameters.AddWithValue("@city", If(d.City, ""))
                    cmd.Parameters.AddWithValue("@state", If(d.State, ""))
                    cmd.Parameters.AddWithValue("@zip", If(d.Zip, ""))
                    cmd.Parameters.AddWithValue("@phone", If(d.Phone, ""))
                    cmd.Parameters.AddWithValue("@email", If(d.Email, ""))
                End If
                Return cmd.ExecuteScalar()
            End Using
        End Function

    End Class

End Namespace
