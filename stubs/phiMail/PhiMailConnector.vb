' Stands in for EMRDirect.phiMail.PhiMailConnector, the client of a phiMail Direct messaging server, which can't
' be had here, and for the server itself: one mailbox folder per Direct address under MailboxFolder (the start
' sets it; by default DirectMailboxes beside the program). Send puts a message folder into each recipient's
' mailbox; Check, Show and AcknowledgeMessage read and remove the oldest waiting one in the authenticated
' address's mailbox. A message folder holds headers.txt (From, To, Date, Subject), text.txt and attachments\.
' Only the members the screens call.
Imports System.IO

Namespace EMRDirect.phiMail

    Public Class PhiMailConnector

        ''' <summary>The folder that holds one mailbox folder per Direct address.</summary>
        Public Shared Property MailboxFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DirectMailboxes")

        Private address As String = ""
        Private ReadOnly recipients As New List(Of String)
        Private subject As String = ""
        Private text As String = ""
        Private ReadOnly attachments As New List(Of KeyValuePair(Of String, Byte()))
        Private current As String

        ''' <summary>The server and port are accepted as given: the mailboxes are folders on this machine.</summary>
        Public Sub New(ByVal server As String, ByVal port As Integer)
        End Sub

        ''' <summary>Picks the mailbox of this Direct address for sending and checking.</summary>
        Public Sub AuthenticateUser(ByVal user As String, ByVal password As String)
            address = If(user, "").Trim().ToLowerInvariant()
        End Sub

        Public Sub AddRecipient(ByVal recipient As String)
            recipients.Add(recipient.Trim().ToLowerInvariant())
        End Sub

        Public Sub SetSubject(ByVal subject As String)
            Me.subject = subject
        End Sub

        Public Sub AddText(ByVal text As String)
            Me.text &= text
        End Sub

        Public Sub AddRaw(ByVal data As Byte(), ByVal filename As String)
            attachments.Add(New KeyValuePair(Of String, Byte())(filename, data))
        End Sub

        ''' <summary>Accepted as given: these mailboxes send no delivery notices.</summary>
        Public Sub SetDeliveryNotification(ByVal notify As Boolean)
        End Sub

        ''' <summary>Forgets the message being composed.</summary>
        Public Sub Clear()
            recipients.Clear()
            subject = ""
            text = ""
            attachments.Clear()
        End Sub

        ''' <summary>Delivers the message to each recipient's mailbox; a recipient that is not an address fails.</summary>
        Public Function Send() As List(Of SendResult)
            Dim results As New List(Of SendResult)
            For Each recipient As String In recipients
                If recipient.IndexOf("@"c) <= 0 Then
                    results.Add(New SendResult(False, Nothing, "Not a Direct address: " & recipient))
                    Continue For
                End If
                Dim id As String = Guid.NewGuid().ToString("N")
                Dim folder As String = Path.Combine(MailboxFolder, recipient, Date.UtcNow.ToString("yyyyMMddHHmmssfffffff") & "-" & id)
                Directory.CreateDirectory(Path.Combine(folder, "attachments"))
                File.WriteAllLines(Path.Combine(folder, "headers.txt"), {"From: " & address, "To: " & String.Join(", ", recipients),
                                                                        "Date: " & Date.UtcNow.ToString("r"), "Subject: " & subject})
                File.WriteAllText(Path.Combine(folder, "text.txt"), text)
                For Each attachment In attachments
                    File.WriteAllBytes(Path.Combine(folder, "attachments", attachment.Key), attachment.Value)
                Next
                results.Add(New SendResult(True, id, Nothing))
            Next
            Return results
        End Function

        ''' <summary>The oldest message waiting in the mailbox, or Nothing when there is none.</summary>
        Public Function Check() As CheckResult
            current = Nothing
            Dim box As String = Path.Combine(MailboxFolder, address)
            If address = "" OrElse Not Directory.Exists(box) Then Return Nothing
            current = Directory.GetDirectories(box).OrderBy(Function(d) Path.GetFileName(d), StringComparer.Ordinal).FirstOrDefault()
            If current Is Nothing Then Return Nothing
            Return New CheckResult(AttachmentFiles().Length)
        End Function

        ''' <summary>Part 0 is the text with the headers; parts 1 to NumAttachments are the attachments.</summary>
        Public Function Show(ByVal part As Integer) As ShowResult
            If part = 0 Then
                Return New ShowResult("text/plain", Nothing, File.ReadAllBytes(Path.Combine(current, "text.txt")),
                                      New List(Of String)(File.ReadAllLines(Path.Combine(current, "headers.txt"))))
            End If
            Dim attachment As String = AttachmentFiles()(part - 1)
            Return New ShowResult("application/octet-stream", Path.GetFileName(attachment), File.ReadAllBytes(attachment), Nothing)
        End Function

        ''' <summary>Removes the message that Check returned from the mailbox.</summary>
        Public Sub AcknowledgeMessage()
            Directory.Delete(current, True)
            current = Nothing
        End Sub

        ''' <summary>Accepted as given: these mailboxes hold no status notices.</summary>
        Public Sub AcknowledgeStatus()
        End Sub

        ''' <summary>Ends the session: no mailbox is picked until the next AuthenticateUser.</summary>
        Public Sub Close()
            address = ""
            current = Nothing
        End Sub

        Private Function AttachmentFiles() As String()
            Return Directory.GetFiles(Path.Combine(current, "attachments")).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
        End Function

        ''' <summary>What Check found: always a message here, never a status notice.</summary>
        Public Class CheckResult
            Private ReadOnly attachmentCount As Integer

            Friend Sub New(ByVal numAttachments As Integer)
                attachmentCount = numAttachments
            End Sub

            Public Function IsMail() As Boolean
                Return True
            End Function

            Public ReadOnly Property NumAttachments As Integer
                Get
                    Return attachmentCount
                End Get
            End Property

            Public ReadOnly Property Info As String
                Get
                    Return Nothing
                End Get
            End Property

            Public ReadOnly Property StatusCode As String
                Get
                    Return Nothing
                End Get
            End Property
        End Class

        ''' <summary>One part of the checked message.</summary>
        Public Class ShowResult
            Public ReadOnly Property MimeType As String
            Public ReadOnly Property Filename As String
            Public ReadOnly Property Data As Byte()
            Public ReadOnly Property Headers As List(Of String)

            Friend Sub New(ByVal mimeType As String, ByVal filename As String, ByVal data As Byte(), ByVal headers As List(Of String))
                Me.MimeType = mimeType
                Me.Filename = filename
                Me.Data = data
                Me.Headers = headers
            End Sub

            Public ReadOnly Property Length As Integer
                Get
                    Return Data.Length
                End Get
            End Property
        End Class

        ''' <summary>The outcome of Send for one recipient.</summary>
        Public Class SendResult
            Public ReadOnly Property Succeeded As Boolean
            Public ReadOnly Property MessageId As String
            Public ReadOnly Property ErrorText As String

            Friend Sub New(ByVal succeeded As Boolean, ByVal messageId As String, ByVal errorText As String)
                Me.Succeeded = succeeded
                Me.MessageId = messageId
                Me.ErrorText = errorText
            End Sub
        End Class

    End Class

End Namespace
