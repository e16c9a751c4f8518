' Pulls mail from a POP3 server whose host and login come from system_settings, lists in fgMail
' the messages that carry attachments, shows a chosen message's text and saves its attachments to
' a folder read from mu_setup. LoadComplete sets that folder, and pbCheckMail_Click refills both
' the grid and MailMessages. fgMail_Click and pbSaveFiles_Click then map the selected grid row
' back to its message. The POP client is released when the form closes.
Option Strict Off
Option Explicit On 
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper
Imports SocketTools
Public Class CheckMail
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    Private WithEvents popClient As New PopClient
    Dim mailMessage As New MailMessage
    ''' <summary>
    ''' Holds one MailMessage per grid data row, in the same order, so grid row n is item n - 1.
    ''' </summary>
    Dim MailMessages As New ArrayList
    Const lvcDate As Integer = 0
    Const lvcSubject As Integer = 1

    ''' <summary>
    ''' Gets a trailing backslash only when it is non-empty; if it stays empty, saved attachments
    ''' get a bare file name.
    ''' </summary>
    Dim CCRCCDPath As String

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        popClient.Initialize("YOUR_SOCKETTOOLS_LICENSE_KEY")
        mailMessage.Initialize("YOUR_SOCKETTOOLS_LICENSE_KEY")

    End Sub

    Public Overrides Function LoadComplete(ByVal bnew As Boolean) As Boolean
        Dim sqlString As String
        Dim rdReader As SqlClient.SqlDataReader

        sqlString = "select ccr_path from mu_setup"
        rdReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlString)
        ' If mu_setup has several rows, the last one read wins.
        Do While rdReader.Read()
            CCRCCDPath = sNullToEmpty(rdReader("ccr_path"))
            If CCRCCDPath <> "" Then CCRCCDPath = CCRCCDPath & "\"
        Loop
        rdReader.Close()


        ' A failed check only warns; LoadComplete still returns True, so the form opens anyway.
        If Not popClient.Initialize Then
            MsgBox("Unable to initialize SocketTools component", MsgBoxStyle.Exclamation)
        End If
        Return (True)
    End Function
    ''' <summary>
    ''' Example: for "Subject: Hi" CRLF, tab, "there" CRLF "From...", the value runs from the first
    ''' space to the last folded CRLF and comes back as "Hi", CRLF, tab, "there", with the folding
    ''' kept.
    ''' </summary>
    Private Function GetHeaderValue(ByVal strHeaders As String, ByVal strHeaderName As String) As String
        ' Search for the specified header name
        Dim iStartPosition As Integer = InStr(strHeaders, strHeaderName & ":")

        ' If the header is not present, return an empty string to the caller
        If iStartPosition = 0 Then Return ""

        ' Since headers can span multiple lines, the end of the header is delimited by a carriage
        ' return and line feed followed by a character that is not a space or tab (see RFC 822)
        strHeaders = Mid$(strHeaders, iStartPosition)
        Dim iEndPosition As Integer
        ' Start of the value; if no space comes before the line end, the function returns "".
        iStartPosition = InStr(strHeaders, " ")

        Dim iPosition As Integer = 1
        Do
            iEndPosition = InStr(iPosition, strHeaders, vbCrLf)
            ' Jumps past CR, LF and the tab, so the next search finds the following line end; only
            ' a tab counts as a continuation.
            iPosition = iEndPosition + 3
        Loop While Mid$(strHeaders, iEndPosition + 2, 1) = vbTab

        ' Function returns the unfolded header value
        If iStartPosition < iEndPosition Then
            Return Mid$(strHeaders, iStartPosition + 1, iEndPosition - iStartPosition - 1)
        Else
            Return ""
        End If
    End Function

    Private Sub pbCheckMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCheckMail.Click
        Dim sqlString As String
        Dim rdReader As SqlClient.SqlDataReader

        sqlString = "SELECT mail_server, mail_receive_username, mail_receive_password FROM system_settings"
        rdReader = dbHelper.ExecuteReader(gDBConnection1, CommandType.Text, sqlString)
        ' As with the setup folder, the last settings row supplies the host, user and password.
        Do While rdReader.Read()
            popClient.HostName = sNullToEmpty(rdReader("mail_server"))
            popClient.UserName = sNullToEmpty(rdReader("mail_receive_username"))
            popClient.Password = sNullToEmpty(rdReader("mail_receive_password"))
        Loop
        rdReader.Close()

        Dim strMessage As String
        Dim lvwMessage As ListViewItem
        Dim intMessageCount As Integer
        Dim intMessageNum As Integer

        Dim strHeader As String
        Dim datReceived As DateTime
        Dim fgRow As C1.Win.C1FlexGrid.Row
        Dim strEmp As String
        Dim strMailMessage As String
        Me.Cursor = Cursors.WaitCursor
        If Not popClient.Connect Then
            MsgBox(popClient.LastErrorString, MsgBoxStyle.Exclamation)
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        intMessageCount = popClient.MessageCount

        ' Keeps row 0, the header row, and drops every data row before the refill.
        fgMail.Rows.RemoveRange(1, fgMail.Rows.Count - 1)
        MailMessages.Clear()

        'retrieve messages
        Try
        ' A message that GetMessage cannot fetch is skipped and gets no row.
        For intMessageNum = 1 To popClient.LastMessage
            ' A new object per message, because MailMessages stores references and reusing one
            ' object would make every entry the same message.
            mailMessage = New MailMessage
            strMessage = ""
            If popClient.GetMessage(intMessageNum, strMessage) = True Then
                mailMessage.Message = strMessage
                strMailMessage = ""
                ' Collects attachment names from part 1 up to PartCount - 1.
                For i As Integer = 1 To mailMessage.PartCount - 1
                    mailMessage.Part = i
                    If mailMessage.Attachment <> "" Then
                        If strMailMessage = "" Then
                            strMailMessage = "Attachments: " & mailMessage.Attachment
                        Else
                            strMailMessage = strMailMessage & ", " & mailMessage.Attachment
                        End If
                    End If
                Next i
                ' Only messages with at least one attachment name get a grid row and a list entry,
                ' which keeps the two aligned.
                If strMailMessage <> "" Then
                    fgRow = fgMail.Rows.Add
                    ' Cuts Date at its last colon, if any, so "... 10:22:05
                    ' +0000" shows as "... 10:22".
                    Dim sDate As String = mailMessage.Date & ""
                    Dim iColon As Integer = sDate.LastIndexOf(":")
                    If iColon >= 0 Then strEmp = sDate.Substring(0, iColon) Else strEmp = sDate
                    fgRow(0) = strEmp
                    fgRow(1) = mailMessage.From
                    ' Chr(10) puts the attachment list on a second line, which AutoSizeRows later
                    ' makes visible.
                    fgRow(2) = mailMessage.Subject + Chr(10) + strMailMessage
                    MailMessages.Add(mailMessage)
                End If
            End If
        Next intMessageNum
        Finally
        ' Runs even if fetching throws, so the session closes and the cursor is restored before
        ' the exception goes on.
        popClient.Disconnect()
        Me.Cursor = Cursors.Default
        End Try
        fgMail.AutoSizeRows()
    End Sub
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


	End Sub

    Private Sub formMain_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        popClient.Uninitialize()
    End Sub

    Private Sub pbSaveFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbSaveFiles.Click
        Dim sSaveFile As String
        ' Row 0 is the header, so only a data row selects a message.
        If fgMail.Row > 0 Then
            mailMessage = MailMessages.Item(fgMail.Row - 1)
            For i As Integer = 1 To mailMessage.PartCount - 1
                mailMessage.Part = i

                If mailMessage.Attachment <> "" Then
                    Dim sFileName As String = AttachmentFileName(mailMessage.Attachment)
                    If sFileName <> "" Then
                        ' For example, a folder of "D:\ccr\" and an attachment "a.pdf" give
                        ' "D:\ccr\a.pdf".
                        sSaveFile = CCRCCDPath & sFileName
                        mailMessage.ExtractFile(i, sSaveFile)
                        MessageBox.Show("File saved to: " & sSaveFile)
                    End If
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the text after the last backslash, slash or colon, so "C:\tmp\a.pdf" gives
    ''' "a.pdf". If none is present, LastIndexOfAny returns -1 and the whole string is kept. A name
    ''' made only of dots or spaces, such as "..", gives "" and is not saved.
    ''' </summary>
    Private Function AttachmentFileName(ByVal sAttachment As String) As String
        Dim sName As String = sAttachment.Substring(sAttachment.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c}) + 1)
        If sName.TrimEnd("."c, " "c) = "" Then Return ""
        Return sName
    End Function

    Private Sub fgMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fgMail.Click
        If fgMail.Row > 0 Then
            mailMessage = MailMessages.Item(fgMail.Row - 1)
            Me.txtEMBody.Text = ""
            ' Shows the first part from 1 on that has text; setting i to PartCount makes the loop
            ' stop after that part.
            For i As Integer = 1 To mailMessage.PartCount - 1
                mailMessage.Part = i
                If mailMessage.Text <> "" Then
                    Me.txtEMBody.Text = mailMessage.Text
                    i = mailMessage.PartCount
                End If
            Next
        End If
    End Sub
End Class
