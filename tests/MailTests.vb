' Drives the mail-checking and external-reporting screens against POP3, SMTP and FTP servers on
' loopback that a shell script starts once in a shared class fixture, which then writes three
' messages into the mailbox folder. Each test instance sets the licensing flag and writes the mail
' settings into system_settings, and Dispose clears the flag again. Tests show a screen, look up
' controls by name with Find, click buttons, and compare the exact texts that MessagesOf returns
' for the action. Results are then read back from the folders the servers write under the
' fixture's Folder and from the audit_trail table.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports melralin.solutions.chirowrite.officeactivities

''' <summary>
''' Check Mail and External Reporting against real servers on loopback (tests/mail/servers.sh). Each test
''' but the last marks the SocketTools replacement licensed, which nothing in the program can do.
''' </summary>
Public Class MailTests
    Implements IClassFixture(Of MailTests.Servers), IDisposable

    ''' <summary>dovecot (POP3, port 110), aiosmtpd (SMTP, 2525) and vsftpd (FTP, 2121), with three messages in the mailbox.</summary>
    Public Class Servers
        Implements IDisposable

        ''' <summary>
        ''' A random name under the temp folder, so each run gets its own server data; the script
        ''' gets it as an argument, and the tests later read its pop, smtp and ftp subfolders.
        ''' </summary>
        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ''' <summary>
        ''' The script's trimmed standard output, which Dispose hands to kill as its argument
        ''' string.
        ''' </summary>
        Private ReadOnly pids As String

        Public Sub New()
            ' Three levels up from the build output directory to reach the tests folder.
            Dim script As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "mail", "servers.sh")
            ' Both paths are wrapped in double quotes so that paths with spaces stay single
            ' arguments, and output is redirected so it can be read into pids.
            Dim start As New ProcessStartInfo("bash", """" & script & """ """ & Folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using shell As Process = Process.Start(start)
                ' Reading all output before WaitForExit keeps the script from blocking on a full
                ' output pipe while this side waits for it.
                pids = shell.StandardOutput.ReadToEnd().Trim()
                shell.WaitForExit()
                ' A failing script makes the fixture constructor throw, so every test in the class
                ' fails.
                If shell.ExitCode <> 0 Then Throw New InvalidOperationException("tests/mail/servers.sh failed")
            End Using
            ' Message one carries two attachment names with path parts, one of them only "..", for
            ' the listing and save tests.
            Deliver("1", "Alice <alice@example.com>", "Tue, 10 Mar 2026 10:22:05 +0000", "Scans", "multipart/mixed; boundary=b1",
                    "--b1", "Content-Type: text/plain", "", "Scans attached.",
                    "--b1", "Content-Type: application/pdf", "Content-Disposition: attachment; filename=""../scans/xray.pdf""", "Content-Transfer-Encoding: base64", "", "eHJheQ==",
                    "--b1", "Content-Type: text/plain", "Content-Disposition: attachment; filename=""..""", "", "dots",
                    "--b1--")
            ' The first text sits inside a nested alternative part, and the CSV attachment is
            ' named only through the Content-Type name parameter.
            Deliver("2", "Bob <bob@example.com>", "Wed, 11 Mar 2026 08:05:00 +0000", "Labs", "multipart/mixed; boundary=b1",
                    "--b1", "Content-Type: multipart/alternative; boundary=b2", "",
                    "--b2", "Content-Type: text/plain", "", "Lab results.", "--b2", "Content-Type: text/html", "", "<p>Lab results.</p>", "--b2--",
                    "--b1", "Content-Type: text/csv; name=labs.csv", "", "test,value",
                    "--b1--")
            ' A plain message with no attachment, which the grid is expected to leave out.
            Deliver("3", "Carol <carol@example.com>", "Thu, 12 Mar 2026 09:00:00 +0000", "Hello", "text/plain", "No attachment here.")
        End Sub

        Private Sub Deliver(ByVal name As String, ByVal from As String, ByVal sent As String, ByVal subject As String, ByVal contentType As String, ParamArray body() As String)
            ' The file goes into the Maildir new folder as "100000000" & name & ".M1P1.test", so
            ' Deliver("3", ...) writes 1000000003.M1P1.test. Headers are joined with CRLF, and the
            ' empty string adds the blank line that ends them before the body.
            File.WriteAllText(Path.Combine(Folder, "pop", "Maildir", "new", "100000000" & name & ".M1P1.test"),
                String.Join(vbCrLf, {"From: " & from, "To: office@example.com", "Date: " & sent, "Subject: " & subject, "MIME-Version: 1.0", "Content-Type: " & contentType, ""}.Concat(body)) & vbCrLf)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Waits for kill to finish, so the servers have stopped before the fixture is done.
            Process.Start("kill", pids).WaitForExit()
        End Sub

    End Class

    ''' <summary>
    ''' xUnit passes the same fixture instance to every test in the class.
    ''' </summary>
    Private ReadOnly mail As Servers

    Public Sub New(ByVal servers As Servers)
        mail = servers
        ' xUnit builds a new instance for each test, so the flag is set here and reset in Dispose.
        SocketTools.Licensing.Installed = True
        ' Connect runs first because Settings writes through swglobals.gDBConnection1.
        Connect()
        ' Points receiving and sending at loopback, with SMTP on the server's port 2525, no SSL
        ' and no authentication.
        Settings("system_settings", "mail_server", "127.0.0.1", "mail_receive_username", "office", "mail_receive_password", "office",
                 "mail_username", "office@example.com", "mail_port", 2525, "mail_secure_ssl", "None", "mail_authenticate", "N")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SocketTools.Licensing.Installed = False
    End Sub

    ''' <summary>Sets the columns (name, value, name, value, ...) in the table's rows, adding a row when there is none.</summary>
    Private Shared Sub Settings(ByVal table As String, ParamArray columns() As Object)
        ' Takes the even-indexed entries as column names: ("mu_setup", "ccr_path", folder) gives
        ' {"ccr_path"}. Integer division drops an odd trailing entry.
        Dim names As List(Of String) = Enumerable.Range(0, columns.Length \ 2).Select(Function(i) CStr(columns(2 * i))).ToList()
        ' A function rather than an array, so each statement gets new SqlParameter objects,
        ' because one parameter cannot belong to two commands' collections.
        Dim values As Func(Of SqlParameter()) = Function() names.Select(Function(n, i) New SqlParameter("@" & n, columns(2 * i + 1))).ToArray()
        ' The update has no where clause and sets every row. Zero rows affected means the table is
        ' empty, so one row is inserted instead.
        If dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "update " & table & " set " & String.Join(", ", names.Select(Function(n) n & " = @" & n)), values()) = 0 Then
            dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text, "insert into " & table & " (" & String.Join(", ", names) & ") values (@" & String.Join(", @", names) & ")", values())
        End If
    End Sub

    Private Shared Sub RaiseClick(ByVal control As Control)
        ' Calls the protected OnClick by reflection to raise Click as a user click would, because
        ' the grid has no PerformClick.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    Private Shared Function CheckedMail() As CheckMail
        Dim screen As New CheckMail()
        screen.Show()
        ' The check must raise no message box. The caller owns the returned screen and disposes
        ' it.
        Assert.Empty(MessagesOf(Sub() Find(Of Button)(screen, "pbCheckMail").PerformClick()))
        Return screen
    End Function

    <Fact>
    Public Sub CheckMailListsTheMessagesThatCarryAttachments()
        Using screen As CheckMail = CheckedMail()
            Dim grid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(screen, "fgMail")
            ' Three rows are the header plus the two messages with attachments.
            Assert.Equal(3, grid.Rows.Count)
            ' The date header is shown without its seconds.
            Assert.Equal("Tue, 10 Mar 2026 10:22", grid(1, 0))
            Assert.Equal("Alice <alice@example.com>", grid(1, 1))
            ' Attachment names appear as sent, path parts included, after a line feed and joined
            ' with ", ".
            Assert.Equal("Scans" & Chr(10) & "Attachments: ../scans/xray.pdf, ..", grid(1, 2))
            Assert.Equal("Labs" & Chr(10) & "Attachments: labs.csv", grid(2, 2))
        End Using
    End Sub

    <Fact>
    Public Sub CheckMailShowsTheFirstTextOfTheClickedMessage()
        Using screen As CheckMail = CheckedMail()
            Dim grid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(screen, "fgMail")
            grid.Row = 2
            ' Row is set first so that the click handler reads the second message.
            RaiseClick(grid)
            Assert.Equal("Lab results.", Find(Of TextBox)(screen, "txtEMBody").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SaveFilesWritesTheAttachmentsUnderTheirBareNamesIntoTheCcrPath()
        ' A folder of its own, so that GetFiles sees only what this test saved.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(mail.Folder, Path.GetRandomFileName())).FullName
        ' The screen saves attachments into the ccr_path held in mu_setup.
        Settings("mu_setup", "ccr_path", folder)
        Using screen As CheckMail = CheckedMail()
            Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(screen, "fgMail").Row = 1
            ' "../scans/xray.pdf" is saved as xray.pdf; "..", no usable name, is skipped.
            Assert.Equal({"File saved to: " & folder & "\xray.pdf"}, MessagesOf(Sub() Find(Of Button)(screen, "pbSaveFiles").PerformClick()))
        End Using
        ' Exactly one file: the path part is stripped and ".." is not saved.
        Assert.Equal({"xray.pdf"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
        ' The saved bytes must be the decoded base64 body of the attachment.
        Assert.Equal("xray", File.ReadAllText(Path.Combine(folder, "xray.pdf")))
    End Sub

    ''' <summary>Opens External Reporting with the report file referral.pdf chosen.</summary>
    Private Function Reporting() As ExternalReporting
        ' The report goes into a fresh subfolder, so other tests' files do not collide with it.
        Dim report As String = Path.Combine(Directory.CreateDirectory(Path.Combine(mail.Folder, Path.GetRandomFileName())).FullName, "referral.pdf")
        ' The FTP test compares the uploaded file with this exact text.
        File.WriteAllText(report, "%PDF-1.4 referral")
        Dim screen As New ExternalReporting()
        screen.Show()
        ' Setting txtFile picks the file without opening a file dialog.
        Find(Of TextBox)(screen, "txtFile").Text = report
        Return screen
    End Function

    ''' <summary>The one message the SMTP server received with that subject.</summary>
    Private Function Received(ByVal subject As String) As String
        ' Single throws on no match or on several, so each test must use a subject of its own.
        Return Directory.GetFiles(Path.Combine(mail.Folder, "smtp", "new")).Select(Function(f) File.ReadAllText(f)).Single(Function(m) m.Contains("Subject: " & subject))
    End Function

    ''' <summary>An external entity that uploads anonymously to the FTP server, into the folder and with the prefix given.</summary>
    Private Shared Sub FtpFacility(ByVal id As Integer, ByVal folder As String, ByVal prefix As String)
        ' Anonymous, passive FTP to the loopback server on port 2121, with an address in the
        ' password column as anonymous logins usually take.
        dbHelper.ExecuteNonQuery(swglobals.gDBConnection1, CommandType.Text,
            "insert into external_entities (facility_id, mail_to, ftp_host, ftp_user, ftp_password, ftp_port, ftp_secure_SSL, ftp_anonymous, ftp_passive, ftp_upload_folder, ftp_prefix) " &
            "values (@id, '', '127.0.0.1', '', 'office@example.com', '2121', 'None', 'Y', 'Y', @folder, @prefix)",
            New SqlParameter("@id", id), New SqlParameter("@folder", folder), New SqlParameter("@prefix", prefix))
    End Sub

    Private Shared Function Logged(ByVal description As String) As Integer
        ' Counts audit rows whose description matches exactly.
        Return CInt(dbHelper.ExecuteDataset(swglobals.gDBConnection1, CommandType.Text, "select count(*) from audit_trail where description = @d",
                                           New SqlParameter("@d", description)).Tables(0).Rows(0)(0))
    End Function

    <Fact>
    Public Sub ExternalReportingEmailsTheChosenFile()
        Using screen As ExternalReporting = Reporting()
            Find(Of RadioButton)(screen, "rbEmail").Checked = True
            Find(Of TextBox)(screen, "txtEMTo").Text = "dr.smith@example.com"
            Find(Of TextBox)(screen, "txtEMSubject").Text = "Referral for Jane"
            Assert.Equal({"Message sent successfully"}, MessagesOf(Sub() Find(Of Button)(screen, "btnSend").PerformClick()))
        End Using
        Dim sent As String = Received("Referral for Jane")
        ' The recipient as stored with the message the server saved.
        Assert.Contains("X-RcptTo: dr.smith@example.com", sent)
        Assert.Contains("filename=referral.pdf", sent)
        Assert.Equal(1, Logged("E-Mail: Referral for Jane"))
    End Sub

    <Fact>
    Public Sub ExternalReportingUploadsTheChosenFileWithTheFacilitysFtpSettings()
        ' Facility 801 uploads into the incoming folder with no file-name prefix.
        FtpFacility(801, "incoming", "")
        Using screen As ExternalReporting = Reporting()
            ' Loads facility 801's FTP settings into the screen.
            screen.populateFields(801)
            Assert.Equal({"Upload completed successfully"}, MessagesOf(Sub() Find(Of Button)(screen, "btnSend").PerformClick()))
        End Using
        ' The file arrives under its own name, with its content unchanged.
        Assert.Equal("%PDF-1.4 referral", File.ReadAllText(Path.Combine(mail.Folder, "ftp", "incoming", "referral.pdf")))
        ' The audit description is "Upload: " followed by the upload folder.
        Assert.Equal(1, Logged("Upload: incoming/"))
    End Sub

    ''' <summary>External Reporting opened by a report (report mode), e-mailing through SendAttachment or not.</summary>
    Private Shared Function ReportMode(ByVal useSendAttachment As Boolean) As ExternalReporting
        Dim report As New C1.C1Report.C1Report With {.ReportName = "Billing", .ReportDefinition = "Charges of the week"}
        ' The flag chooses whether e-mailing goes through SendAttachment.
        Dim screen As New ExternalReporting(report, "3/4/2026", "3/5/2026", useSendAttachment)
        screen.Show()
        Return screen
    End Function

    ''' <summary>The bytes of the first base64 attachment of a received message.</summary>
    Private Shared Function AttachmentOf(ByVal message As String) As Byte()
        ' Starts at the first "filename=" and splits on CRLF or bare LF, so either line ending
        ' works.
        Dim lines As String() = message.Substring(message.IndexOf("filename=")).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        ' Skips the rest of the part's headers up to the blank line, then takes base64 lines until
        ' a blank line or a boundary line. Two data lines followed by "--b1" are joined and
        ' decoded.
        Dim body = lines.SkipWhile(Function(l) l <> "").Skip(1).TakeWhile(Function(l) l <> "" AndAlso Not l.StartsWith("--"))
        Return Convert.FromBase64String(String.Concat(body))
    End Function

    ''' <summary>A whole PDF: nothing follows its %%EOF but a line end.</summary>
    Private Shared Sub AssertWholePdf(ByVal data As Byte())
        Dim text As String = System.Text.Encoding.ASCII.GetString(data)
        Assert.StartsWith("%PDF-", text)
        ' Trailing CR and LF are trimmed first, so any other trailing data, or a cut-off file,
        ' fails the check.
        Assert.EndsWith("%%EOF", text.TrimEnd(ControlChars.Cr, ControlChars.Lf))
    End Sub

    <Fact>
    Public Sub ExternalReportingSendsTheRenderedReportWhole()
        ' An empty folder with prefix "incoming/", so the prefix alone puts the file in the
        ' incoming directory.
        FtpFacility(802, "", "incoming/")
        Using screen As ExternalReporting = ReportMode(False)
            screen.populateFields(802)
            Assert.Equal({"Upload was successful"}, MessagesOf(Sub() Find(Of Button)(screen, "btnSend").PerformClick()))
        End Using
        ' The file name is built from the report name and both date strings, with their slashes
        ' turned into underscores.
        AssertWholePdf(File.ReadAllBytes(Path.Combine(mail.Folder, "ftp", "incoming", "Billing_3_4_2026_to_3_5_2026.pdf")))

        ' E-mailed, the report is attached as a file, or through SendAttachment.
        For Each useSendAttachment In {False, True}
            Using screen As ExternalReporting = ReportMode(useSendAttachment)
                Find(Of RadioButton)(screen, "rbEmail").Checked = True
                Find(Of TextBox)(screen, "txtEMTo").Text = "billing@example.com"
                Find(Of TextBox)(screen, "txtEMSubject").Text = "Billing " & useSendAttachment
                ' Each path reports success with a different text.
                Assert.Equal({If(useSendAttachment, "The report has been sent.", "Message sent successfully")},
                             MessagesOf(Sub() Find(Of Button)(screen, "btnSend").PerformClick()))
            End Using
            AssertWholePdf(AttachmentOf(Received("Billing " & useSendAttachment)))
        Next
    End Sub

    <Fact>
    Public Sub ExternalReportingRefusesAnInvalidAddress()
        Using screen As ExternalReporting = Reporting()
            Find(Of RadioButton)(screen, "rbEmail").Checked = True
            ' An address with no @ sign.
            Find(Of TextBox)(screen, "txtEMTo").Text = "dr.smith at example"
            Assert.Equal({"Not a valid receiving address"}, MessagesOf(Sub() Find(Of Button)(screen, "btnSend").PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub CheckMailWithoutTheLicenceShowsTheComponentsRefusal()
        ' Set off before the screen is built. Dispose sets it off again afterwards.
        SocketTools.Licensing.Installed = False
        Using screen As New CheckMail()
            Assert.Equal({"Unable to initialize SocketTools component", "This component is not licensed: the runtime license key is not valid"},
                         MessagesOf(Sub()
                                        ' Show runs inside the captured action, so message boxes
                                        ' raised while the screen opens are collected as well.
                                        screen.Show()
                                        Find(Of Button)(screen, "pbCheckMail").PerformClick()
                                    End Sub))
        End Using
    End Sub

End Class
