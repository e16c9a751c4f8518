Imports EMRDirect.phiMail
Imports System.Data.SqlClient
Imports Melralin.Solutions.swdbhelper.dbHelper
Imports Melralin.Solutions.globals.swglobals
Imports System.IO
Imports C1.Win.C1FlexGrid


''' <summary>
''' Mail window with three tabs backed by the direct_email table: tab 0 lists incoming mail, tab 1
''' outgoing mail, tab 2 the bin of inactivated messages. New mail is first pulled from the phiMail
''' server into the table by UpdateMail, and then Populate rebuilds every grid from the table, so
''' the grids show only what has been stored.
''' </summary>
Public Class DirectEmail
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    Private cr As EMRDirect.phiMail.PhiMailConnector.CheckResult
    Private pc As EMRDirect.phiMail.PhiMailConnector
    ''' <summary>
    ''' server, user, password, port and attachment_dir stay Nothing or 0 until SetCredentials fills
    ''' them from MU_Setup, so UpdateMail has to call SetCredentials before it builds the connector.
    ''' </summary>
    Private server As String = Nothing
    ''' <summary>
    ''' user also fills in the mailbox side of a message: it is passed as the recipient when an
    ''' incoming message is opened, and it is shown as the sender for outgoing rows in the bin.
    ''' </summary>
    Private user As String = Nothing
    Private password As String = Nothing
    Private port As Int32 = 0
    Private message_id As String = Nothing
    Private attachment_dir As String = Nothing
    Private attachments_data As New ArrayList()
    Private attachments_name As New ArrayList()
    ''' <summary>
    ''' Shared by the three passes of GetImagesForDisplay, which point it at each grid's paperclip
    ''' column in turn.
    ''' </summary>
    Private _col As C1.Win.C1FlexGrid.Column

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' The inbox tab is selected, and the inbox and outbox grids are cut back to their header
        ' row before the server is polled and the table is read.
        dtDirectEmail.SelectedIndex = 0
        ' Row 0 is the fixed header, which is why every row loop in this class skips index 0 and
        ' why a selection test needs Row > 0.
        fgInbox.Rows.Count = 1
        fgOutbox.Rows.Count = 1

        UpdateMail()
        Populate()

    End Sub

    ''' <summary>
    ''' Opens a viewer for the highlighted row of the active tab. The viewer's arguments are id,
    ''' from, to, date, subject and message, so the stored address and user swap places between
    ''' inbox and outbox.
    ''' </summary>
    Private Sub btOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOpen.Click
        Dim frmOpensend As frmOpenDirectEmail
        Dim frmOpenreceive As frmOpenDirectEmail
        Dim frmOpendeleted As frmOpenDirectEmail


        If dtDirectEmail.SelectedIndex = 0 Then
            ' Row is 0 when only the header is current, so no message has been picked yet.
            If fgInbox.Row > 0 Then
                frmOpenreceive = New frmOpenDirectEmail(fgInbox(fgInbox.Row, "direct_email_id").ToString, _
                                                        fgInbox(fgInbox.Row, "from").ToString, _
                                                        user, _
                                                        fgInbox(fgInbox.Row, "date").ToString, _
                                                        fgInbox(fgInbox.Row, "subject").ToString, _
                                                        fgInbox(fgInbox.Row, "message").ToString)

                globals.swglobals.CenterMdiWindow(frmOpenreceive)

                frmOpenreceive.Show()
            Else
                MsgBox("Select a message first.")
            End If
        ElseIf dtDirectEmail.SelectedIndex = 1 Then
            If fgOutbox.Row > 0 Then
                frmOpensend = New frmOpenDirectEmail(fgOutbox(fgOutbox.Row, "direct_email_id").ToString, _
                                                     user, _
                                                     fgOutbox(fgOutbox.Row, "to_email").ToString, _
                                                     fgOutbox(fgOutbox.Row, "date").ToString, _
                                                     fgOutbox(fgOutbox.Row, "subject").ToString, _
                                                     fgOutbox(fgOutbox.Row, "message").ToString)

                globals.swglobals.CenterMdiWindow(frmOpensend)

                frmOpensend.Show()
            Else
                MsgBox("Select a message first.")
            End If
        ElseIf dtDirectEmail.SelectedIndex = 2 Then
            If fgBin.Row > 0 Then
                ' The bin uses its "sender" column, which Populate fills with from_email for
                ' incoming rows and with user for outgoing ones. user is therefore always passed
                ' as the recipient here.
                frmOpendeleted = New frmOpenDirectEmail(fgBin(fgBin.Row, "direct_email_id").ToString, _
                                                        fgBin(fgBin.Row, "sender").ToString, _
                                                        user, _
                                                        fgBin(fgBin.Row, "date").ToString, _
                                                        fgBin(fgBin.Row, "subject").ToString, _
                                                        fgBin(fgBin.Row, "message").ToString)

                Call globals.swglobals.CenterMdiWindow(frmOpendeleted)
                frmOpendeleted.Show()
            Else
                MsgBox("Select a message first.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a blank compose form centred in the MDI parent; this form does nothing else with it.
    ''' </summary>
    Private Sub btNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNew.Click
        Dim frmNewMessage As SendDirectEmail
        frmNewMessage = New SendDirectEmail

        Call globals.swglobals.CenterMdiWindow(frmNewMessage)
        frmNewMessage.Show()
    End Sub

    ''' <summary>
    ''' Errors are shown and swallowed, so UpdateMail goes on to call Check() even when
    ''' authentication threw.
    ''' </summary>
    Private Sub AuthenticateUser()
        Try
            pc.AuthenticateUser(user, password)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The connector lives only for this call: credentials, connect, authenticate, then Check() is
    ''' polled until it returns Nothing or something throws, and Finally closes it. Each mail or
    ''' status result is acknowledged, so the next Check() moves on to the next item instead of
    ''' returning the same one.
    ''' </summary>
    Private Sub UpdateMail()

        Try
            ' get the setup information from the database of the SMTP, POP credentials for the direct mail account
            SetCredentials()
            ' construct a new Connector object to communicate with our phiMail server
            pc = New EMRDirect.phiMail.PhiMailConnector(server, port)
            ' to receive messages, you must first authenticate the messages
            ' were addressed to the same account on the phiMail server
            AuthenticateUser()
            ' we check to see if we have messages to process, receive them and then loop again in case 
            ' there were more messages than could be shipped in a single response
            Dim check_again As Boolean = True

            While check_again
                ' ask if there are any messages with the AuthenticateUser based Check() call
                cr = pc.Check()
                ' if we get no result back, we will assume there is a problem with the 
                ' phiMail server or the network conditions that are interfering with processing
                If (cr Is Nothing) Then
                    ' bail out
                    check_again = False
                Else
                    ' see if this was an actual received mail message or some other kind of status update
                    If cr.IsMail() Then
                        ' Each part of a received mail is fetched by index with Show(i), starting
                        ' at 0.
                        Dim i As Int32
                        ' process the received messages, up to the number we were told are available
                        For i = 0 To cr.NumAttachments
                            Dim data As String

                            Try
                                ' load each received message in sequence
                                Dim sd As PhiMailConnector.ShowResult = pc.Show(i)
                                ' this is the body of the email message
                                data = System.Text.Encoding.UTF8.GetString(sd.Data, 0, sd.Length)

                                ' check the mime type to see if these are text messages, or binary attachments
                                If (sd.MimeType.StartsWith("text/") And sd.Headers IsNot Nothing) Then
                                    ' Headers are read by position: 0 as From, 2 as Date and 3 as
                                    ' Subject. The label prefix is stripped and the rest is
                                    ' converted to Date; if that text cannot be parsed, the throw
                                    ' is caught for this part only.
                                    Dim dt As Date = Replace(sd.Headers(2), "Date: ", "")
                                    ' ToString("u") gives "yyyy-MM-dd HH:mm:ssZ", and Substring(0,
                                    ' 19) drops the trailing Z to leave "yyyy-MM-dd HH:mm:ss" for
                                    ' date_email.
                                    InsertEmail(Replace(sd.Headers(0), "From: ", ""), Replace(sd.Headers(3), "Subject: ", ""), dt.ToString("u").Substring(0, 19), data)
                                Else
                                    ' The folder is named after GetKey for direct_email_id minus
                                    ' one, and CheckAttachments later looks for a folder named
                                    ' after a row's direct_email_id; that match is how a row gets
                                    ' its paperclip. CheckDirectory creates the folder if it is
                                    ' missing, Path.GetFileName keeps only the file name part of
                                    ' the attachment name, and WriteAllBytes overwrites a file of
                                    ' the same name.
                                    File.WriteAllBytes(CheckDirectory(attachment_dir & "\\Attachments\\" & (GetKey("direct_email", "direct_email_id") - 1).ToString) & "\\" & Path.GetFileName(sd.Filename), sd.Data)
                                End If
                            Catch ex As Exception
                                ' problem reading one of the attachments
                                MsgBox(ex.ToString)
                            End Try
                        Next
                        ' acknowledge the messages we have received, so the server
                        ' doesn't give them to use on the next Check() call
                        pc.AcknowledgeMessage()
                    Else
                        ' the only reason why often don't have mail to check is 
                        ' because another process has already checked for mail
                        If (cr.Info IsNot Nothing) Then
                            ' status text are of the NotificationPending and NotificationProcessed types
                        End If

                        If (cr.StatusCode.Equals("failed")) Then
                            ' the Check() call failed for some reason.
                        End If
                        ' acknowledge this status code, so it doesn't show up in 
                        ' the next Check() call
                        pc.AcknowledgeStatus()
                    End If
                End If
            End While

        Catch ex As Exception
            ' something bad happened (e.g. the phimail server isn't answering)
            MsgBox(ex.ToString)
        Finally
            ' Errors from Close are ignored, and pc is reset so the next UpdateMail builds a fresh
            ' connector.
            If pc IsNot Nothing Then
                Try
                    pc.Close()
                Catch
                End Try
                pc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the mail account settings from MU_Setup. If several rows come back, the last one read
    ''' wins; if none come back, the fields keep their earlier values, which are Nothing and 0 on
    ''' the first call.
    ''' </summary>
    Private Sub SetCredentials()

        Dim sql As String = "SELECT direct_password, direct_user, direct_server, direct_port, direct_attachment_dir FROM MU_Setup "
        Dim dr As SqlDataReader = ExecuteReader(gDBConnection1, Data.CommandType.Text, sql)

        While dr.Read()
            password = sNullToEmpty(dr("direct_password"))
            user = sNullToEmpty(dr("direct_user"))
            server = sNullToEmpty(dr("direct_server"))
            port = intNullToEmpty(dr("direct_port"))
            attachment_dir = sNullToEmpty(dr("direct_attachment_dir"))
        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' All three grids are cleared and refilled by three queries: Active 'in' rows for the inbox,
    ''' Active 'out' rows for the outbox, and 'InActive' rows of either direction for the bin. Each
    ''' query uses its own pair of date pickers, and rows are added in reader order, newest first.
    ''' The paperclip pass runs last because it walks the rows just added.
    ''' </summary>
    Public Sub Populate()

        Dim _Row As Row

        fgInbox.Rows.Count = 1
        fgOutbox.Rows.Count = 1
        fgBin.Rows.Count = 1

        Dim sql As String = "SELECT * " & _
                            "FROM direct_email " & _
                            "WHERE in_out = 'in' AND status_email = 'Active' " & _
                                    "AND date_email BETWEEN '" & Me.dtpFromDateInbox.Value.ToString("u").Substring(0, 10) & "' AND ' " & Me.dtpToDateInbox.Value.ToString("u").Substring(0, 10) & "' " & _
                            "ORDER by date_email DESC "

        Dim dr As SqlDataReader = ExecuteReader(gDBConnection1, Data.CommandType.Text, sql)

        While dr.Read
            _Row = fgInbox.Rows.Add
            fgInbox(_Row.Index, "direct_email_id") = intNullToEmpty(dr("direct_email_id"))
            fgInbox(_Row.Index, "in_out") = sNullToEmpty(dr("in_out"))
            fgInbox(_Row.Index, "from") = sNullToEmpty(dr("from_email"))
            fgInbox(_Row.Index, "subject") = sNullToEmpty(dr("subject_email"))
            fgInbox(_Row.Index, "date") = dtNullToEmpty(dr("date_email"))
            fgInbox(_Row.Index, "message") = sNullToEmpty(dr("message_email"))
        End While
        dr.Close()

        sql = "SELECT * " & _
                "FROM direct_email " & _
                "WHERE in_out = 'out' AND status_email = 'Active' " & _
                "AND date_email BETWEEN '" & Me.dtpFromDateOutbox.Value.ToString("u").Substring(0, 10) & "' AND ' " & Me.dtpToDateOutbox.Value.ToString("u").Substring(0, 10) & "' " & _
                "ORDER by date_email DESC "

        dr = ExecuteReader(gDBConnection1, Data.CommandType.Text, sql)

        While dr.Read
            _Row = fgOutbox.Rows.Add
            fgOutbox(_Row.Index, "direct_email_id") = intNullToEmpty(dr("direct_email_id"))
            fgOutbox(_Row.Index, "in_out") = sNullToEmpty(dr("in_out"))
            fgOutbox(_Row.Index, "to_email") = sNullToEmpty(dr("to_email"))
            fgOutbox(_Row.Index, "subject") = sNullToEmpty(dr("subject_email"))
            fgOutbox(_Row.Index, "date") = dtNullToEmpty(dr("date_email"))
            fgOutbox(_Row.Index, "message") = sNullToEmpty(dr("message_email"))
        End While
        dr.Close()

        sql = "SELECT * " & _
                "FROM direct_email " & _
                "WHERE status_email = 'InActive'  AND date_email BETWEEN '" & Me.dtpBinFrom.Value.ToString("u").Substring(0, 10) & "' AND ' " & Me.dtpBinTo.Value.ToString("u").Substring(0, 10) & "' " & _
                "ORDER by date_email DESC "

        dr = ExecuteReader(gDBConnection1, Data.CommandType.Text, sql)

        While dr.Read
            _Row = fgBin.Rows.Add
            fgBin(_Row.Index, "direct_email_id") = intNullToEmpty(dr("direct_email_id"))
            fgBin(_Row.Index, "in_out") = sNullToEmpty(dr("in_out"))
            fgBin(_Row.Index, "subject") = sNullToEmpty(dr("subject_email"))
            fgBin(_Row.Index, "date") = dtNullToEmpty(dr("date_email"))
            fgBin(_Row.Index, "message") = sNullToEmpty(dr("message_email"))

            ' Incoming rows show their stored sender; outgoing rows show the configured account,
            ' because the sender of outgoing mail is not read from the table here.
            If sNullToEmpty(dr("in_out")) = "in" Then
                fgBin(_Row.Index, "sender") = sNullToEmpty(dr("from_email"))
            Else
                fgBin(_Row.Index, "sender") = user
            End If
        End While
        dr.Close()

        GetImagesForDisplay()
    End Sub

    ''' <summary>
    ''' Builds a literal INSERT for one received message: in_out 'in' and status 'Active', so it
    ''' appears in the inbox on the next Populate. The id comes from GetKey. Single quotes in the
    ''' text are doubled so that apostrophes stay inside the SQL string literals. dt is expected in
    ''' the "yyyy-MM-dd HH:mm:ss" form that UpdateMail produces.
    ''' </summary>
    Private Sub InsertEmail(ByVal from As String, ByVal subject As String, ByVal dt As String, ByVal message As String)

        Dim sql As String = "INSERT INTO direct_email (direct_email_id, in_out, from_email, subject_email, date_email, message_email, status_email) " & _
                            "VALUES (" & GetKey("direct_email", "direct_email_id").ToString & ", " & _
                                    "'in', " & _
                                    "'" & Replace(from, "'", "''") & "', " & _
                                    "'" & Replace(subject, "'", "''") & "', " & _
                                    "'" & Replace(dt, "'", "''") & "', " & _
                                    "'" & Replace(message, "'", "''") & "', " & _
                                    "'Active') "

        ExecuteNonQuery(gDBConnection1, Data.CommandType.Text, sql)

    End Sub

    Private Sub fgInbox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgInbox.DoubleClick
        btOpen.PerformClick()
    End Sub

    ''' <summary>
    ''' After confirmation the rows are only marked inactive, and Populate then moves them from
    ''' their tab into the bin.
    ''' </summary>
    Private Sub btRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRemove.Click
        If MessageBox.Show("Are you certain you wish to delete this message?", "Delete Messages", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
            MakeInactive()
            Me.Populate()
        End If
    End Sub

    ''' <summary>
    ''' Soft delete: status_email is set to 'InActive' rather than the row being removed. Ticked
    ''' rows in the "check" column take priority; if none is ticked, the highlighted row is used
    ''' instead. Only the inbox and outbox tabs are handled, and the button is disabled on the bin
    ''' tab.
    ''' </summary>
    Private Sub MakeInactive()
        Dim sql As String
        Dim _stringSQL As String
        Dim IsChecked As Boolean = False

        If dtDirectEmail.SelectedIndex = 0 Then
            For Each fgRow As Row In fgInbox.Rows
                If fgRow.Index > 0 Then
                    ' Each ticked row is updated on its own, and IsChecked records that at least
                    ' one was ticked so the fallback to the current row is skipped.
                    If fgRow("check") = True Then
                        _stringSQL = "UPDATE direct_email " & _
                                         "SET status_email = 'InActive' " & _
                                         "WHERE direct_email_id = " & fgInbox(fgRow.Index, "direct_email_id").ToString
                        ExecuteNonQuery(gDBConnection1, CommandType.Text, _stringSQL)
                        IsChecked = True
                    End If
                End If
            Next

            ' The fallback runs only when nothing is ticked and a data row is highlighted;
            ' otherwise nothing changes.
            If IsChecked = False AndAlso fgInbox.Row > 0 Then
                sql = "UPDATE direct_email " & _
                        "SET status_email = 'InActive' " & _
                        "WHERE direct_email_id = " & fgInbox(fgInbox.Row, "direct_email_id").ToString
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            End If
        ElseIf dtDirectEmail.SelectedIndex = 1 Then
            For Each fgRow As Row In fgOutbox.Rows
                If fgRow.Index > 0 Then
                    If fgRow("check") = True Then
                        _stringSQL = "UPDATE direct_email " & _
                                         "SET status_email = 'InActive' " & _
                                         "WHERE direct_email_id = " & fgOutbox(fgRow.Index, "direct_email_id").ToString
                        ExecuteNonQuery(gDBConnection1, CommandType.Text, _stringSQL)
                        IsChecked = True
                    End If
                End If
            Next
            If IsChecked = False AndAlso fgOutbox.Row > 0 Then
                sql = "UPDATE direct_email " & _
                    "SET status_email = 'InActive' " & _
                    "WHERE direct_email_id = " & fgOutbox(fgOutbox.Row, "direct_email_id").ToString
                ExecuteNonQuery(gDBConnection1, CommandType.Text, sql)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The path is returned unchanged so the call can sit inline inside a path expression.
    ''' Directory.CreateDirectory also creates any missing parent folders.
    ''' </summary>
    Private Function CheckDirectory(ByVal path As Object) As String
        If Not System.IO.Directory.Exists(path) Then
            System.IO.Directory.CreateDirectory(path)
        End If
        Return path
    End Function

    ''' <summary>
    ''' Always switches to the inbox tab, clears the grids, polls the server and reloads; the date
    ''' picker handlers rely on this and then reselect their own tab.
    ''' </summary>
    Private Sub btRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRefresh.Click

        dtDirectEmail.SelectedIndex = 0
        fgInbox.Rows.Count = 1
        fgOutbox.Rows.Count = 1

        UpdateMail()
        Populate()

    End Sub

    Private Sub fgOutbox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgOutbox.DoubleClick
        btOpen.PerformClick()
    End Sub

    ''' <summary>
    ''' The pickers' bInitializing and bStayFalse flags are set and each picker is checked, and then
    ''' the default range is widened. If these controls raise ValueChanged for the assignments
    ''' below, each one runs a handler that clicks Refresh, which polls the server and repopulates.
    ''' </summary>
    Private Sub DirectEmail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        dtpBinFrom.bInitializing = False
        dtpBinFrom.bStayFalse = False
        dtpBinFrom.Checked = True
        dtpBinTo.bInitializing = False
        dtpBinTo.bStayFalse = False
        dtpBinTo.Checked = True
        dtpFromDateInbox.bInitializing = False
        dtpFromDateInbox.bStayFalse = False
        dtpFromDateInbox.Checked = True
        dtpToDateInbox.bInitializing = False
        dtpToDateInbox.bStayFalse = False
        dtpToDateInbox.Checked = True
        dtpFromDateOutbox.bInitializing = False
        dtpFromDateOutbox.bStayFalse = False
        dtpFromDateOutbox.Checked = True
        dtpToDateOutbox.bInitializing = False
        dtpToDateOutbox.bStayFalse = False
        dtpToDateOutbox.Checked = True


        ' Every range starts one month before the picker's current value and ends one day after
        ' it, so today's messages pass the date-only BETWEEN.
        dtpBinFrom.Value = dtpBinFrom.Value.AddMonths(-1)
        dtpBinTo.Value = dtpBinTo.Value.AddDays(1)

        dtpFromDateInbox.Value = dtpFromDateInbox.Value.AddMonths(-1)
        dtpToDateInbox.Value = dtpToDateInbox.Value.AddDays(1)

        dtpFromDateOutbox.Value = dtpFromDateOutbox.Value.AddMonths(-1)
        dtpToDateOutbox.Value = dtpToDateOutbox.Value.AddDays(1)


        UpdateMail()
        Populate()

        ' Set last because the ValueChanged handlers may have switched to the outbox or the bin.
        dtDirectEmail.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Removing is disabled in the bin, where MakeInactive has nothing to do, and the grids are
    ''' rebuilt whenever the tab changes.
    ''' </summary>
    Private Sub dtDirectEmail_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtDirectEmail.SelectedIndexChanged

        If dtDirectEmail.SelectedIndex = 2 Then
            btRemove.Enabled = False
        Else
            btRemove.Enabled = True
        End If

        Populate()
    End Sub

    ''' <summary>
    ''' Each grid's paperclip column is widened to 43 and set to scale its image, and a paperclip is
    ''' placed on every data row whose id has an attachment folder. An exception inside a loop is
    ''' swallowed, so it stops the icons for the rest of that grid only.
    ''' </summary>
    Private Sub GetImagesForDisplay()

        Dim bmp As Image

        ' get our col
        _col = fgInbox.Cols("paperclip")
        ' make sure our column is big enough to contain the image
        _col.Width = 43
        ' name the column to something unique
        _col.Name = "paperclip"
        _col.ImageAlign = ImageAlignEnum.Scale
        _col.UserData = ""

        Try
            For Each _fgRow As Row In fgInbox.Rows
                If _fgRow.Index > 0 Then
                    ' The grid cell value is converted implicitly to Int32 for the call.
                    If Me.CheckAttachments(_fgRow("direct_email_id")) Then
                        bmp = My.Resources.paperclip
                        fgInbox.SetCellImage(_fgRow.Index, _col.Index, bmp)
                    End If
                End If
            Next
        Catch

        End Try

        ' get our col
        _col = fgOutbox.Cols("paperclip")
        ' make sure our column is big enough to contain the image
        _col.Width = 43
        ' name the column to something unique
        _col.Name = "paperclip"
        _col.ImageAlign = ImageAlignEnum.Scale
        _col.UserData = ""

        Try
            For Each _fgRow As Row In fgOutbox.Rows
                If _fgRow.Index > 0 Then
                    If Me.CheckAttachments(_fgRow("direct_email_id")) Then
                        bmp = My.Resources.paperclip
                        fgOutbox.SetCellImage(_fgRow.Index, _col.Index, bmp)
                    End If
                End If
            Next
        Catch

        End Try


        ' get our col
        _col = fgBin.Cols("paperclip")
        ' make sure our column is big enough to contain the image
        _col.Width = 43
        ' name the column to something unique
        _col.Name = "paperclip"
        _col.ImageAlign = ImageAlignEnum.Scale
        _col.UserData = ""

        Try
            For Each _fgRow As Row In fgBin.Rows
                If _fgRow.Index > 0 Then
                    If Me.CheckAttachments(_fgRow("direct_email_id")) Then
                        bmp = My.Resources.paperclip
                        fgBin.SetCellImage(_fgRow.Index, _col.Index, bmp)
                    End If
                End If
            Next
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Refresh always lands on the inbox, so each date handler selects its own tab again
    ''' afterwards.
    ''' </summary>
    Private Sub dtpFromDateInbox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDateInbox.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 0
    End Sub

    Private Sub dtpToDateInbox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDateInbox.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The outbox pickers return to tab 1 after refreshing.
    ''' </summary>
    Private Sub dtpToDateOutbox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpToDateOutbox.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 1
    End Sub

    Private Sub dtpFromDateOutbox_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFromDateOutbox.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' The bin pickers return to tab 2, which also disables the remove button.
    ''' </summary>
    Private Sub dtpBinTo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpBinTo.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 2
    End Sub

    Private Sub dtpBinFrom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpBinFrom.ValueChanged
        btRefresh.PerformClick()
        Me.dtDirectEmail.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Returns True only when the folder attachment_dir\Attachments\&lt;id&gt; exists; whether it
    ''' holds any files is not checked. UpdateMail creates these folders when it saves an
    ''' attachment.
    ''' </summary>
    Private Function CheckAttachments(ByVal _direct_email_id As Int32) As Boolean
        If My.Computer.FileSystem.DirectoryExists(attachment_dir & "\Attachments\" & _direct_email_id.ToString) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub fgInbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgInbox.Click
    End Sub

    Private Sub fgOutbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgOutbox.Click
    End Sub

    Private Sub fgBin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgBin.Click
    End Sub

    ''' <summary>
    ''' Double-clicking a bin row opens it just as the Open button does, using the bin branch of
    ''' btOpen_Click.
    ''' </summary>
    Private Sub fgBin_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgBin.DoubleClick
        btOpen.PerformClick()
    End Sub
End Class
