' A Windows Forms dialog that composes and sends a Direct secure message through a phiMail
' connector, then logs it in the direct_email table. Each constructor fills the form for one use
' (new message, reply, message to the current patient, forward, or a file passed in by the
' caller), and each one except the file constructor reads the server settings from MU_Setup.
' Clicking Send runs Start, which opens and authenticates a new connector. It then adds the
' recipient, subject, body and every grid attachment, sends, and closes the connector. The
' attachment grid keeps row 0 as its header, so every loop over it skips that row.
Imports System.Windows.Forms
Imports System.IO
Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports EMRDirect.phiMail
Imports melralin.solutions.swdbhelper
Imports melralin.solutions.globals.swglobals
Imports SocketTools
Public Class SendDirectEmail

    Private pc As PhiMailConnector
    Private server As String = Nothing
    Private user As String = Nothing
    Private password As String = Nothing
    Private port As Integer = 0
    Private testRecipient As String = ""
    Private message_id As String = Nothing
    Private _message As String = ""
    Private _subject As String = ""
    Private _contact As String = ""
    Private _attachment_dir As String = ""
    Private _type As Integer
    Private _ProviderId As Integer

    Public Sub New()
        InitializeComponent()
        ' Fills server, user, password, port and _attachment_dir, which btSend_Click checks before
        ' it allows a send.
        SetCredentials()
        PopulateContacts()
        ' Keeps only the fixed header row, so the grid starts with no attachments.
        fgAttachment.Rows.Count = 1
    End Sub

    'for a reply email
    Public Sub New(ByVal to_email As String, ByVal subject As String, ByVal attachment As String)
        InitializeComponent()
        SetCredentials()
        fgAttachment.Rows.Count = 1
        ' The recipient and subject are locked, so a reply can only go back to the given address.
        cmbContacts.Text = to_email
        cmbContacts.Enabled = False
        txtSubject.Text = subject & ": REPLY"
        txtSubject.Enabled = False

    End Sub

    'for a compose to patient email
    Public Sub New(ByVal patient_id As String)
        InitializeComponent()
        SetCredentials()
        fgAttachment.Rows.Count = 1
        ' Reads the current patient from gnCurrentPatientId, not from the patient_id argument.
        GetPatientContacts()
    End Sub

    'for forward
    Public Sub New(ByVal subject As String, ByVal message As String, ByVal direct_email_id As Integer)
        InitializeComponent()
        SetCredentials()
        PopulateContacts()
        fgAttachment.Rows.Count = 1
        txtSubject.Text = subject & ": Forward"
        txtSubject.Enabled = False
        txtMsg.Text = message
        txtMsg.Enabled = False
        ' Loads the files that Attach stored for the forwarded message, under the Attachments
        ' folder named after its direct_email_id.
        ListAttachments(_attachment_dir & "\Attachments\" & direct_email_id.ToString)

    End Sub
    Public Sub New(ByVal attachment As String, ByVal filename As String, ByVal ccdaSend As Boolean, ByVal Type As Integer, ByVal ProviderId As Integer)
        InitializeComponent()
        ' When ccdaSend is False, no credentials are loaded, so btSend_Click shows "Unable to send
        ' message."
        If ccdaSend = True Then
            SetCredentials()
            PopulateContacts()
            fgAttachment.Rows.Count = 1
            ListAttachmentsCCDA(attachment, filename)
        End If
        ' A type of 1 or 2 makes a successful send also record a transition of care for
        ' _ProviderId.
        _type = Type
        _ProviderId = ProviderId
    End Sub

    Private Sub btSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSend.Click
        ' The string tests fail for empty as well as Nothing values, and the port must not be 0,
        ' so a missing MU_Setup row blocks the send.
        If (password <> Nothing) And (user <> Nothing) And (server <> Nothing) And (port <> 0) Then
            Send()
        Else
            MsgBox("Unable to send message.")
        End If

    End Sub

    Private Sub btnAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAttach.Click
        Dim openFileDialog As OpenFileDialog = New OpenFileDialog
        openFileDialog.Title = "Open File Dialog"
        openFileDialog.InitialDirectory = "C:\"
        openFileDialog.Filter = "All files (*.*)|*.*|All files (*.*)|*.*"
        ' Both filter entries match all files, and index 2 selects the second one.
        openFileDialog.FilterIndex = 2
        openFileDialog.RestoreDirectory = True
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            Dim attachment As String = openFileDialog.FileName
            ' The grid stores the full path for reading the file and the bare name for labeling
            ' the attachment.
            Dim newRow As Row = fgAttachment.Rows.Add
            fgAttachment(newRow.Index, "attachment") = attachment
            fgAttachment(newRow.Index, "fileName") = openFileDialog.SafeFileName
        End If
    End Sub

    Private Sub GetPatientContacts()
        Dim myReader As SqlClient.SqlDataReader
        ' The result is split into the "(patient)" and "(representative)" entries, whose prefixes
        ' Send strips before it uses the address.
        Dim txtQuery As String = "SELECT direct_email, rep_email_address FROM patient WHERE patient_id = " & gnCurrentPatientId.ToString
        myReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, txtQuery)
        While myReader.Read
            If sNullToEmpty(myReader("direct_email")) <> Nothing Then
                If sNullToEmpty(myReader("direct_email")) <> Nothing Then cmbContacts.Items.Add("(patient)" & sNullToEmpty(myReader("direct_email")))
                If sNullToEmpty(myReader("rep_email_address")) <> Nothing Then cmbContacts.Items.Add("(representative)" & sNullToEmpty(myReader("rep_email_address")))
            End If
        End While
        myReader.Close()

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' Row is 0 for the header and negative when nothing is selected, so only a real attachment
        ' row can be removed.
        If fgAttachment.Row > 0 Then

            fgAttachment.Rows.Remove(fgAttachment.Row)

        End If
    End Sub

    Private Sub Send()
        Dim sResult As System.Collections.Generic.List(Of PhiMailConnector.SendResult)

        ' With VB string comparison, an empty field equals Nothing, so each of the three fields
        ' must hold text.
        If txtSubject.Text <> Nothing And txtMsg.Text <> Nothing And cmbContacts.Text <> Nothing Then
            Try

                ' Builds a new connector for each send, because the Finally block closes it and
                ' sets it to Nothing.
                Start()
                cmbContacts.Text = Replace(cmbContacts.Text, "(patient)", "")
                cmbContacts.Text = Replace(cmbContacts.Text, "(representative)", "")
                _contact = cmbContacts.Text
                pc.AddRecipient(cmbContacts.Text)
                _subject = txtSubject.Text
                pc.SetSubject(txtSubject.Text)
                _message = txtMsg.Text
                pc.AddText(txtMsg.Text)
                Attach()
                'By default, the phiMail server is configured to automatically send delivery notifications back to the sender of a message. 
                '
                'If you don't need to receive delivery notifications, then you can disable them by calling the SetDeliveryNotification method with the value False.
                pc.SetDeliveryNotification(False)
                sResult = pc.Send()
                ' Only one recipient was added, so the first result stands for the whole send.
                If sResult(0).Succeeded = True Then
                    message_id = sResult(0).MessageId
                    MsgBox("Send succeeded.")
                    If _type = 1 Or _type = 2 Then
                        InsertTransitionOfCare()
                    End If
                    Me.Close()
                Else
                    MsgBox("Send failed. " & sResult(0).ErrorText)
                    pc.Clear()
                End If
                ' Runs after both outcomes, so an outgoing row is recorded either way. The "u"
                ' format gives yyyy-MM-dd HH:mm:ssZ, 20 characters, and taking 19 drops the
                ' trailing Z.
                InsertEmail(_contact, _subject, Now.ToString("u").Substring(0, 19), _message, message_id)

            Catch ex As Exception
                MsgBox(ex.ToString)

            Finally
                ' Errors from Close are ignored so they cannot hide the outcome already shown to
                ' the user.
                If pc IsNot Nothing Then
                    Try
                        pc.Close()
                    Catch
                    End Try
                    pc = Nothing
                End If
            End Try
        Else
            Dim txt As String = ""
            If cmbContacts.Text = Nothing Then txt &= "Recipient field is empty. " & vbCrLf
            If txtSubject.Text = Nothing Then txt &= "Subject field is empty. " & vbCrLf
            If txtMsg.Text = Nothing Then txt &= "Message field is empty. "
            MsgBox(txt)
        End If
    End Sub

    Private Sub AuthenticateUser()
        Try
            ' Any failure is shown here instead of reaching Send's handler, so Send goes on to
            ' build the message.
            pc.AuthenticateUser(user, password)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub SetCredentials()
        Dim myReader As SqlClient.SqlDataReader
        Dim txt As String = "SELECT direct_password, direct_user, direct_server, direct_port, direct_attachment_dir FROM MU_Setup "
        myReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, txt)

        ' Every row of MU_Setup is read, and the values from the last row win.
        While myReader.Read
            password = sNullToEmpty(myReader("direct_password"))
            user = sNullToEmpty(myReader("direct_user"))
            server = sNullToEmpty(myReader("direct_server"))
            port = intNullToEmpty(myReader("direct_port"))
            _attachment_dir = sNullToEmpty(myReader("direct_attachment_dir"))
        End While
        myReader.Close()


    End Sub


    Private Sub Attach()
        Dim newRow As Row
        Dim fileName As String
        Try
            For Each newRow In fgAttachment.Rows
                ' Index 0 is the header row, so only real attachments are sent.
                If newRow.Index > 0 Then

                    fileName = fgAttachment(newRow.Index, "fileName")
                    ' Only the name sent with the message has spaces changed to underscores. The
                    ' stored copy keeps the grid name.
                    fileName = Replace(fileName, " ", "_")
                    pc.AddRaw(File.ReadAllBytes(fgAttachment(newRow.Index, "attachment")), fileName)
                    ' Copies each attachment into a folder named by GetKey on direct_email_id, the
                    ' same key source that InsertEmail uses for the row id. This layout is what
                    ' the forward constructor later reads back.
                    File.WriteAllBytes(CheckDirectory(_attachment_dir & "\\Attachments\\" & GetKey("direct_email", "direct_email_id").ToString) & "\\" & fgAttachment(newRow.Index, "fileName"), File.ReadAllBytes(fgAttachment(newRow.Index, "attachment")))

                End If

            Next
        Catch ex As Exception
            ' Rethrows so that Send's handler reports the error and its Finally block still closes
            ' the connector.
            Throw
        End Try
    End Sub

    Private Sub Start()
        ' Credentials are read again here, so changes made to MU_Setup since the form opened are
        ' picked up.
        SetCredentials()
        pc = New PhiMailConnector(server, port)
        AuthenticateUser()
    End Sub

    Private Sub InsertEmail(ByVal to_email As String, ByVal subject As String, ByVal dt As String, ByVal message As String, ByVal direct_message_id As String)
        ' Single quotes are doubled in each text value so they stay inside their SQL string
        ' literals.
        Dim txtQuery As String = "INSERT INTO direct_email (direct_email_id, in_out, to_email, subject_email, date_email, message_email, status_email, direct_message_id) VALUES (" & _
            GetKey("direct_email", "direct_email_id").ToString & ", 'out', '" & Replace(to_email, "'", "''") & "', '" & Replace(subject, "'", "''") & "', '" & Replace(dt, "'", "''") & "', '" & Replace(message, "'", "''") & "', 'Active', '" & Replace(direct_message_id, "'", "''") & "') "
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, txtQuery)

    End Sub

    Private Function CheckDirectory(ByVal path As String) As String
        If System.IO.Directory.Exists(path) = False Then
            ' CreateDirectory also creates any missing parent folders, so the Attachments path can
            ' be built in a single call.
            System.IO.Directory.CreateDirectory(path)
        End If
        Return path
    End Function

    Private Sub ListAttachments(ByVal path As String)
        ' A message without a stored folder leaves the grid holding only its header.
        If My.Computer.FileSystem.DirectoryExists(path) Then
            Dim strDir As New DirectoryInfo(path)
            For Each objFile As FileInfo In strDir.GetFiles
                Dim newRow As Row = fgAttachment.Rows.Add
                fgAttachment(newRow.Index, "fileName") = objFile.Name
                fgAttachment(newRow.Index, "attachment") = path & "\" & objFile.Name
            Next
        End If
    End Sub
    Private Sub ListAttachmentsCCDA(ByVal path As String, ByVal filename As String)
        ' The caller's file is added only if it exists on disk. The caller's filename becomes the
        ' label, and the path is what Attach reads.
        If My.Computer.FileSystem.FileExists(path) = True Then
            Dim newRow As Row = fgAttachment.Rows.Add
            fgAttachment(newRow.Index, "fileName") = filename
            fgAttachment(newRow.Index, "attachment") = path
        End If
    End Sub

    Private Sub PopulateContacts()
        Dim myReader As SqlClient.SqlDataReader
        Dim txtQuery As String = "SELECT direct_email FROM patient "
        myReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, txtQuery)
        While myReader.Read
            ' Patients with no Direct address are left out, so the list holds only addresses that
            ' can be sent to.
            If sNullToEmpty(myReader("direct_email")) <> Nothing Then
                cmbContacts.Items.Add(sNullToEmpty(myReader("direct_email")))
            End If
        End While
        myReader.Close()
    End Sub

    Private Sub InsertTransitionOfCare()
        Dim txtquery As String = ""
        Dim EffectiveDate As String = "Y"
        ' A type of 1 stores 'Y' in all_info_present, and a type of 2 stores 'N'.
        If _type = 2 Then EffectiveDate = "N"
        txtquery = "insert into patient_transition_of_care (patient_id, transition_id, transition_type, provider_id, transition_status, sent_electronic, all_info_present, transition_dt, " & _
                    "create_dt) values " & _
                   " (" & gnCurrentPatientId.ToString & ", " & GetKey("patient_transition_of_care", "transition_id").ToString & ", " & _
                    "'Transitioned or Referred', " & _
                    _ProviderId.ToString & ", 'Performed','Y','" & EffectiveDate & "', " & _
                    "dbo.offsetdate(" & gTimeOffset.ToString & "), " & _
                    "dbo.offsetdate(" & gTimeOffset.ToString & "))"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, txtquery)
    End Sub
End Class
