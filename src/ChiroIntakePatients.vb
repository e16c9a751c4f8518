Imports SchedulerShared
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PatientWebService
Imports XAPI
Imports ChiroIntakeHelpers
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.swdbhelper

Public Class ChiroIntakePatients
    Inherits Solutions.swfrmStandard.swfrmStandard

    ''' <summary>
    ''' Default service endpoint for the candidate list. Populate replaces it with
    ''' gGetChiroIntakePatientsURLDebug whenever that global is non-empty.
    ''' </summary>
    Dim GetChiroIntakePatientsURL As String = "http://www.chirointake.com/sync/kiosk.asmx/GetChiroIntakePatients"
    ''' <summary>
    ''' Set only by SetDownloadDefault from system_settings. It is passed unchanged to CreatePatient
    ''' for every candidate that is accepted.
    ''' </summary>
    Dim bImportDemograhics As Boolean
    ''' <summary>
    ''' Cleared at the start of each download batch and set by AcceptCandidates on any failure, so
    ''' the closing message covers the whole batch.
    ''' </summary>
    Dim bCandidateFailed As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Populate()

        Me.dtpFromDate.bSkipValueChangedFormating = True
        Me.dtpToDate.bSkipValueChangedFormating = True

        ' Runs after Populate, so the first fetch does not depend on the default patient mode or
        ' the demographics flag loaded here.
        SetDownloadDefault()

    End Sub

    ''' <summary>
    ''' Posts the picked date range to the service, rebuilds the grid from the reply and hides
    ''' candidates already recorded as downloaded. It is called from the constructor, the refresh
    ''' button and the include-downloaded checkbox.
    ''' </summary>
    Public Sub Populate()

        Dim bGetStatus As Boolean
        Dim sGetParameters As String = ""
        Dim sGetResult As String = ""
        Dim sPatientName As String = ""
        Dim sCandidateId As String = ""
        Dim sArrReturned() As String
        Dim sArrChiroIntakePatinet() As String
        Dim rowPatient As C1.Win.C1FlexGrid.Row
        Dim sElement As String
        Dim sArrElement() As String
        Dim sArrCandidate() As String

        Dim bCandidateExist As Boolean

        ' Debug globals, when non-empty, override the provider id and the endpoint before the
        ' request is built.
        If gChiroIntakeWebServiceProviderIdDebug <> "" Then
            gWebServiceProviderId = CInt(gChiroIntakeWebServiceProviderIdDebug)
        End If
        If gGetChiroIntakePatientsURLDebug <> "" Then
            GetChiroIntakePatientsURL = gGetChiroIntakePatientsURLDebug
        End If

        ' Dates are sent as year-month-day with zero-padded parts, so month 3, day 5 is sent as
        ' -03-05 after the year.
        sGetParameters = "clientId=" & gWebServiceProviderId.ToString & "&start_dt=" & dtpFromDate.Value.Date.Year.ToString & "-" & dtpFromDate.Value.Date.Month.ToString("00") & "-" & dtpFromDate.Value.Date.Day.ToString("00") & "&end_dt=" & dtpToDate.Value.Date.Year.ToString & "-" & dtpToDate.Value.Date.Month.ToString("00") & "-" & dtpToDate.Value.Date.Day.ToString("00")
        bGetStatus = getPostResponse(GetChiroIntakePatientsURL, sGetParameters, sGetResult)

        ' Keeping one row leaves only the header row, so each call replaces the list instead of
        ' appending to it.
        Me.fgPatientList.Rows.Count = 1

        If bGetStatus And sGetResult <> "" Then

            ' The XML wrapper and the "Candidates: " prefix are removed only on an exact match,
            ' including the CRLF between the declaration and the string tag.
            sGetResult = sGetResult.Replace("<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<string xmlns=""http://tempuri.org/"">Candidates: ", "")
            sGetResult = sGetResult.Replace("</string>", "")

            ' Candidates are separated by backticks. The empty piece produced by a leading or
            ' trailing separator is skipped by the next check.
            sArrReturned = sGetResult.Split("`"c)

            For Each sElement In sArrReturned
                If sElement <> "" Then
                    ' Each candidate's fields are split on tildes and read by index: 0 is
                    ' "id,name", 1 is birth date, 2 is address, 3 is candidate_id, 4 is candidate
                    ' data, 5 is create date and 6 is phone. A candidate with fewer than seven
                    ' fields throws on indexing.
                    sArrCandidate = sElement.Split("~"c)
                    ' Only the first two comma pieces are used. For "17,Doe,Jane" the id is "17"
                    ' and the name is "Doe".
                    sArrChiroIntakePatinet = sArrCandidate(0).Split(","c)
                    sCandidateId = sArrChiroIntakePatinet(0)
                    sPatientName = sArrChiroIntakePatinet(1)
                    If sCandidateId <> "" Then
                        sCandidateId = EncryptionAES(sCandidateId, 2, 256)
                    End If
                    rowPatient = Me.fgPatientList.Rows.Add
                    rowPatient("Patient") = sCandidateId & ", " & sPatientName
                    ' Strips the midnight time text, so "<date> 12:00:00 AM" becomes "<date> "
                    ' with its space kept.
                    sArrCandidate(1) = sArrCandidate(1).Replace("12:00:00 AM", "")
                    rowPatient("Date_of_Birth") = sArrCandidate(1)
                    rowPatient("Address") = EncryptionAES(sArrCandidate(2), 2, 256)
                    ' Kept as received, not passed through EncryptionAES. CandidateExists and
                    ' InsertDownloadedCandidates parse this value as a Long.
                    rowPatient("candidate_id") = sArrCandidate(3)
                    ' The download and PDF handlers deserialize this cell as SubmitDataDTO JSON,
                    ' so the EncryptionAES output must be that JSON.
                    rowPatient("candidate_data") = EncryptionAES(sArrCandidate(4), 2, 256)
                    sArrCandidate(5) = sArrCandidate(5).Replace("12:00:00 AM", "")
                    rowPatient("create_dt") = sArrCandidate(5)
                    rowPatient("Phone") = sArrCandidate(6)
                    ' Already-downloaded rows are hidden, not removed. The selection loops in both
                    ' button handlers still visit hidden rows.
                    If Me.cbIncludeDownloaded.Checked = False Then
                        bCandidateExist = CandidateExists(rowPatient("candidate_id"))
                        If bCandidateExist = True Then
                            rowPatient.Visible = False
                        End If
                    End If
                End If
            Next

        Else
            ' At the debug level the raw result is shown, including the exception text from
            ' getPostResponse. Otherwise only a failed request is reported, and an empty reply
            ' just leaves the grid empty.
            If gSystemDebugLevel Then
                System.Windows.Forms.MessageBox.Show("WebRequest Result: " & sGetResult)
            ElseIf Not bGetStatus Then
                System.Windows.Forms.MessageBox.Show("Unable to retrieve the patient list.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends parameters as a UTF-8 form-encoded POST and returns the whole response body through
    ''' result. On any exception it returns False and puts the exception text in result instead.
    ''' </summary>
    Function getPostResponse(requestURL As String, parameters As String, ByRef result As String) As Boolean

        Dim postWebRequest As System.Net.WebRequest
        Dim sPostResponse As String
        Dim postData As Byte()
        Dim requestStream As System.IO.Stream
        'The datatype to hold the parameters to send in post request
        Dim sParam As String
        Try
            ' This sets the protocol process-wide, so it also applies to every later request the
            ' application makes.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            postWebRequest = System.Net.WebRequest.Create(requestURL)
            postWebRequest.Method = "POST"
            '4 minutes
            postWebRequest.Timeout = 240000
            ' An empty proxy makes the request bypass any configured system proxy.
            postWebRequest.Proxy = Net.GlobalProxySelection.GetEmptyWebProxy()

            'String that holds the parameters that would pass in POST
            sParam = parameters

            'Convert the post parameter as byte datatype
            postData = System.Text.Encoding.UTF8.GetBytes(sParam)
            'Set the ContentType property of the WebRequest.
            postWebRequest.ContentType = "application/x-www-form-urlencoded"
            'Set the ContentLength property of the WebRequest.
            postWebRequest.ContentLength = postData.Length


            'Get the request stream.
            requestStream = postWebRequest.GetRequestStream()

            'And write the bytesarray object for the number of bytes in the array
            requestStream.Write(postData, 0, postData.Length)

            'Close the request stream
            requestStream.Close()

            'Create the POST response
            Dim postResponse As System.Net.WebResponse
            ' A non-success HTTP status raises a WebException here, which the Catch turns into a
            ' False return.
            postResponse = postWebRequest.GetResponse()
            Using postResponse

                'Get the response stream and read the response from the stream object
                requestStream = postResponse.GetResponseStream()
                Dim sr As System.IO.StreamReader = New System.IO.StreamReader(requestStream)
                Using sr
                    sPostResponse = sr.ReadToEnd()

                    'Finally close the response stream and the stream object
                    sr.Close()
                    requestStream.Close()
                End Using
            End Using

        Catch ex As Exception
            ' Populate's debug branch displays this text, so callers must check the return value
            ' before treating result as data.
            result = "Error on web service request: " & ex.ToString
            Return False
        End Try

        result = sPostResponse
        Return True

    End Function

    ''' <summary>
    ''' Validates the selection and, in existing-patient mode, asks the user for a patient and case.
    ''' It then deserializes each selected row's candidate data and passes it to AcceptCandidates.
    ''' </summary>
    Private Sub btnDownloadClients_Click(sender As Object, e As EventArgs) Handles btnDownloadClients.Click

        Dim sPatient As String = ""
        Dim iCaseId As Integer
        Dim iPatientId As Integer
        Dim iRowCount As Integer
        Dim sr As SearchPatientAndCase
        Dim r As C1.Win.C1FlexGrid.Row
        Dim rr As C1.Win.C1FlexGrid.Row
        Dim dto As PatientWebService.SubmitDataDTO
        Dim bytes() As Byte
        Dim img As Image
        Dim ms As System.IO.MemoryStream

        For Each rr In Me.fgPatientList.Rows
            If rr.Item("select") = True Then
                iRowCount = iRowCount + 1
            End If
        Next

        If iRowCount = 0 Then
            MessageBox.Show("Please select a person to download by clicking the check box at the beginning of row", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Existing-patient mode requires exactly one selected row. That row's Patient text seeds
        ' the search dialog.
        If Me.rbExistingPatient.Checked = True Then
            iRowCount = 0
            For Each r In Me.fgPatientList.Rows
                If r.Item("select") = True Then
                    iRowCount = iRowCount + 1
                    sPatient = r.Item("Patient")
                End If
            Next

            If iRowCount <> 1 Then
                MessageBox.Show("Only 1 row may be selected when the option to download to an existing patient is selected.")
                Exit Sub
            End If

            sr = New SearchPatientAndCase(sPatient)
            If sr.ShowDialog() = DialogResult.OK Then
                ' The dialog returns the chosen ids through these globals. In new-patient mode
                ' both stay 0 and are passed to CreatePatient as 0.
                iPatientId = gTempInteger1
                iCaseId = gTempInteger2
            Else
                Exit Sub
            End If
        End If

        bCandidateFailed = False
        For Each rr In Me.fgPatientList.Rows
            If rr.Item("select") = True Then

                ' If this cell's text is not valid SubmitDataDTO JSON, the exception is not caught
                ' here and the rest of the batch does not run.
                dto = JsonConvert.DeserializeObject(Of PatientWebService.SubmitDataDTO)(rr.Item("candidate_data"))

                ' The checkbox is shown only after the 9 key is typed on the form. File names are
                ' fixed, so with several rows only the last candidate's files remain.
                If Me.cbWriteFile.Checked Then
                    System.IO.File.WriteAllText(gApplicationDirectory & "output\candidate.txt", rr.Item("candidate_data"))
                    If dto.Insurance IsNot Nothing Then
                        If dto.Insurance.FrontImageBase64String <> "" Then
                            bytes = Convert.FromBase64String(dto.Insurance.FrontImageBase64String)
                            ms = New System.IO.MemoryStream(bytes)
                            Using ms
                                img = Image.FromStream(ms)
                                img.Save(gApplicationDirectory & "output\candidate.png", System.Drawing.Imaging.ImageFormat.Png)
                            End Using
                        End If
                    End If
                End If

                ' The grid's candidate_id is passed along so that a successful creation can be
                ' recorded as downloaded.
                AcceptCandidates(dto, iPatientId, iCaseId, rr.Item("candidate_id"))

            End If
        Next

        If bCandidateFailed Then
            MessageBox.Show("One or more patients could not be added to your system.")
        Else
            MessageBox.Show("Patients have been added to your system.")
        End If

    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Populate()
    End Sub

    ''' <summary>
    ''' On success it records the candidate id, so later refreshes hide that row while
    ''' include-downloaded is unchecked. On failure it shows the name and error, sets
    ''' bCandidateFailed and records nothing, so the candidate stays listed.
    ''' </summary>
    Private Sub AcceptCandidates(dto As SubmitDataDTO, PatientId As Integer, CaseId As Integer, CandidateId As String)

        Dim b As New CreatePatient
        Dim sErrorMessage As String = ""

        If b.CreatePatient(PatientId, CaseId, dto, sErrorMessage, Me.bImportDemograhics) = False Then
            MessageBox.Show("Problem Creating Patient: " & dto.Demographics.FirstName & " " & dto.Demographics.LastName)
            MessageBox.Show(sErrorMessage)
            bCandidateFailed = True
        Else
            InsertDownloadedCandidates(CandidateId)
        End If

    End Sub

    ''' <summary>
    ''' Toggling the checkbox fetches the list again from the service, because rows are hidden only
    ''' while the grid is being filled.
    ''' </summary>
    Private Sub cbIncludeDownloaded_CheckedChanged(sender As Object, e As EventArgs) Handles cbIncludeDownloaded.CheckedChanged
        Populate()
    End Sub

    ''' <summary>
    ''' Records a candidate id with the server's offset date. A non-numeric id is skipped silently,
    ''' so that candidate is never hidden.
    ''' </summary>
    Private Sub InsertDownloadedCandidates(CandidateId As String)

        Dim sSQL As String
        Dim lCandidateId As Long

        If Not Long.TryParse(CandidateId, lCandidateId) Then
            Exit Sub
        End If

        ' Only the parsed Long is placed in the SQL text, so nothing but digits and an optional
        ' minus sign reach the statement.
        sSQL = "insert into downloaded_candidates (candidate_id, create_dt) values (" & lCandidateId.ToString & " ,dbo.offsetdate(" & gTimeOffset.ToString & "))"
        dbHelper.ExecuteNonQuery(gDBConnection1, CommandType.Text, sSQL)

    End Sub

    ''' <summary>
    ''' Returns True when any downloaded_candidates row has this id. A non-numeric id returns False,
    ''' so its row stays visible.
    ''' </summary>
    Private Function CandidateExists(CandidateId As String) As Boolean

        Dim bExists As Boolean = False
        Dim sqlDR As SqlClient.SqlDataReader
        Dim sSQL As String
        Dim lCandidateId As Long

        If Not Long.TryParse(CandidateId, lCandidateId) Then
            Return bExists
        End If

        sSQL = "select candidate_id from downloaded_candidates where candidate_id = " & lCandidateId.ToString
        sqlDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        If sqlDR.Read() Then
            bExists = True
        Else
            ' not here
        End If

        sqlDR.Close()

        Return bExists

    End Function

    ''' <summary>
    ''' Defaults to new-patient mode and reads the first system_settings row. Only an exact "Y"
    ''' switches a setting on, null counts as empty, and with no row both defaults stay.
    ''' </summary>
    Private Sub SetDownloadDefault()

        Dim sSQL As String
        Dim sqlDR As SqlClient.SqlDataReader

        Me.rbNewPatient.Checked = True

        sSQL = "select chirointake_default_existing_patient, chirointake_import_demographics from system_settings"
        sqlDR = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        If sqlDR.Read() Then
            If sNullToEmpty(sqlDR("chirointake_default_existing_patient")) = "Y" Then
                Me.rbExistingPatient.Checked = True
            End If
            If sNullToEmpty(sqlDR("chirointake_import_demographics")) = "Y" Then
                bImportDemograhics = True
            End If
        Else
            ' not here
        End If

        sqlDR.Close()

    End Sub

    Private Sub ChiroIntakePatients_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Asc of the typed character is compared with Keys.D9, whose value 57 is the code for '9'.
        ' Typing 9 therefore reveals the write-file checkbox, which stays visible after that.
        If Asc(e.KeyChar) = Keys.D9 Then
            Me.cbWriteFile.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' For each selected row, builds a PDF from the candidate data with GeneratePDFReport, writes
    ''' it to the output folder and opens it. Only rows where CreatePDF reports exactly "Success"
    ''' are counted.
    ''' </summary>
    Private Sub pbGeneratePDF_Click(sender As Object, e As EventArgs) Handles pbGeneratePDF.Click

        Dim MedicalNotes As ChiroIntakeHelpers.GeneratePDFReport
        Dim pdfFile As String
        Dim iCounter As Integer
        Dim iRowCount As Integer
        Dim r As C1.Win.C1FlexGrid.Row
        Dim sCandidateName As String = ""
        Dim dto As PatientWebService.SubmitDataDTO
        Dim msOutput As System.IO.MemoryStream
        Dim result As String
        Dim sr As C1.Win.C1FlexGrid.Row
        Dim fs As System.IO.FileStream

        For Each r In Me.fgPatientList.Rows
            If r.Item("select") = True Then
                iRowCount = iRowCount + 1
            End If

        Next

        If iRowCount = 0 Then
            MessageBox.Show("Please select a person to start generating the PDF(s)", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        result = ""
        pdfFile = ""
        MedicalNotes = Nothing
        msOutput = Nothing
        Try
            For Each sr In Me.fgPatientList.Rows
                If sr.Item("select") = True Then
                    ' Commas, spaces and invalid file-name characters are removed, so "17, Doe"
                    ' becomes "17Doe" before the minute-level timestamp is appended.
                    sCandidateName = sr.Item("Patient").ToString.Replace(",", "").Replace(" ", "")
                    For Each cInvalid As Char In System.IO.Path.GetInvalidFileNameChars()
                        sCandidateName = sCandidateName.Replace(cInvalid.ToString, "")
                    Next
                    dto = JsonConvert.DeserializeObject(Of PatientWebService.SubmitDataDTO)(sr.Item("candidate_data"))

                    result = ""
                    ' The timestamp has minute precision and the file is opened with
                    ' FileMode.Create, so a second PDF for the same name in the same minute
                    ' overwrites the first.
                    pdfFile = gApplicationDirectory & "output\" & sCandidateName & DateTime.Now.ToString("yyyy_MM_dd_HH_mm") & ".pdf"
                    MedicalNotes = New ChiroIntakeHelpers.GeneratePDFReport()
                    msOutput = New IO.MemoryStream()

                    ' The stream returned by CreatePDF replaces the one created just above.
                    msOutput = MedicalNotes.CreatePDF(dto, result)
                    If result = "Success" Then

                        'Rewind the stream to start.
                        msOutput.Seek(0, IO.SeekOrigin.Begin)

                        ' Write the output file
                        fs = New System.IO.FileStream(pdfFile, IO.FileMode.Create)
                        Using fs
                            msOutput.WriteTo(fs)
                            fs.Flush()
                        End Using

                        ' Not sure if memorystream should be thrown out.
                        msOutput.Close()
                        msOutput.Dispose()
                        msOutput = Nothing

                        'Open in the browser if we should
                        MedicalNotes = Nothing
                        ' Starting the file path opens the PDF with whatever application is
                        ' associated with the file type.
                        Process.Start(pdfFile)
                        iCounter = iCounter + 1
                    Else
                        MessageBox.Show("Failed at CreatePDF().. Canidate name:" + sr.Item("Patient"))
                    End If
                End If

            Next
        Catch ex2 As System.Exception
            MessageBox.Show(ex2.ToString)

        Finally
            ' The stream is closed here only when the loop left it open, after a CreatePDF failure
            ' or an exception.
            If Not MedicalNotes Is Nothing Then
                MedicalNotes = Nothing
            End If

            If Not msOutput Is Nothing Then
                msOutput.Close()
                msOutput.Dispose()
                msOutput = Nothing
            End If
        End Try
        MessageBox.Show("PDF(s) Done generating. " & iCounter.ToString & " created")

    End Sub
End Class
