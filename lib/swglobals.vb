' Stands in for the maker's globals module (Melralin.Solutions.globals.swglobals): the globals the start
' sets and the helpers the screens share.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text

Namespace Melralin.Solutions.globals

    ''' <summary>The program's globals, set by the start, and the helpers the screens share.</summary>
    Public Module swglobals

        Public gDBConnection1 As SqlConnection
        Public gDBConnection2 As SqlConnection
        ''' <summary>Also the connection of GetKey and AuditInsert, so a screen's open reader on 1 or 2 does not block them.</summary>
        Public gDBConnection4 As SqlConnection
        Public gnEmployeeId As Integer
        Public gSystemOfficeId As Integer
        Public gTimeOffset As Integer
        Public gNickNameRule As String = ""
        Public gApplicationExeDirectory As String = ""
        ''' <summary>The program's data folder (it holds output\), ending in a separator.</summary>
        Public gApplicationDirectory As String = ""
        Public gEnableMultiOffice As Boolean
        Public gLaunchCheckinAssignments As Boolean
        Public gCallFromScheduler As Boolean
        Public gSystemDebugLevel As Integer
        Public gDebugHealthVault As Boolean
        Public gInPhaseEnabled As Boolean
        Public gDefaultDiagnosisCategoryId As Integer
        Public gnCurrentPatientId As Integer
        ''' <summary>The Meaningful Use reporting period; the calendar year unless the start sets it.</summary>
        Public gMeaningfulUseFromDt As Date = New Date(Today.Year, 1, 1)
        Public gMeaningfulUseToDt As Date = New Date(Today.Year, 12, 31)
        Public gWebServiceProviderId As Integer
        Public gChiroIntakeWebServiceProviderIdDebug As String = ""
        Public gGetChiroIntakePatientsURLDebug As String = ""
        ''' <summary>Values a called screen hands back to its caller.</summary>
        Public gTempInteger1 As Integer
        Public gTempInteger2 As Integer
        ''' <summary>The pass phrase EncryptionAES derives its key from.</summary>
        Public gEncryptionKey As String = "Melralin.Solutions"

        ''' <summary>The value as text; Nothing and DBNull give "".</summary>
        Public Function sNullToEmpty(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

        ''' <summary>The value as an Integer; Nothing, DBNull and "" give 0.</summary>
        Public Function intNullToEmpty(ByVal value As Object) As Integer
            If sNullToEmpty(value) = "" Then Return 0
            Return CInt(value)
        End Function

        ''' <summary>The value as a Long; Nothing, DBNull and "" give 0.</summary>
        Public Function bigintNullToEmpty(ByVal value As Object) As Long
            If sNullToEmpty(value) = "" Then Return 0
            Return CLng(value)
        End Function

        ''' <summary>The value as a Date; Nothing, DBNull and "" give Date.MinValue (year 1).</summary>
        Public Function dtNullToEmpty(ByVal value As Object) As Date
            If sNullToEmpty(value) = "" Then Return Date.MinValue
            Return CDate(value)
        End Function

        ''' <summary>Doubles single quotes, for text put inside a quoted SQL literal.</summary>
        Public Function FixQuotesForSql(ByVal text As String) As String
            Return Replace(text, "'", "''")
        End Function

        ''' <summary>The next key of the table, MAX(column) + 1 (1 for an empty table); nothing is reserved.</summary>
        Public Function GetKey(ByVal table As String, ByVal column As String) As Integer
            Dim reader As SqlDataReader = swdbhelper.dbHelper.ExecuteReader(gDBConnection4, CommandType.Text,
                "select isnull(max([" & column & "]), 0) + 1 from [" & table & "]")
            Try
                reader.Read()
                Return CInt(reader(0))
            Finally
                reader.Close()
            End Try
        End Function

        ''' <summary>Makes the form a child of the main MDI window, placed in the middle of it; call before Show.</summary>
        Public Sub CenterMdiWindow(ByVal form As Form)
            Dim parent As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.IsMdiContainer)
            If parent Is Nothing Then
                form.StartPosition = FormStartPosition.CenterScreen
                Return
            End If
            form.MdiParent = parent
            Dim client As MdiClient = parent.Controls.OfType(Of MdiClient)().First()
            form.StartPosition = FormStartPosition.Manual
            form.Location = New Point(Math.Max(0, (client.ClientSize.Width - form.Width) \ 2),
                                      Math.Max(0, (client.ClientSize.Height - form.Height) \ 2))
        End Sub

        ''' <summary>
        ''' Writes a row of the audit trail (table audit_trail): who (gnEmployeeId) did what, when, on
        ''' which screen, for which patient, case and visit.
        ''' </summary>
        Public Sub AuditInsert(ByVal screenId As Integer, ByVal patientId As Integer, ByVal caseId As Integer,
                               ByVal visitId As Integer, ByVal description As String, ByVal notes As String,
                               ByVal tableName As String, ByVal action As String, ByVal actionType As String)
            swdbhelper.dbHelper.ExecuteNonQuery(gDBConnection4, CommandType.Text,
                "insert into audit_trail (audit_dt, employee_id, screen_id, patient_id, case_id, visit_id, description, notes, table_name, action, action_type) " &
                "values (dbo.offsetdate(@offset), @employee, @screen, @patient, @case, @visit, @description, @notes, @table, @action, @type)",
                New SqlParameter("@offset", gTimeOffset), New SqlParameter("@employee", gnEmployeeId),
                New SqlParameter("@screen", screenId), New SqlParameter("@patient", patientId),
                New SqlParameter("@case", caseId), New SqlParameter("@visit", visitId),
                New SqlParameter("@description", description), New SqlParameter("@notes", notes),
                New SqlParameter("@table", tableName), New SqlParameter("@action", action),
                New SqlParameter("@type", actionType))
        End Sub

        ''' <summary>Appends the message, with the time, to ErrorLog.txt in the program's folder.</summary>
        Public Sub LogErrorToFile(ByVal message As String)
            File.AppendAllText(gApplicationExeDirectory & "ErrorLog.txt", Now.ToString("u") & " " & message & vbCrLf)
        End Sub

        ''' <summary>The CDC race code (CDCREC) of a race as the patient record names it; "" for others.</summary>
        Public Function getRaceCode(ByVal race As String) As String
            Select Case race
                Case "American Indian or Alaska Native" : Return "1002-5"
                Case "Asian" : Return "2028-9"
                Case "Black or African American" : Return "2054-5"
                Case "Native Hawaiian or Other Pacific Islander" : Return "2076-8"
                Case "White" : Return "2106-3"
                Case "Other Race" : Return "2131-1"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>The CDC ethnicity code of an ethnicity id: 2 is Hispanic or Latino, any other id is not.</summary>
        Public Function getEthnicCode(ByVal ethnicityId As Integer) As String
            If ethnicityId = 2 Then Return "2135-2"
            Return "2186-5"
        End Function

        ''' <summary>The CDC ethnicity code of an ethnicity description; "" for others.</summary>
        Public Function getEthnicCode(ByVal ethnicity As String) As String
            Select Case ethnicity
                Case "Hispanic or Latino" : Return "2135-2"
                Case "Not Hispanic or Latino" : Return "2186-5"
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' AES (CBC, PKCS7) with a key of keySize bits taken from the SHA-256 of gEncryptionKey.
        ''' Mode 1 encrypts text to base64 (a fresh IV, then the cipher text); mode 2 decrypts that back.
        ''' </summary>
        Public Function EncryptionAES(ByVal text As String, ByVal mode As Integer, Optional ByVal keySize As Integer = 128) As String
            Using cipher As Aes = Aes.Create(), sha As SHA256 = SHA256.Create()
                cipher.KeySize = keySize
                cipher.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(gEncryptionKey)).Take(keySize \ 8).ToArray()
                If mode = 1 Then
                    cipher.GenerateIV()
                    Dim plain As Byte() = Encoding.UTF8.GetBytes(text)
                    Using encryptor As ICryptoTransform = cipher.CreateEncryptor()
                        Return Convert.ToBase64String(cipher.IV.Concat(encryptor.TransformFinalBlock(plain, 0, plain.Length)).ToArray())
                    End Using
                ElseIf mode = 2 Then
                    Dim data As Byte() = Convert.FromBase64String(text)
                    cipher.IV = data.Take(16).ToArray()
                    Using decryptor As ICryptoTransform = cipher.CreateDecryptor()
                        Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 16, data.Length - 16))
                    End Using
                Else
                    Throw New ArgumentOutOfRangeException("mode", mode, "1 encrypts, 2 decrypts.")
                End If
            End Using
        End Function

        ''' <summary>Writes the hash of the file to hashFile as hex text: mode 1 SHA-1, mode 2 SHA-256.</summary>
        Public Sub CreateHashFile(ByVal fileName As String, ByVal hashFile As String, ByVal mode As Integer)
            Using algorithm As HashAlgorithm = If(mode = 1, CType(SHA1.Create(), HashAlgorithm), SHA256.Create()),
                  stream As FileStream = File.OpenRead(fileName)
                File.WriteAllText(hashFile, BitConverter.ToString(algorithm.ComputeHash(stream)).Replace("-", ""))
            End Using
        End Sub

        ''' <summary>
        ''' E-mails data as an attachment named attachmentName, through the mail server in
        ''' system_settings. Shows what went wrong and returns False when it can't.
        ''' </summary>
        ''' <param name="patientId">The patient the mail is about (0: none); sending does not use it.</param>
        Public Function SendAttachment(ByVal patientId As Integer, ByVal sendTo As String, ByVal cc As String,
                                       ByVal subject As String, ByVal body As String, ByVal data As Byte(),
                                       ByVal attachmentName As String) As Boolean
            Dim server As String = "", userName As String = "", password As String = "", secure As String = "", authenticate As String = ""
            Dim port As Integer = 25
            Dim reader As SqlDataReader = swdbhelper.dbHelper.ExecuteReader(gDBConnection4, CommandType.Text,
                "select mail_server, mail_username, mail_password, mail_secure_ssl, mail_authenticate, mail_port from system_settings")
            While reader.Read()
                server = sNullToEmpty(reader("mail_server"))
                userName = sNullToEmpty(reader("mail_username"))
                password = sNullToEmpty(reader("mail_password"))
                secure = sNullToEmpty(reader("mail_secure_ssl"))
                authenticate = sNullToEmpty(reader("mail_authenticate"))
                If intNullToEmpty(reader("mail_port")) > 0 Then port = intNullToEmpty(reader("mail_port"))
            End While
            reader.Close()
            Try
                Using message As New MailMessage(userName, sendTo, subject, body),
                      client As New SmtpClient(server, port)
                    If cc.Trim() <> "" Then message.CC.Add(cc)
                    message.Attachments.Add(New Attachment(New MemoryStream(data), attachmentName))
                    client.EnableSsl = secure = "Implicit" OrElse secure = "Explicit"
                    If authenticate = "Y" Then client.Credentials = New Net.NetworkCredential(userName, password)
                    client.Send(message)
                End Using
                Return True
            Catch ex As Exception
                MessageBox.Show("Unable to send message" & vbCrLf & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The reminder list (combo box 40) is read fresh from the database by every LoadComboBox,
        ''' so there is no kept copy of the categories to reload.
        ''' </summary>
        Public Sub ReLoadReminderCategories()
        End Sub

    End Module

End Namespace
