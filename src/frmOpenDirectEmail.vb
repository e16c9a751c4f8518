Imports melralin.solutions.globals
Imports melralin.solutions.globals.swglobals
Imports melralin.solutions.chirowrite.patient
Imports System.IO
Imports System.Data.SqlClient
Imports melralin.solutions.swdbhelper.dbHelper

''' <summary>
''' Form that shows one received Direct e-mail, lists the files stored for it under the configured
''' attachment folder, opens or prints them, and hands XML attachments to patient incorporation.
''' </summary>
Public Class frmOpenDirectEmail
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
    ''' <summary>
    ''' Numeric id of the message; it names the per-message attachment subfolder, as in
    ''' "&lt;attachment_dir&gt;\Attachments\&lt;id&gt;".
    ''' </summary>
    Private _direct_email_id As Integer
    Dim password, user, server As String
    ''' <summary>
    ''' Root folder read from MU_Setup by SetCredentials; every attachment path is built from it.
    ''' </summary>
    Dim attachment_dir As String
    Dim port As Integer
    ''' <summary>
    ''' Output buffer of BreakString; PrintPage clears it before each use and then draws its chunks.
    ''' </summary>
    Dim lines As New ArrayList
    Dim viewing As String = ""
    ''' <summary>
    ''' Path of the last generated viewingTmp.xml; kept across clicks so the next open and
    ''' FormClosing can delete it.
    ''' </summary>
    Dim viewingTmp As String = ""
    ''' <summary>
    ''' Set only when an attachment is opened; FormClosing uses it to find the stylesheet copies and
    ''' the temp file.
    ''' </summary>
    Dim attachmentFld As String = ""
    Public Sub New(ByVal direct_email_id As String, ByVal from_email As String, ByVal to_email As String, ByVal dt As String, ByVal subject As String, ByVal message As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Designer labels already hold captions such as "From: ", so the values are appended;
        ' Reply and Forward strip those captions again.
        lbDate.Text &= dt
        lbFrom.Text &= from_email
        lbTo.Text &= to_email
        lbSubject.Text &= subject
        txtMsg.Text &= message
        _direct_email_id += direct_email_id
        ' Leaves only header row 0, so data rows start at index 1 and the "Row > 0" checks mean a
        ' real attachment is selected.
        fgAttachement.Rows.Count = 1

        ' Order matters: attachment_dir must be loaded before ListAttachments and
        ' EnableIncorporateButton build paths from it.
        SetCredentials()
        ListAttachments()
        EnableIncorporateButton()
    End Sub

    Private Sub btReply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btReply.Click
        ' Reply passes the sender address and subject without their label captions, and an empty
        ' third argument.
        Dim sendEmailForm As New SendDirectEmail(Replace(lbFrom.Text, "From: ", ""), Replace(lbSubject.Text, "Subject: ", ""), "")
        swglobals.CenterMdiWindow(sendEmailForm)
        sendEmailForm.Show() 'Show is enough since we are MDI child
    End Sub

    Private Sub btForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btForward.Click
        ' Forward passes the subject, body and message id to the send form.
        Dim sendEmailForm As New SendDirectEmail(Replace(lbSubject.Text, "Subject: ", ""), txtMsg.Text, _direct_email_id)
        swglobals.CenterMdiWindow(sendEmailForm)
        sendEmailForm.Show() 'Show is enough since we are MDI child
    End Sub

    Private Sub ListAttachments()
        ' With no subfolder for this message the grid keeps only its header row, so nothing can be
        ' opened and "Files:" is not printed.
        If My.Computer.FileSystem.DirectoryExists(attachment_dir & "\Attachments\" & _direct_email_id.ToString) Then
            Dim outDir As New IO.DirectoryInfo(attachment_dir & "\Attachments\" & _direct_email_id.ToString)
            Dim crntFiles() As IO.FileInfo = outDir.GetFiles

            Dim f As IO.FileInfo
            Dim crntRow As C1.Win.C1FlexGrid.Row
            For Each f In crntFiles
                crntRow = fgAttachement.Rows.Add
                fgAttachement.Item(crntRow.Index, "attachment") = f.Name
            Next

        End If
    End Sub

    ''' <summary>
    ''' Reads direct_attachment_dir from MU_Setup; with several rows the last one read wins, a DB
    ''' null becomes an empty string, and with no rows attachment_dir keeps its earlier value.
    ''' </summary>
    Private Sub SetCredentials()
        Dim dr As SqlDataReader
        Dim msq1 As String = "SELECT direct_attachment_dir " _
                          & "FROM MU_Setup "
        dr = ExecuteReader(gDBConnection1, CommandType.Text, msq1)
        While dr.Read
            attachment_dir = sNullToEmpty(dr.Item("direct_attachment_dir"))
        End While
        dr.Close()

    End Sub

    Private Sub btnOpenAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenAttachment.Click
        If fgAttachement.Row > 0 Then
            attachmentFld = attachment_dir & "\Attachments\" & _direct_email_id.ToString
            viewing = attachment_dir & "\Attachments\" & _direct_email_id.ToString & "\" & fgAttachement.Item(fgAttachement.Row, "attachment")
            ' Removes the temp file from the previous open before a new one may be written.
            If My.Computer.FileSystem.FileExists(viewingTmp) Then
                My.Computer.FileSystem.DeleteFile(viewingTmp)
            End If
            Dim ext As String = IO.Path.GetExtension(viewing)
            If ext = ".xml" Then
                Dim viewingFile As String = ""
                Dim hdr As String = ""
                viewingFile = My.Computer.FileSystem.ReadAllText(viewing)
                Dim oSR As StreamReader
                oSR = New StreamReader(viewing)
                Dim x As String = oSR.ReadToEnd()
                oSR.Close()
                ' Classifies XML by searching for the root element name as text: a CCR root gives
                ' "CCR", a CDA root gives "CDA", anything else leaves hdr empty and the file opens
                ' unchanged.
                If x.IndexOf("ContinuityOfCareRecord") > 0 Then
                    hdr = "CCR"
                ElseIf x.IndexOf("ClinicalDocument") > 0 Then
                    hdr = "CDA"
                End If

                'This will be used if we have a stylesheet to display the file
                viewingFile = Replace(viewingFile, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>", "", 1, -1, CompareMethod.Text)
                ' The declaration is stripped in both its plain and UTF-8 forms,
                ' case-insensitively, so that a new declaration plus a stylesheet instruction can
                ' be placed in front.
                viewingFile = Replace(viewingFile, "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & "?>", "", 1, -1, CompareMethod.Text)

                If hdr = "CDA" Then
                    ' CDA documents go to the built-in viewer, which gets the folder and file
                    ' name; Exit Sub skips the shell open and the audit entry.
                    Dim v As New ViewCCDA(attachment_dir & "\Attachments\" & _direct_email_id.ToString, fgAttachement.Item(fgAttachement.Row, "attachment"))
                    swglobals.CenterMdiWindow(v)
                    v.Show() 'Show is enough since we are MDI child
                    Exit Sub
                ElseIf hdr = "CCD" Then
                    If Not My.Computer.FileSystem.FileExists(attachmentFld & "\CDA.xsl") Then
                        My.Computer.FileSystem.CopyFile(gApplicationExeDirectory & "templates\CDA.xsl", attachmentFld & "\CCD.xsl")
                    End If
                    viewingFile = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?><?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & "CDA.xsl" & Chr(34) & "?> " & viewingFile
                ElseIf hdr = "CCR" Then
                    If Not My.Computer.FileSystem.FileExists(attachmentFld & "\CCR.xsl") Then
                        ' The stylesheet is copied next to the document because the processing
                        ' instruction refers to it by a relative href.
                        My.Computer.FileSystem.CopyFile(gApplicationExeDirectory & "templates\CCR.xsl", attachmentFld & "\CCR.xsl")
                    End If
                    viewingFile = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?><?xml-stylesheet type=" & Chr(34) & "text/xsl" & Chr(34) & " href=" & Chr(34) & "CCR.xsl" & Chr(34) & "?> " & viewingFile
                End If

                viewingTmp = attachmentFld & "\viewingTmp.xml"
                ' The rewritten XML goes to a fixed temp file in the message folder, and that
                ' file, not the original, is what gets opened.
                My.Computer.FileSystem.WriteAllText(viewingTmp, viewingFile, True)
                viewing = viewingTmp
            End If

            Dim g As New Process()
            ' UseShellExecute makes Windows open the path with the application associated with its
            ' extension.
            Dim Info As New ProcessStartInfo(viewing)

            Info.UseShellExecute = True
            Info.WindowStyle = ProcessWindowStyle.Normal

            g.StartInfo = Info
            g.Start()

            Dim simple As Object = fgAttachement.Item(fgAttachement.Row, "attachment") + " - "
            Dim dt As DateTime = DateAndTime.Now
            Dim today As Date = dt.Date
            swglobals.AuditInsert(ZScreenId, gnCurrentPatientId, 0, 0, (simple + today.ToString("u").Substring(0, 19)), "", "patient", "View E-Mail Attachment", "A")
        End If

    End Sub

    ''' <summary>
    ''' Removes the stylesheet copies and the temp file made while the form was open, leaving only
    ''' the received attachments.
    ''' </summary>
    Private Sub frmOpenDirectEmail_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If My.Computer.FileSystem.FileExists(attachmentFld & "\CCD.xsl") Then
            My.Computer.FileSystem.DeleteFile(attachmentFld & "\CCD.xsl")
        End If
        If My.Computer.FileSystem.FileExists(attachmentFld & "\CCR.xsl") Then
            My.Computer.FileSystem.DeleteFile(attachmentFld & "\CCR.xsl")
        End If
        If My.Computer.FileSystem.FileExists(attachmentFld & "\CDA.xsl") Then
            My.Computer.FileSystem.DeleteFile(attachmentFld & "\CDA.xsl")
        End If
        If My.Computer.FileSystem.FileExists(viewingTmp) Then
            My.Computer.FileSystem.DeleteFile(viewingTmp)
        End If
    End Sub

    Private Sub btnOpenDirectEmail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SwLabel1.TextAlign = ContentAlignment.TopLeft
        lbSubject.TextAlign = ContentAlignment.TopLeft
    End Sub

    Private Sub btPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPrint.Click
        If MessageBox.Show("Do you wish to print this message?", _
        "Print Messages", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
            PrintDocument1.Print()
        End If
    End Sub

    ''' <summary>
    ''' Worked layout with pY=140 and iY=20: header lines at Y 140, 160, 180 and 200, "Files:" and
    ''' the first attachment at 240, one attachment per 20 units below, and with i attachments
    ''' message lines start at Y 260 + 20*i, so two attachments put the body at 300.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim myFont As New System.Drawing.Font("Times New Roman", 13)
        Dim headerFont As New System.Drawing.Font("Times New Roman", 20)

        Dim pX, pY, iX, iY, i As Integer
        iX = 170
        pY = 140
        iY = 20
        pX = 90
        i = 0

        e.Graphics.DrawString("Direct E-Mail", headerFont, Brushes.Black, pX, 90)

        e.Graphics.DrawString(lbDate.Text, myFont, Brushes.Black, iX, pY)
        e.Graphics.DrawString(lbFrom.Text, myFont, Brushes.Black, iX, pY + (iY * 1))
        e.Graphics.DrawString(lbTo.Text, myFont, Brushes.Black, iX, pY + (iY * 2))
        e.Graphics.DrawString(lbSubject.Text, myFont, Brushes.Black, iX, pY + (iY * 3))

        e.Graphics.DrawString("Time: ", myFont, Brushes.Black, pX, pY)
        e.Graphics.DrawString("From: ", myFont, Brushes.Black, pX, pY + (iY * 1))
        e.Graphics.DrawString("To: ", myFont, Brushes.Black, pX, pY + (iY * 2))
        e.Graphics.DrawString("Subject: ", myFont, Brushes.Black, pX, pY + (iY * 3))

        If fgAttachement.Rows.Count > 1 Then
            e.Graphics.DrawString("Files: ", myFont, Brushes.Black, pX, pY + (iY * 5))

        End If
        For Each r As C1.Win.C1FlexGrid.Row In fgAttachement.Rows
            If r.Index > 0 Then
                e.Graphics.DrawString(fgAttachement.Item(r.Index, "attachment"), myFont, Brushes.Black, iX, pY + (iY * 5) + (iY * i))
                i = i + 1

            End If
        Next

        Dim lineIndex As Integer = 0
        Dim message As String = txtMsg.Text

        ' asplit is not used by the drawing below; the body is printed from the chunks made by
        ' BreakString.
        Dim asplit() As String = message.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, System.StringSplitOptions.RemoveEmptyEntries)
        lines.Clear()
        ' The body is cut into fixed 85-character chunks regardless of words or line breaks; a
        ' 200-character body gives chunks of 85, 85 and 30.
        BreakString(txtMsg.Text, 85)
        Dim str2, str3 As String
        For Each str2 In lines
            str3 = str2
            Dim sb As New System.Text.StringBuilder(str3)

            If sb.Chars(0) = " " Then
                sb.Chars(0) = ""
            End If

            e.Graphics.DrawString(sb.ToString, myFont, Brushes.Black, pX, pY + 120 + (iY * i) + (iY * lineIndex))
            lineIndex = lineIndex + 1
        Next

    End Sub

    ''' <summary>
    ''' Appends to the shared lines field rather than returning a list, so callers must clear it
    ''' first; an empty string adds nothing because the loop never runs.
    ''' </summary>
    Private Sub BreakString(ByVal str As String, ByVal maxLength As Integer)
        For i As Integer = 0 To str.Length - 1 Step maxLength
            lines.Add(str.Substring(i, Math.Min(maxLength, str.Length - i)))
        Next
    End Sub

    Private Sub btnIncorporate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIncorporate.Click
        Dim patientSearchForm As New PatientSearch(1)
        patientSearchForm.ShowDetailsButton()
        melralin.solutions.globals.swglobals.CenterMdiWindow(patientSearchForm)
        ' The search form's PatientSelected event is routed to PatientSearched, which finishes the
        ' incorporation.
        AddHandler patientSearchForm.PatientSelected, AddressOf PatientSearched
        patientSearchForm.Show()
    End Sub

    Private Sub fgAttachement_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgAttachement.DoubleClick
        ' A double-click acts like the Open button, so the same Row > 0 guard applies.
        btnOpenAttachment.PerformClick()
    End Sub

    Private Sub fgAttachement_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgAttachement.RowColChange
        EnableIncorporateButton()
    End Sub

    Private Sub EnableIncorporateButton()
        Dim extension As String
        ' With no data row selected the button keeps whatever state it already had.
        If fgAttachement.Row > 0 Then
            extension = IO.Path.GetExtension(attachment_dir & "\Attachments\" & _direct_email_id.ToString & "\" & fgAttachement.Item(fgAttachement.Row, "attachment"))
            If extension = ".xml" Or extension = "hl7" Then
                btnIncorporate.Enabled = True
            Else
                btnIncorporate.Enabled = False
            End If
        End If
    End Sub
    Public Function PatientSelected(ByVal PatientId As Integer, ByVal PatientName As String, ByVal PatientFromMenu As Boolean, ByVal VisitId As Integer) As Object
        ' Nothing needed.
    End Function

    ''' <summary>
    ''' A PatientId of 0 is treated as no patient chosen and does nothing; otherwise the grid row
    ''' selected at that moment is read in full and passed with the patient id to IncorporateCDA.
    ''' </summary>
    Private Sub PatientSearched(ByVal PatientId As Integer, ByVal PatientName As String, ByVal PatientFromMenu As Boolean, ByVal VisitId As Integer)
        If PatientId <> 0 Then
            viewing = attachment_dir & "\Attachments\" & _direct_email_id.ToString & "\" & fgAttachement.Item(fgAttachement.Row, "attachment")
            Dim viewingFile As String
            viewingFile = My.Computer.FileSystem.ReadAllText(viewing)
            Dim Incorporate As New IncorporateCDA(viewingFile, PatientId, attachment_dir & "\Attachments\" & _direct_email_id.ToString & "", fgAttachement.Item(fgAttachement.Row, "attachment"))
            swglobals.CenterMdiWindow(Incorporate)
            Incorporate.Show() 'Show is enough since we are MDI child

        End If
    End Sub

End Class
