Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports melralin.solutions.swdbhelper.dbHelper
Imports melralin.solutions.globals.swglobals
Imports SocketTools.FtpClient
Imports SocketTools.MailMessage
Imports SocketTools.DnsClient
Imports SocketTools.SmtpClient


Public Class ExternalReporting
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Local file to upload or attach. validateFields sets it from txtFile, and in report email
    ''' mode it is replaced by the temporary PDF path.
    ''' </summary>
    Dim filePathName As String
    Dim sFTPHostName As String
    Dim sFTPPort As Integer
    Dim sFTPPassword As String
    Dim sFTPUserName As String
    Dim WithEvents ftpClient As New SocketTools.FtpClient
    Dim sEMTo As String
    Dim sEMCC As String
    Dim sEMBody As String
    Dim sEMServer As String
    Dim sEMPort As Integer
    Dim sEMUserName As String
    Dim sEMFrom As String
    Dim sEMPassword As String
    Dim sEMSubject As String
    Dim mailMessage As New SocketTools.MailMessage
    Dim dnsClient As New SocketTools.DnsClient
    Dim WithEvents smtpClient As New SocketTools.SmtpClient
    ''' <summary>
    ''' Set by LoadComplete. Until then, cmbFacility selection changes do not query
    ''' external_entities.
    ''' </summary>
    Dim bInitialized As Boolean = False
    Dim _c1Report As C1.C1Report.C1Report
    Dim _StartDate As String
    Dim _EndDate As String
    Dim _reportName As String
    ''' <summary>
    ''' True only when the form is built with the report constructor. It switches validation and
    ''' both send paths from the file in txtFile to the rendered _c1Report.
    ''' </summary>
    Dim c1Rpt As Boolean = False
    Public e_To As Integer
    Public e_message As Integer
    ''' <summary>
    ''' When True, the email path skips direct SMTP and hands the rendered PDF bytes to
    ''' SendAttachment.
    ''' </summary>
    Dim _UseSendAttachment As Boolean = False
    ''' <summary>
    ''' Files to attach when txtFile names no single file. Its count also drives the attachment
    ''' label.
    ''' </summary>
    Dim _aFiles As New ArrayList
    Public bEmailingFiles As Boolean
    ''' <summary>
    ''' ListTo and ListCC run parallel to the items of cmbContacts and cmbCC: entry i holds the
    ''' patient_id for combo item i.
    ''' </summary>
    Dim ListTo As New ArrayList
    Dim ListCC As New ArrayList

    Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cmbFacility.LoadComboBox()
        LoadEmailComboboxes()
        ' Count - 1 is the blank entry that LoadEmailComboboxes appends last. Selecting it raises
        ' SelectedIndexChanged, which looks up id 0.
        cmbContacts.SelectedIndex = cmbContacts.Items.Count - 1
        cmbCC.SelectedIndex = cmbCC.Items.Count - 1

        ' Initialize the component with your runtime license key
        mailMessage.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        dnsClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        smtpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        ftpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")

    End Sub
    ''' <summary>
    ''' Does the same setup as the default constructor, then pre-fills the file to send.
    ''' </summary>
    Sub New(ByVal file As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cmbFacility.LoadComboBox()
        LoadEmailComboboxes()
        cmbContacts.SelectedIndex = cmbContacts.Items.Count - 1
        cmbCC.SelectedIndex = cmbCC.Items.Count - 1

        ' Initialize the component with your runtime license key
        mailMessage.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        dnsClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        smtpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        ftpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")

        txtFile.Text = file

    End Sub

    ''' <summary>
    ''' Report constructor. It does not load the contact combo boxes, so ListTo and ListCC stay
    ''' empty in this mode.
    ''' </summary>
    Sub New(ByVal report As C1.C1Report.C1Report, ByVal startDate As String, ByVal endDate As String, Optional ByVal UseSendAttachment As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cmbFacility.LoadComboBox()

        ' Initialize the component with your runtime license key
        mailMessage.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        dnsClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        smtpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        ftpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")

        _c1Report = report
        _StartDate = startDate
        _EndDate = endDate
        ' Slashes are replaced so the dates can go in a file name. For example, start "a/b", end
        ' "c/d" and prefix P give "PBilling_a_b_to_c_d.pdf". txtPrefix still holds its designer
        ' text here, because bInitialized is False and populateFields has not run.
        _StartDate = Replace(_StartDate, "/", "_")
        _EndDate = Replace(_EndDate, "/", "_")
        _reportName = txtPrefix.Text & "Billing_" & _StartDate & "_to_" & _EndDate & ".pdf"
        txtFile.Text = _reportName

        c1Rpt = True

        btnSend.Text = "Send"

        _UseSendAttachment = UseSendAttachment

    End Sub

    ''' <summary>
    ''' Constructor for emailing a list of files. bEmailingFiles makes Load lock the form into email
    ''' mode.
    ''' </summary>
    Sub New(ByVal aFiles As ArrayList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        cmbFacility.LoadComboBox()
        LoadEmailComboboxes()

        ' Initialize the component with your runtime license key
        mailMessage.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        dnsClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        smtpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")
        ftpClient.Initialize("YOUR-SOCKETTOOLS-RUNTIME-KEY")

        bEmailingFiles = True
        _aFiles = aFiles

    End Sub

    ''' <summary>
    ''' Marks the form initialized so facility changes start loading settings, and shows how many
    ''' files from the list constructor will be attached.
    ''' </summary>
    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        bInitialized = True
        lblEmailAttachments.Text = ""
        If _aFiles.Count > 0 Then
            lblEmailAttachments.Text = _aFiles.Count.ToString & " Files Attached"
        End If
    End Function
    Private Sub ExternalReporting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' FTP is the default mode. List-of-files mode forces email and disables FTP and file
        ' browsing. The secure-mode radios start disabled with Implicit selected.
        btnBrowse.AllFiles = True
        rbFTP.Checked = True
        If bEmailingFiles Then
            rbEmail.Checked = True
            rbFTP.Enabled = False
            btnBrowse.Enabled = False

        End If
        rbFTPExplicit.Enabled = False
        rbFTPImplicit.Enabled = False
        rbFTPImplicit.Checked = True

        rbEMExplicit.Enabled = False
        rbEMImplicit.Enabled = False
        rbEMImplicit.Checked = True

        cmbContacts.DropDownStyle = ComboBoxStyle.DropDown
        cmbCC.DropDownStyle = ComboBoxStyle.DropDown

        'to prepopulate the email fields using the system_settings table

        Dim myc As Boolean
        Dim sSql As String
        Dim dr As SqlDataReader
        sSql = "SELECT mail_server, mail_username, mail_password, " &
             "mail_secure_ssl, mail_authenticate, mail_port FROM system_settings"
        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        Do While dr.Read
            txtEMServer.Text = sNullToEmpty(dr.Item("mail_server"))
            txtEMUser.Text = sNullToEmpty(dr.Item("mail_username"))
            txtEMPassword.Text = sNullToEmpty(dr.Item("mail_password"))
            txtEMPort.Text = sNullToEmpty(dr.Item("mail_port"))
            'to populate the radio buttons for secure ssl choice
            myc = sNullToEmpty(dr.Item("mail_secure_ssl")) = "Implicit"
            If myc = True Then
                cbEMSecure.Checked = True
                rbEMImplicit.Checked = True
                rbEMExplicit.Enabled = True
                rbEMImplicit.Enabled = True
            Else
                myc = sNullToEmpty(dr.Item("mail_secure_ssl")) = "Explicit"
                If myc = True Then
                    cbEMSecure.Checked = True
                    rbEMExplicit.Checked = True
                    rbEMExplicit.Enabled = True
                    rbEMImplicit.Enabled = True
                Else
                    myc = sNullToEmpty(dr.Item("mail_secure_ssl")) = "None"
                    If myc = True Then
                        cbEMSecure.Checked = False
                        rbEMImplicit.Checked = True
                        rbEMExplicit.Enabled = False
                        rbEMImplicit.Enabled = False
                    End If
                End If
            End If
            ' Only "Y" ticks authentication; any other value unticks it.
            myc = sNullToEmpty(dr.Item("mail_authenticate")) = "Y"
            If myc = True Then
                cbEMAuthenticate.Checked = True
            Else
                cbEMAuthenticate.Checked = False
            End If

        Loop
        dr.Close()
    End Sub

    ''' <summary>
    ''' Shows a message and returns False at the first failing check, otherwise returns True.
    ''' ConnectAndSubmit depends on the fields filled here, so this must run first.
    ''' </summary>
    Function validateFields() As Boolean


        ' In report mode the generated report name overrides any edits to txtFile.
        If c1Rpt = True Then
            txtFile.Text = _reportName
        End If
        If rbFTP.Checked = True Then


            filePathName = txtFile.Text

            ' A report is rendered at send time, so only file mode needs a file name.
            If c1Rpt = False Then
                If Len(filePathName) = 0 Then
                    MsgBox("Please select a report file to send", MsgBoxStyle.Information)
                    validateFields = False
                    Exit Function
                End If
            End If

            sFTPHostName = Trim(txtFTPHost.Text)
            If Len(sFTPHostName) = 0 Then
                MsgBox("Please enter the name of the server", MsgBoxStyle.Information)
                validateFields = False
                Exit Function
            End If

            ' With Option Strict Off the text converts implicitly to Integer. Empty or non-numeric
            ' text such as "abc" throws and is reported here. "70000" converts and is then
            ' rejected by the range check.
            Try
                sFTPPort = txtFTPPort.Text
            Catch ex As Exception
                MsgBox("Please enter a valid port number", MsgBoxStyle.Information)
                validateFields = False
                Exit Function
            End Try


            If sFTPPort > 65535 Or sFTPPort < 0 Then
                MsgBox("Please enter a valid port number", MsgBoxStyle.Information)
                validateFields = False
                Exit Function
            End If

            ' Anonymous login uses the user name "anonymous" but still requires a password.
            If cbFTPAnonymous.Checked = False Then
                sFTPUserName = Trim(txtFTPUser.Text)
                sFTPPassword = Trim(txtFTPPassword.Text)

                If Len(sFTPUserName) = 0 Then
                    MsgBox("Please enter a username", MsgBoxStyle.Information)
                    validateFields = False
                    Exit Function
                End If

                If Len(sFTPPassword) = 0 Then
                    MsgBox("Please enter a password", MsgBoxStyle.Information)
                    validateFields = False
                    Exit Function
                End If
            Else
                sFTPUserName = "anonymous"
                sFTPPassword = Trim(txtFTPPassword.Text)
                If Len(sFTPPassword) = 0 Then
                    MsgBox("Please enter your email address as a password", MsgBoxStyle.Information)
                    validateFields = False
                    Exit Function
                End If
            End If
        Else

            ' The first pattern matches one address. Its local part starts with a letter and ends
            ' with a letter or digit, so it is at least two characters. Its domain needs a dot and
            ' a final part of two or more letters. The second pattern matches a comma-separated
            ' list of tokens, each with an @ and a later dot, no inner spaces and at most one
            ' space on each side. A trailing comma fails because the last token is required.
            Dim emailRegex As New Regex("^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$")
            Dim emailAddressesRegex As New Regex("^(\s?[^\s,]+@[^\s,]+\.[^\s,]+\s?,)*(\s?[^\s,]+@[^\s,]+\.[^\s,]+)$")

            filePathName = txtFile.Text
            sEMSubject = Trim(txtEMSubject.Text)
            sEMTo = Trim(txtEMTo.Text)
            sEMCC = Trim(txtEMCC.Text)
            sEMBody = Trim(txtEMBody.Text)
            sEMUserName = Trim(txtEMUser.Text)

            sEMServer = Trim(txtEMServer.Text)

            ' Same conversion as the FTP port, but here the invalid text is also cleared.
            Try
                sEMPort = Trim(txtEMPort.Text)
            Catch ex As Exception
                MessageBox.Show("Not a valid port number")
                txtEMPort.Text = ""
                validateFields = False
                Exit Function
            End Try

            ' To is checked against the single-address pattern, so To accepts one address while CC
            ' accepts a list. An empty To also fails here.
            If Not Regex.IsMatch(sEMTo.ToString, emailRegex.ToString) Then
                MessageBox.Show("Not a valid receiving address")
                Return False
            End If

            If Len(sEMCC) <> 0 Then
                If Not Regex.IsMatch(sEMCC.ToString, emailAddressesRegex.ToString) Then
                    MessageBox.Show("Not a valid receiving address")
                    Return False
                End If
            End If

            If Len(sEMTo) = 0 Then
                MsgBox("Please enter the recipients address", MsgBoxStyle.Information)
                Return False
            End If

            If Len(sEMServer) = 0 Then
                MsgBox("Please enter the server address", MsgBoxStyle.Information)
                Return False
            End If

            If sEMPort > 65535 Or sEMPort < 0 Then
                MsgBox("Please enter a valid port number", MsgBoxStyle.Information)
                Return False
            End If

            If Len(sEMUserName) = 0 Then
                MsgBox("Please enter the user name", MsgBoxStyle.Information)
                Return False
            End If

            ' sEMPassword is refreshed only when authentication is ticked. ConnectAndSubmit reads
            ' it only under the same condition.
            If cbEMAuthenticate.Checked = True Then
                sEMPassword = Trim(txtEMPassword.Text)

                If Len(sEMPassword) = 0 Then
                    MsgBox("Please enter the password", MsgBoxStyle.Information)
                    Return False
                End If
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Sends using the fields set by validateFields. Early failures show a message and return
    ''' False; btnSend_Click does not use the result.
    ''' </summary>
    Function ConnectAndSubmit() As Boolean
        Me.Text = "I made it this far."

        Dim a As String
        Dim b As String
        If rbFTP.Checked = True Then
            ftpClient.Initialize()
            ' The remote target b is txtPath followed by only the local file name. For example,
            ' path "/in" becomes "/in/", and local "C:\r\x.pdf" gives "/in/x.pdf".
            a = Trim(txtFile.Text)
            If Len(a) = 0 Then
                MsgBox("Please enter the file name", MsgBoxStyle.Information)
            End If

            ftpClient.HostName = sFTPHostName
            ftpClient.RemotePort = sFTPPort ' 21
            ftpClient.UserName = sFTPUserName
            ftpClient.Password = sFTPPassword
            ftpClient.Passive = cbFTPPassive.Checked
            ftpClient.FileType = SocketTools.FtpClient.FtpFileType.filetypeBinary
            ftpClient.Timeout = 15

            If c1Rpt = False Then
                If txtPath.Text = "" Then
                    MsgBox("Please enter the file path", MsgBoxStyle.Information)
                ElseIf Trim(txtPath.Text.Chars(txtPath.TextLength - 1)) <> "/" Then
                    txtPath.Text += "/"
                End If
            End If
            b = txtPath.Text & IO.Path.GetFileName(a)

            ' With secure ticked, the radios choose implicit or explicit secure mode. Options are
            ' set only in that case.
            If cbFTPSecure.Checked = True Then
                ftpClient.Secure = True
                If rbFTPImplicit.Checked Then
                    ftpClient.Options = SocketTools.FtpClient.FtpOptions.ftpSecureImplicit
                Else
                    ftpClient.Options = SocketTools.FtpClient.FtpOptions.ftpSecureExplicit
                End If

            Else
                ftpClient.Secure = False
            End If

            If Not ftpClient.Connect() Then
                MsgBox(ftpClient.LastErrorString, MsgBoxStyle.Exclamation)
                Return False
            End If

            ' File mode uploads from disk. Report mode renders an in-memory PDF and uploads its
            ' bytes with PutData under txtPrefix plus _reportName, without using txtPath.
            If c1Rpt = False Then
                If ftpClient.PutFile(a, b) Then
                    Log(False)
                    MsgBox("Upload completed successfully", MsgBoxStyle.Information)
                Else
                    Log(True)
                    MsgBox(ftpClient.LastErrorString, MsgBoxStyle.Exclamation)
                End If
            Else
                Dim m_stream As New IO.MemoryStream
                _c1Report.RenderToStream(m_stream, C1.C1Report.FileFormatEnum.PDF)
                m_stream.Position = 0
                ' ToArray copies the whole stream whatever its Position, so the buffer holds the
                ' full PDF.
                Dim buffer As Byte() = m_stream.ToArray()
                m_stream.Close()
                If ftpClient.PutData(txtPrefix.Text & _reportName, buffer, buffer.Length) Then
                    Log(False)
                    MsgBox("Upload was successful", MsgBoxStyle.Information)
                Else
                    Log(True)
                    MsgBox(ftpClient.LastErrorString, MsgBoxStyle.Exclamation)
                End If
            End If
            ' Runs after both upload outcomes. A failed Connect has already returned and never
            ' reaches it.
            ftpClient.Disconnect()
        Else
            ' Sends directly over SMTP unless the report constructor asked for SendAttachment.
            If Not _UseSendAttachment Then
                Me.Text = "NOT Using Send Attachment"
                smtpClient.HostName = sEMServer
                smtpClient.RemotePort = sEMPort ' 25|465
                smtpClient.Extended = True
                ' The sender address is the mail user name whether or not authentication is used.
                If cbEMAuthenticate.Checked = True Then
                    smtpClient.UserName = sEMUserName
                    sEMFrom = sEMUserName
                    smtpClient.Password = sEMPassword
                Else
                    sEMFrom = sEMUserName
                End If
                If cbEMSecure.Checked = True Then
                    smtpClient.Secure = True
                    If rbEMImplicit.Checked Then
                        smtpClient.Options = SocketTools.SmtpClient.SmtpOptions.smtpSecureImplicit
                    Else
                        smtpClient.Options = SocketTools.SmtpClient.SmtpOptions.smtpSecureExplicit
                    End If
                Else
                    smtpClient.Secure = False
                End If
                If Not mailMessage.ComposeMessage(sEMFrom, sEMTo, sEMCC, "", sEMSubject, sEMBody, "", SocketTools.MailMessage.MimeCharacterSet.charsetDefault, SocketTools.MailMessage.MimeEncoding.encodingDefault) Then

                    MessageBox.Show("Error Creating EMail")
                    Return False
                End If

                ' In report mode the report is rendered to a PDF of its name in the temporary
                ' folder, and that file is attached.
                If c1Rpt Then
                    ' File.Create overwrites an earlier temp file of the same name. Using closes
                    ' it before AttachFile reads it.
                    filePathName = IO.Path.Combine(IO.Path.GetTempPath(), _reportName)
                    Using fileStream As IO.FileStream = IO.File.Create(filePathName)
                        _c1Report.RenderToStream(fileStream, C1.C1Report.FileFormatEnum.PDF)
                    End Using
                End If
                'this attaches the file that was selected by the user
                If Len(txtFile.Text) <> 0 Then
                    ' In report mode txtFile holds _reportName, so this attaches the temporary
                    ' PDF.
                    If Not mailMessage.AttachFile(filePathName) Then
                        MessageBox.Show("Error attaching file")
                        Return False
                    End If
                Else
                    'if no file was selected by the user then check to see if there are any
                    'files already attached
                    If _aFiles.Count > 0 Then
                        ' Files are attached in list order. The first failure shows its path and
                        ' abandons the send.
                        For Each sTmp As String In _aFiles
                            If Not mailMessage.AttachFile(sTmp) Then
                                MessageBox.Show("Error attaching file")
                                MessageBox.Show(sTmp)
                                Return False
                            End If
                        Next
                    End If

                End If

                If Not smtpClient.Connect() Then

                    MsgBox("Error connecting to SMTP server", MsgBoxStyle.Exclamation)
                    Return False
                End If
                ' SendMessage takes a single recipient list, so the CC addresses are appended to
                ' To for delivery. For example, To "x" with CC "y, z" gives "x, y, z". The
                ' composed message's CC header is unchanged.
                If Not sEMCC.Trim = "" Then
                    sEMTo = sEMTo + ", " + sEMCC
                End If
                ' Disconnect and Log run on both the failure and the success branch.
                If Not smtpClient.SendMessage(sEMUserName, sEMTo, mailMessage.Message) Then
                    Log(True)
                    MsgBox("Unable to send message" + vbCrLf + smtpClient.LastErrorString, MsgBoxStyle.Exclamation)


                    smtpClient.Disconnect()
                    Return False

                Else
                    smtpClient.Disconnect()
                    Log(False)

                    MessageBox.Show("Message sent successfully")
                End If
            Else
                ' The report is rendered in memory and passed along with the form's To, CC,
                ' subject and body. The confirmation appears only when SendAttachment returns
                ' True, and Log is not called on this path.
                Me.Text = "Using Send Attachment"
                Dim m_stream As New IO.MemoryStream
                _c1Report.RenderToStream(m_stream, C1.C1Report.FileFormatEnum.PDF)

                m_stream.Position = 0
                Dim buffer As Byte() = m_stream.ToArray()
                m_stream.Close()
                ' The constructor already replaced these slashes, so repeating the replace leaves
                ' the values unchanged.
                _StartDate = Replace(_StartDate, "/", "_")
                _EndDate = Replace(_EndDate, "/", "_")

                If SendAttachment(0, txtEMTo.Text, txtEMCC.Text, txtEMSubject.Text, txtEMBody.Text, buffer, txtEMSubject.Text) Then
                    MessageBox.Show("The report has been sent.")
                End If


            End If

        End If


    End Function

    ''' <summary>
    ''' Chooses the audit entry by the current mode radio. With neither radio checked, nothing is
    ''' logged.
    ''' </summary>
    Private Sub Log(ByVal fail As Boolean)
        Select Case rbEmail.Checked
            Case True
                LogEmail(fail)
            Case False
        End Select
        Select Case rbFTP.Checked
            Case True
                LogUpload(fail)
            Case False
        End Select
    End Sub
    ''' <summary>
    ''' Loads the FTP settings, upload folder, prefix and To address for the facility key. With
    ''' several matching rows the last one wins; with none the fields keep their values.
    ''' ftp_secure_ssl follows the same Implicit/Explicit/None mapping that Load uses for mail.
    ''' </summary>
    Sub populateFields(ByVal key As Integer)

        Dim nKey As Integer = key
        Dim myc As Boolean
        Dim sSql As String
        Dim dr As SqlDataReader
        sSql = "SELECT mail_to, ftp_host, ftp_user, ftp_password, ftp_port, ftp_secure_SSL, ftp_anonymous, ftp_passive, ftp_upload_folder, ftp_prefix FROM external_entities " &
            "WHERE facility_id = '" & nKey.ToString & "'"
        dr = ExecuteReader(gDBConnection1, CommandType.Text, sSql)
        Do While dr.Read
            txtFTPHost.Text = sNullToEmpty(dr.Item("ftp_host"))
            txtFTPUser.Text = sNullToEmpty(dr.Item("ftp_user"))
            txtFTPPassword.Text = sNullToEmpty(dr.Item("ftp_password"))
            txtFTPPort.Text = sNullToEmpty(dr.Item("ftp_port"))
            txtEMTo.Text = sNullToEmpty(dr.Item("mail_to"))
            txtPath.Text = sNullToEmpty(dr.Item("ftp_upload_folder"))
            txtPrefix.Text = sNullToEmpty(dr.Item("ftp_prefix"))
            'to populate the radio buttons for secure ssl choice
            myc = sNullToEmpty(dr.Item("ftp_secure_ssl")) = "Implicit"
            If myc = True Then
                cbFTPSecure.Checked = True
                rbFTPImplicit.Checked = True
                rbFTPExplicit.Enabled = True
                rbFTPImplicit.Enabled = True
            Else
                myc = sNullToEmpty(dr.Item("ftp_secure_ssl")) = "Explicit"
                If myc = True Then
                    cbFTPSecure.Checked = True
                    rbFTPExplicit.Checked = True
                    rbFTPExplicit.Enabled = True
                    rbFTPImplicit.Enabled = True
                Else
                    myc = sNullToEmpty(dr.Item("ftp_secure_ssl")) = "None"
                    If myc = True Then
                        cbFTPSecure.Checked = False
                        rbFTPImplicit.Checked = True
                        rbFTPExplicit.Enabled = False
                        rbFTPImplicit.Enabled = False
                    End If
                End If
            End If
            ' Only "Y" ticks the anonymous and passive boxes; anything else unticks them.
            myc = sNullToEmpty(dr.Item("ftp_anonymous")) = "Y"
            If myc = True Then
                cbFTPAnonymous.Checked = True
            Else
                cbFTPAnonymous.Checked = False
            End If
            myc = sNullToEmpty(dr.Item("ftp_passive")) = "Y"
            If myc = True Then
                cbFTPPassive.Checked = True
            Else
                cbFTPPassive.Checked = False
            End If
        Loop
        dr.Close()
    End Sub

    ''' <summary>
    ''' Uses the same single-address pattern as the To check in validateFields.
    ''' </summary>
    Function ValidateEmailAddress(ByVal email As String) As Boolean
        Dim emailRegex As New Regex("^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$")

        If Regex.IsMatch(email, emailRegex.ToString) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs whenever rbFTP gains or loses its check. It relabels the button and makes the FTP group
    ''' the active one.
    ''' </summary>
    Private Sub rbFTP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFTP.CheckedChanged
        btnSend.Text = "Upload File"
        SwGroupBoxFTP.Enabled = True
        swGroupBoxEmail.Enabled = False
    End Sub

    Private Sub rbEmail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEmail.CheckedChanged
        btnSend.Text = "Send Email"
        SwGroupBoxFTP.Enabled = False
        swGroupBoxEmail.Enabled = True
    End Sub
    ''' <summary>
    ''' Switches the form to email mode and fills To, subject and body from the arguments.
    ''' Validation still runs when Send is clicked.
    ''' </summary>
    Public Sub v3DRX(ByVal eTo As String, ByVal eSubject As String, ByVal eMessage As String)
        rbFTP.Checked = False
        rbEmail.Checked = True
        txtEMTo.Text = eTo
        txtEMSubject.Text = eSubject
        txtEMBody.Text = eMessage


    End Sub
    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSend.Click

        If validateFields() = True Then
            ConnectAndSubmit()
        End If

    End Sub
    ''' <summary>
    ''' The audit text is "E-Mail: " or "Email Fail: " followed by the subject, recorded against
    ''' gnCurrentPatientId.
    ''' </summary>
    Private Sub LogEmail(ByVal fail As Boolean)
        Dim msg As String = "E-Mail: "
        If fail = True Then
            msg = "Email Fail: "
        End If
        AuditInsert(Me.ZScreenId, gnCurrentPatientId, 0, 0, msg & txtEMSubject.Text, "", "patient", "Print Report", "P")
    End Sub
    ''' <summary>
    ''' The audit text is "Upload: " or "Upload Fail: " followed by the remote folder in txtPath.
    ''' </summary>
    Private Sub LogUpload(ByVal fail As Boolean)
        Dim msg As String = "Upload: "
        If fail = True Then
            msg = "Upload Fail: "
        End If
        AuditInsert(Me.ZScreenId, gnCurrentPatientId, 0, 0, msg & txtPath.Text, "", "patient", "Copy", "O")
    End Sub
    ''' <summary>
    ''' The mode radios are enabled only while secure is ticked. Load and populateFields also set
    ''' them directly.
    ''' </summary>
    Private Sub cbFTPSecure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFTPSecure.CheckedChanged
        If cbFTPSecure.Checked = True Then
            rbFTPExplicit.Enabled = True
            rbFTPImplicit.Enabled = True
        Else
            rbFTPExplicit.Enabled = False
            rbFTPImplicit.Enabled = False
        End If
    End Sub

    Private Sub cbEMSecure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEMSecure.CheckedChanged
        If cbEMSecure.Checked = True Then
            rbEMExplicit.Enabled = True
            rbEMImplicit.Enabled = True
        Else
            rbEMExplicit.Enabled = False
            rbEMImplicit.Enabled = False
        End If
    End Sub

    Private Sub cmbFacility_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFacility.SelectedIndexChanged
        'This populates the external_entities table email and ftp entries based on the selected facility
        If bInitialized Then
            ' The bInitialized guard skips selection changes raised before LoadComplete.
            populateFields(cmbFacility.SelectedValue)
        End If
    End Sub

    ''' <summary>
    ''' The selected index maps through ListTo to a patient id, and the blank last entry maps to 0.
    ''' </summary>
    Private Sub cmbContacts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbContacts.SelectedIndexChanged
        GetTheReferralEmail(ListTo.Item(cmbContacts.SelectedIndex), 0)
    End Sub

    Private Sub cmbCC_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCC.SelectedIndexChanged
        GetTheReferralEmail(ListCC.Item(cmbCC.SelectedIndex), 1)
    End Sub

    ''' <summary>
    ''' box 0 fills To and box 1 fills CC. The combo text is replaced by the address itself. Any
    ''' exception is swallowed, leaving the fields as they were.
    ''' </summary>
    Private Sub GetTheReferralEmail(ByVal referral_id As Integer, ByVal box As Integer)
        Try
            Dim sSQL As String = ""
            sSQL &= "SELECT email_address FROM patient WHERE referral = 'Y' AND patient_id = " & referral_id.ToString
            Dim dr As SqlDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
            Do While dr.Read
                If box = 0 Then
                    txtEMTo.Text = sNullToEmpty(dr.Item("email_address"))
                    cmbContacts.Text = sNullToEmpty(dr.Item("email_address"))
                ElseIf box = 1 Then
                    txtEMCC.Text = sNullToEmpty(dr.Item("email_address"))
                    cmbCC.Text = sNullToEmpty(dr.Item("email_address"))
                End If
            Loop
            dr.Close()

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Typed text is mirrored into the matching text box, because validateFields reads txtEMTo and
    ''' txtEMCC rather than the combo boxes.
    ''' </summary>
    Private Sub cmbCC_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCC.TextUpdate
        txtEMCC.Text = cmbCC.Text
    End Sub

    Private Sub cmbContacts_TextUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbContacts.TextUpdate
        txtEMTo.Text = cmbContacts.Text
    End Sub

    ''' <summary>
    ''' Lists only referral patients that have an email, ordered by last name and shown as "last,
    ''' first". Both combo boxes get the same items. A blank item with id 0 is appended last to keep
    ''' the lists parallel and to give the constructors an empty choice.
    ''' </summary>
    Private Sub LoadEmailComboboxes()

        Dim sSQL As String = ""
        sSQL &= "SELECT first_name, last_name, patient_id, email_address FROM patient WHERE referral = 'Y' AND email_address is not NULL order by last_name "
        Dim dr As SqlDataReader = ExecuteReader(gDBConnection1, CommandType.Text, sSQL)
        Do While dr.Read
            cmbContacts.Items.Add(sNullToEmpty(dr.Item("last_name")) & ", " & sNullToEmpty(dr.Item("first_name")))
            ListTo.Add(intNullToEmpty(dr.Item("patient_id")))
            cmbCC.Items.Add(sNullToEmpty(dr.Item("last_name")) & ", " & sNullToEmpty(dr.Item("first_name")))
            ListCC.Add(intNullToEmpty(dr.Item("patient_id")))
        Loop
        dr.Close()
        cmbContacts.Items.Add("")
        ListTo.Add(0)
        cmbCC.Items.Add("")
        ListCC.Add(0)

    End Sub
End Class
