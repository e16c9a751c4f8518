Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml.Xsl
Imports EMRDirect.phiMail
Imports Melralin.Solutions.globals
Imports melralin.solutions.chirowrite.officeactivities
Imports Xunit

''' <summary>The Direct e-mail screens over the phiMail stand-in: send, fetch, open, reply, forward, view, remove, print.</summary>
Public Class DirectTests
    Implements IDisposable

    ''' <summary>
    ''' The sending account in most tests. UseAddress makes it the configured Direct user, and its
    ''' mailbox is the folder named by this string under MailboxFolder.
    ''' </summary>
    Private Const Office As String = "office@direct.clinic.example"
    ''' <summary>
    ''' The recipient of SendReferral. Switching UseAddress to this account makes the next
    ''' DirectEmail screen fetch what the office sent.
    ''' </summary>
    Private Const Doctor As String = "lee@direct.spine.example"
    ''' <summary>
    ''' A small clinical document with two titled sections in this order. The viewer test expects
    ''' its section grid to list exactly these two titles, and checking grid row 2 selects only the
    ''' second section.
    ''' </summary>
    Private Const Cda As String = "<?xml version=""1.0"" encoding=""UTF-8""?><ClinicalDocument xmlns=""urn:hl7-org:v3""><title>Summary of Care</title>" &
        "<recordTarget><patientRole><patient><name><family>Lee</family></name></patient></patientRole></recordTarget><component><structuredBody>" &
        "<component><section><title>Allergies</title><text><table><tr><td>Penicillin</td></tr></table></text></section></component>" &
        "<component><section><title>Problems</title><text><list><item>Low back pain</item></list></text></section></component>" &
        "</structuredBody></component></ClinicalDocument>"
    ''' <summary>
    ''' A single problem whose description and status the CCR stylesheet is expected to render
    ''' joined by a semicolon and a space.
    ''' </summary>
    Private Const Ccr As String = "<?xml version=""1.0"" encoding=""UTF-8""?><ContinuityOfCareRecord xmlns=""urn:astm-org:CCR""><Body><Problems>" &
        "<Problem><Description><Text>Asthma</Text></Description><Status><Text>Active</Text></Status></Problem></Problems></Body></ContinuityOfCareRecord>"

    ''' <summary>
    ''' Three sections, each with a section code and one coded entry at a different depth. The
    ''' incorporate test expects them back in document order, labelled Medication, Problem and
    ''' Allergy, and expects the observation value code to land in medicalhistory.snomed_ct_id.
    ''' </summary>
    Private Const CodedCda As String = "<ClinicalDocument xmlns=""urn:hl7-org:v3""><component><structuredBody>" &
        "<component><section><code code=""10160-0""/><entry><substanceAdministration><consumable><manufacturedProduct><manufacturedMaterial>" &
        "<code code=""197361"" displayName=""Amlodipine 5 MG""/></manufacturedMaterial></manufacturedProduct></consumable></substanceAdministration></entry></section></component>" &
        "<component><section><code code=""11450-4""/><entry><act><entryRelationship><observation><value code=""279039007"" displayName=""Low back pain""/>" &
        "</observation></entryRelationship></act></entry></section></component>" &
        "<component><section><code code=""48765-2""/><entry><act><entryRelationship><observation><participant><participantRole><playingEntity>" &
        "<code code=""7980"" displayName=""Penicillin G""/></playingEntity></participantRole></participant></observation></entryRelationship></act></entry></section></component>" &
        "</structuredBody></component></ClinicalDocument>"

    ''' <summary>
    ''' Unique for each instance, and xUnit builds one instance per test, so attachment folders and
    ''' mailboxes never collide between tests. Dispose removes it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "direct-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Runs before every test, and the order matters. The DELETE and UseAddress need the connection
    ''' opened by Connect. MailboxFolder points inside a fresh folder, so no mailbox exists until
    ''' something is delivered.
    ''' </summary>
    Public Sub New()
        Connect()
        Directory.CreateDirectory(folder)
        PhiMailConnector.MailboxFolder = Path.Combine(folder, "mailboxes")
        ' Empties direct_email so that grid row counts and the single-row SELECT in later tests
        ' see only this test's messages.
        Execute("DELETE FROM direct_email")
        UseAddress(Office)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Copies OpenForms to a list before closing, because closing removes forms from the
        ' collection being enumerated. Forms opened by button clicks (message, reply, forward,
        ' viewers) are otherwise left open.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        ' The recursive delete removes sources, attachment copies, mailboxes and viewer output
        ' written under the folder.
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub SendWithTwoAttachmentsListsItInTheOutboxAndInTheOtherInboxWithAPaperclip()
        SendReferral()

        Using screen As DirectEmail = Open(New DirectEmail())
            ' Row 0 is the header row, so a count of 2 means exactly one message.
            Assert.Equal(2, screen.fgOutbox.Rows.Count)
            Assert.Equal(Doctor, screen.fgOutbox(1, "to_email"))
            Assert.Equal("Referral", screen.fgOutbox(1, "subject"))
            ' Sets dtDirectEmail to index 1 and the outbox grid to row 1 before clicking, so
            ' btOpen acts on the sent message.
            screen.dtDirectEmail.SelectedIndex = 1
            screen.fgOutbox.Row = 1
            screen.btOpen.PerformClick()
        End Using
        ' The opened message form outlives the disposed screen, so it is found through OpenForms.
        ' Single also proves exactly one was opened.
        Using sent As frmOpenDirectEmail = Application.OpenForms.OfType(Of frmOpenDirectEmail)().Single()
            Assert.Equal(Office, sent.lbFrom.Text)
            Assert.Equal(Doctor, sent.lbTo.Text)
        End Using

        ' The same screen now fetches the recipient's mailbox, because the configured account
        ' changed.
        UseAddress(Doctor)
        Using screen As DirectEmail = Open(New DirectEmail())
            Assert.Equal(2, screen.fgInbox.Rows.Count)
            Assert.Equal(Office, screen.fgInbox(1, "from"))
            Assert.Equal("Please see the attached.", screen.fgInbox(1, "message"))
            Assert.True(HasImage(screen.fgInbox.Rows(1), screen.fgInbox.Cols("paperclip").Index))
        End Using
        ' Fetched and acknowledged: the mailbox is empty and a second fetch adds nothing.
        Assert.Empty(Directory.GetDirectories(Path.Combine(PhiMailConnector.MailboxFolder, Doctor)))
        Using screen As DirectEmail = Open(New DirectEmail())
            Assert.Equal(2, screen.fgInbox.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SendingToWhatIsNotADirectAddressFailsAndKeepsTheMessageOpen()
        Using compose As New SendDirectEmail()
            compose.Show()
            compose.cmbContacts.Text = "Dr Lee"
            compose.txtSubject.Text = "Referral"
            compose.txtMsg.Text = "Please see the attached."
            ' The click is expected to raise this one text, which shows the typed contact
            ' lower-cased.
            Assert.Equal({"Send failed. Not a Direct address: dr lee"}, MessagesOf(AddressOf compose.btSend.PerformClick))
            ' The compose form stays shown, so the address can be corrected without retyping the
            ' message.
            Assert.True(compose.Visible)
        End Using
        ' No mailbox folder was ever created, so a failed send delivers nothing.
        Assert.False(Directory.Exists(PhiMailConnector.MailboxFolder))
    End Sub

    <Fact>
    Public Sub OpeningAMessageShowsItsBodyAndAttachmentsAndReplyAndForwardSend()
        SendReferral()
        UseAddress(Doctor)
        Using screen As DirectEmail = Open(New DirectEmail())
            ' Row 1 is the first data row under the header.
            screen.fgInbox.Row = 1
            screen.btOpen.PerformClick()
        End Using
        Dim message As frmOpenDirectEmail = Application.OpenForms.OfType(Of frmOpenDirectEmail)().Single()
        Assert.Equal(Office, message.lbFrom.Text)
        Assert.Equal("Please see the attached.", message.txtMsg.Text)
        ' The grid's attachment order is not part of the contract, so the names are sorted before
        ' comparing.
        Assert.Equal({"notes.txt", "summary.xml"}, Attachments(message).OrderBy(Function(n) n))

        ' Reply opens a compose form with the original sender as contact. It is the only
        ' SendDirectEmail open, since the earlier compose form was disposed.
        message.btReply.PerformClick()
        Dim reply As SendDirectEmail = Application.OpenForms.OfType(Of SendDirectEmail)().Single()
        Assert.Equal(Office, reply.cmbContacts.Text)
        reply.txtMsg.Text = "Thank you."
        Assert.Equal({"Send succeeded."}, MessagesOf(AddressOf reply.btSend.PerformClick))

        ' Single below can only pass if the reply form closed after its successful send.
        message.btForward.PerformClick()
        Dim forward As SendDirectEmail = Application.OpenForms.OfType(Of SendDirectEmail)().Single()
        forward.cmbContacts.Text = "kim@direct.rehab.example"
        Assert.Equal({"Send succeeded."}, MessagesOf(AddressOf forward.btSend.PerformClick))

        Assert.Equal({"From: " & Doctor, "Subject: Referral: REPLY"}, Headers(Office, 0, 3))
        ' The forward copies both original attachments into the new recipient's waiting message.
        Assert.Equal({"notes.txt", "summary.xml"}, Directory.GetFiles(Path.Combine(Waiting("kim@direct.rehab.example"), "attachments")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub ACdaAttachmentOpensInViewCcdaWhichShowsAllOrTheCheckedSections()
        ' Attachment folders follow the layout <folder>/Attachments/<id>. The viewer takes the
        ' folder and file name directly, so no message row is needed.
        Dim files As String = Path.Combine(folder, "Attachments", "7")
        Directory.CreateDirectory(files)
        File.WriteAllText(Path.Combine(files, "summary.xml"), Cda)
        Using viewer As New ViewCCDA(files, "summary.xml")
            viewer.Show()
            ' Starting at row 1 skips the header. Section titles come from the document in order.
            Assert.Equal({"Allergies", "Problems"}, Enumerable.Range(1, viewer.fgSelections.Rows.Count - 1).Select(Function(r) CStr(viewer.fgSelections(r, "section"))))

            ' Shown reads viewingTmp.xml and CDA.xsl, which the View click leaves in this folder.
            View(viewer)
            Dim all As String = Shown(files, "CDA.xsl")
            Assert.Contains("Summary of Care", all)
            Assert.Contains("Penicillin", all)
            Assert.Contains("Low back pain", all)

            ' In sections mode only checked rows are rendered. Row 2 is the second section, so its
            ' text appears and the first section's allergy does not.
            viewer.rbViewSections.Checked = True
            viewer.fgSelections(2, "check") = True
            View(viewer)
            Dim checked As String = Shown(files, "CDA.xsl")
            Assert.Contains("Low back pain", checked)
            Assert.DoesNotContain("Penicillin", checked)
        End Using
    End Sub

    <Fact>
    Public Sub EachXmlAttachmentGoesToItsViewer()
        SendReferral()
        ' The constructor emptied direct_email, so after one send this scalar is that message's
        ' id, which also names its attachment folder.
        Dim id As String = Sql("SELECT direct_email_id FROM direct_email").ToString()
        Dim files As String = Path.Combine(folder, "Attachments", id)
        ' No folder is created here, because the send already made it. The extra files are
        ' expected to be listed in the message's attachment grid, where OpenAttachment finds them
        ' by name.
        File.WriteAllText(Path.Combine(files, "record.xml"), Ccr)
        File.WriteAllText(Path.Combine(files, "list.xml"), "<?xml version=""1.0""?><patients><patient>Lee</patient></patients>")
        Using message As New frmOpenDirectEmail(id, Office, Doctor, "", "Referral", "")
            message.Show()
            ' A clinical document attachment opens a ViewCCDA form.
            OpenAttachment(message, "summary.xml")
            Assert.Single(Application.OpenForms.OfType(Of ViewCCDA)())

            OpenAttachment(message, "record.xml")
            ' A CCR file opens no viewer form. It is written to viewingTmp.xml and rendered
            ' through CCR.xsl.
            Assert.Contains("Asthma; Active", Shown(files, "CCR.xsl"))

            OpenAttachment(message, "list.xml")
            ' Other XML opens no second viewer and is copied unchanged into viewingTmp.xml.
            Assert.Single(Application.OpenForms.OfType(Of ViewCCDA)())
            Assert.Contains("<patients>", File.ReadAllText(Path.Combine(files, "viewingTmp.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub IncorporateAddsTheCdasEntriesToTheChosenPatient()
        SendReferral()
        Dim id As String = Sql("SELECT direct_email_id FROM direct_email").ToString()
        File.WriteAllText(Path.Combine(folder, "Attachments", id, "coded.xml"), CodedCda)
        ' A random last name means the patient search matches only this patient, even if earlier
        ' runs left patients behind.
        Dim sLast As String = "Cda" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' scope_identity returns the new patient's id from the same batch.
        Dim iPatientId As Integer = CInt(Sql("INSERT INTO patient (last_name, first_name) VALUES ('" & sLast & "', 'Ida'); SELECT scope_identity()"))
        ' The problem entry goes to medicalhistory, which reaches the patient only through cases,
        ' so a case row must exist.
        Execute("INSERT INTO cases (patient_id) VALUES (@p0)", iPatientId)
        Using message As New frmOpenDirectEmail(id, Office, Doctor, "", "Referral", "")
            message.Show()
            ' Adding 1 turns the array index into a grid row below the header.
            message.fgAttachement.Row = Attachments(message).ToList().IndexOf("coded.xml") + 1
            message.btnIncorporate.PerformClick()
            ' Incorporate first asks for the patient through the search form. Selecting the only
            ' match opens IncorporateCDA.
            Dim search As Form = Application.OpenForms.OfType(Of melralin.solutions.chirowrite.patient.PatientSearch)().Single()
            Find(Of TextBox)(search, "txtLastName").Text = sLast
            Find(Of Button)(search, "btnSearch").PerformClick()
            Find(Of Button)(search, "btnSelect").PerformClick()
            Dim incorporate As Form = Application.OpenForms.OfType(Of melralin.solutions.chirowrite.patient.IncorporateCDA)().Single()
            Assert.Equal({"Medication Amlodipine 5 MG", "Problem Low back pain", "Allergy Penicillin G"},
                         Find(Of ListView)(incorporate, "lvEntries").Items.Cast(Of ListViewItem)().Select(Function(li) li.Text & " " & li.SubItems(1).Text))
            Assert.Equal({"3 entries were added to the patient's chart."}, MessagesOf(Sub() Find(Of Button)(incorporate, "btnIncorporate").PerformClick()))
        End Using
        ' Medications and allergies each land in their own table with status Active.
        Assert.Equal("Amlodipine 5 MG", Sql("SELECT medication FROM patient_medications WHERE status = 'Active' AND patient_id = " & iPatientId))
        Assert.Equal("Penicillin G", Sql("SELECT medication FROM patient_medication_allergy WHERE status = 'Active' AND patient_id = " & iPatientId))
        ' The problem is stored by its coded value and found through the patient's case.
        Assert.Equal(279039007L, CLng(Sql("SELECT m.snomed_ct_id FROM medicalhistory m, cases c WHERE m.case_id = c.case_id AND c.patient_id = " & iPatientId)))
    End Sub

    <Fact>
    Public Sub RemoveMovesTheMessageToDeleted()
        SendReferral()
        UseAddress(Doctor)
        Using screen As DirectEmail = Open(New DirectEmail())
            screen.fgInbox.Row = 1
            ' The delete prompt is confirmed. The inbox drops to its header row, and the bin gains
            ' the message under the sender's address.
            Assert.Equal({"Are you certain you wish to delete this message?"}, AnsweringYes(AddressOf screen.btRemove.PerformClick))
            Assert.Equal(1, screen.fgInbox.Rows.Count)
            Assert.Equal(2, screen.fgBin.Rows.Count)
            Assert.Equal(Office, screen.fgBin(1, "sender"))
        End Using
    End Sub

    <Fact>
    Public Sub PrintAsksAndSendsTheMessageToThePrinter()
        ' Built directly with a literal id. Printing needs no database row or attachments.
        Using message As New frmOpenDirectEmail("1", Office, Doctor, "2026-01-02", "Referral", "Please see the attached.")
            message.Show()
            Dim printed As Boolean = False
            ' BeginPrint firing shows printing started, even on a machine with no printer to
            ' finish it.
            AddHandler message.PrintDocument1.BeginPrint, Sub() printed = True
            Try
                AnsweringYes(AddressOf message.btPrint.PerformClick)
            Catch ex As Drawing.Printing.InvalidPrinterException
                ' This machine has no printer; the document was handed to the print path all the same.
            End Try
            Assert.True(printed)
        End Using
    End Sub

    ' Sends "Referral" with two attachments from this office to the doctor through the compose screen.
    Private Sub SendReferral()
        ' The sources sit at the folder root. After sending, the tests expect copies under
        ' Attachments/<id> and in the recipient's mailbox.
        Dim notes As String = Path.Combine(folder, "notes.txt")
        Dim summary As String = Path.Combine(folder, "summary.xml")
        File.WriteAllText(notes, "Seen twice for low back pain.")
        File.WriteAllText(summary, Cda)
        Using compose As New SendDirectEmail()
            compose.Show()
            compose.cmbContacts.Text = Doctor
            compose.txtSubject.Text = "Referral"
            compose.txtMsg.Text = "Please see the attached."
            For Each f As String In {notes, summary}
                ' Each attachment row holds the full path in "attachment" and the bare file name
                ' in "fileName".
                Dim row As C1.Win.C1FlexGrid.Row = compose.fgAttachment.Rows.Add()
                compose.fgAttachment(row.Index, "attachment") = f
                compose.fgAttachment(row.Index, "fileName") = Path.GetFileName(f)
            Next
            Assert.Equal({"Send succeeded."}, MessagesOf(AddressOf compose.btSend.PerformClick))
        End Using
    End Sub

    ' Makes this address the office's own Direct account in MU_Setup, with the attachments under the test's folder.
    Private Sub UseAddress(ByVal address As String)
        ' Tries UPDATE first and INSERTs only when no row was affected. A fresh database gets a
        ' settings row, and an existing one is overwritten in place.
        If Execute("UPDATE MU_Setup SET direct_user = @p0, direct_password = 'secret', direct_server = 'direct.example', direct_port = 10025, direct_attachment_dir = @p1", address, folder) = 0 Then
            Execute("INSERT INTO MU_Setup (direct_user, direct_password, direct_server, direct_port, direct_attachment_dir) VALUES (@p0, 'secret', 'direct.example', 10025, @p1)", address, folder)
        End If
    End Sub

    ''' <summary>
    ''' DoEvents lets the work done on showing run before the caller asserts on rows, including
    ''' fetching the mailbox and filling the grids.
    ''' </summary>
    Private Shared Function Open(ByVal screen As DirectEmail) As DirectEmail
        screen.Show()
        Application.DoEvents()
        Return screen
    End Function

    ' Whether SetCellImage put an image in the cell (the grid stand-in keeps them per row, out of the callers' sight).
    Private Shared Function HasImage(ByVal row As C1.Win.C1FlexGrid.Row, ByVal col As Integer) As Boolean
        ' Reads the row's non-public Images dictionary. A null dictionary, a missing key or a null
        ' value each count as no image.
        Dim images = TryCast(GetType(C1.Win.C1FlexGrid.Row).GetField("Images", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(row), IDictionary)
        Return images IsNot Nothing AndAlso images.Contains(col) AndAlso images(col) IsNot Nothing
    End Function

    Private Shared Function Attachments(ByVal message As frmOpenDirectEmail) As String()
        ' Skips header row 0. CStr turns an empty cell into an empty string.
        Return Enumerable.Range(1, message.fgAttachement.Rows.Count - 1).Select(Function(r) CStr(message.fgAttachement(r, "attachment"))).ToArray()
    End Function

    ' The oldest message waiting in an address's mailbox, and lines of its headers.
    Private Shared Function Waiting(ByVal address As String) As String
        ' Folders are sorted by name and the first is taken, so "oldest" relies on folder names
        ' sorting in arrival order. First throws on an empty mailbox.
        Return Directory.GetDirectories(Path.Combine(PhiMailConnector.MailboxFolder, address)).OrderBy(Function(d) d).First()
    End Function

    Private Shared Function Headers(ByVal address As String, ParamArray lines As Integer()) As String()
        ' Line indexes are zero-based, and an index past the end of the file throws.
        Dim all As String() = File.ReadAllLines(Path.Combine(Waiting(address), "headers.txt"))
        Return lines.Select(Function(i) all(i)).ToArray()
    End Function

    Private Shared Sub OpenAttachment(ByVal message As frmOpenDirectEmail, ByVal name As String)
        ' If the name is absent, IndexOf gives -1, so row 0 (the header) is selected.
        message.fgAttachement.Row = Attachments(message).ToList().IndexOf(name) + 1
        OpenWithTheDesktop(AddressOf message.btnOpenAttachment.PerformClick)
    End Sub

    ' Clicks View; the file is handed to the desktop to open (see OpenWithTheDesktop).
    Private Shared Sub View(ByVal viewer As ViewCCDA)
        OpenWithTheDesktop(AddressOf viewer.btnView.PerformClick)
    End Sub

    ' Mono 6.8 on Linux can't open a document through the shell (Process.Start with UseShellExecute fails even with
    ' xdg-open present), so the screens' hand-over to the desktop ends in this error here; the file is written first.
    Private Shared Sub OpenWithTheDesktop(ByVal click As Action)
        ' Only Win32Exception is swallowed, so any other failure still fails the test.
        Try
            click()
        Catch ex As ComponentModel.Win32Exception
        End Try
    End Sub

    ' What the viewer's file looks like through its stylesheet.
    Private Shared Function Shown(ByVal files As String, ByVal stylesheet As String) As String
        ' The stylesheet is loaded from the attachment folder beside viewingTmp.xml, so rendering
        ' checks both files the screen produced.
        Dim xsl As New XslCompiledTransform()
        xsl.Load(Path.Combine(files, stylesheet))
        Using html As New StringWriter()
            xsl.Transform(Path.Combine(files, "viewingTmp.xml"), Nothing, html)
            Return html.ToString()
        End Using
    End Function

    ' Runs the action, answering Yes to each message box it shows; returns the boxes' texts.
    Private Shared Function AnsweringYes(ByVal action As Action) As String()
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so every 50 ms it runs inside the modal
        ' box's message loop.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Message boxes are found by an internal form type name, and their text is
                    ' read from a private field, so this depends on the Windows Forms
                    ' implementation in use.
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        texts.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                        ' The mnemonic ampersand is stripped before matching the Yes caption.
                        box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                    Next
                End Sub
            timer.Start()
            ' The action blocks while each box is modal, and texts collects them in the order they
            ' were shown.
            action()
        End Using
        Return texts.ToArray()
    End Function

    Private Shared Function Execute(ByVal sql As String, ParamArray values As Object()) As Integer
        Using command As New SqlCommand(sql, swglobals.gDBConnection1)
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return command.ExecuteNonQuery()
        End Using
    End Function

End Class
