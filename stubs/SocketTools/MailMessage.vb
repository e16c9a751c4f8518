' Stands in for SocketTools' MailMessage component: parses and composes MIME messages, handed to MimeKit.
' Part 0 is the message itself; parts 1 to PartCount - 1 are its body parts in order (the leaves of the
' MIME tree), which hold the text and the attachments.
Imports MimeKit

Namespace SocketTools

    Public Class MailMessage

        ''' <summary>Messages travel as text, one character a byte, so a parse gives back the bytes sent.</summary>
        Friend Shared ReadOnly RawText As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

        Public Enum MimeCharacterSet
            charsetDefault = 0
        End Enum

        Public Enum MimeEncoding
            encodingDefault = 0
        End Enum

        Private _initialized As Boolean
        Private _message As New MimeMessage()
        Private _parts As New List(Of MimeEntity)
        Private _part As Integer

        Public Property LastErrorString As String = ""

        Public Function Initialize(Optional ByVal licenseKey As String = "") As Boolean
            _initialized = Licensing.Initialize(licenseKey)
            Return _initialized
        End Function

        ''' <summary>The whole message as text; setting it parses a message.</summary>
        Public Property Message As String
            Get
                Using stream As New System.IO.MemoryStream()
                    _message.WriteTo(stream)
                    Return RawText.GetString(stream.ToArray())
                End Using
            End Get
            Set(ByVal value As String)
                Using stream As New System.IO.MemoryStream(RawText.GetBytes(value))
                    _message = MimeMessage.Load(stream)
                End Using
                _part = 0
                FindParts()
            End Set
        End Property

        Private Sub FindParts()
            _parts.Clear()
            _parts.AddRange(_message.BodyParts)
        End Sub

        Public ReadOnly Property PartCount As Integer
            Get
                Return _parts.Count + 1
            End Get
        End Property

        ''' <summary>The current part, which Attachment and Text read.</summary>
        Public Property Part As Integer
            Get
                Return _part
            End Get
            Set(ByVal value As Integer)
                _part = value
            End Set
        End Property

        Private ReadOnly Property CurrentPart As MimeEntity
            Get
                If _part < 1 OrElse _part > _parts.Count Then Return Nothing
                Return _parts(_part - 1)
            End Get
        End Property

        ''' <summary>The file name the current part carries (Content-Disposition filename or Content-Type name), else "".</summary>
        Public ReadOnly Property Attachment As String
            Get
                Dim mimePart As MimePart = TryCast(CurrentPart, MimePart)
                If mimePart Is Nothing OrElse mimePart.FileName Is Nothing Then Return ""
                Return mimePart.FileName
            End Get
        End Property

        ''' <summary>The decoded text of the current part when it is text and not an attachment, else "".</summary>
        Public ReadOnly Property Text As String
            Get
                Dim textPart As TextPart = TryCast(CurrentPart, TextPart)
                If textPart Is Nothing OrElse textPart.FileName IsNot Nothing Then Return ""
                Return textPart.Text
            End Get
        End Property

        ''' <summary>The Date header as it stands in the message, else "".</summary>
        Public ReadOnly Property [Date] As String
            Get
                Return HeaderValue(HeaderId.Date)
            End Get
        End Property

        Public ReadOnly Property From As String
            Get
                Return HeaderValue(HeaderId.From)
            End Get
        End Property

        Public ReadOnly Property Subject As String
            Get
                Return HeaderValue(HeaderId.Subject)
            End Get
        End Property

        Private Function HeaderValue(ByVal id As HeaderId) As String
            Dim value As String = _message.Headers(id)
            If value Is Nothing Then Return ""
            Return value.Trim()
        End Function

        ''' <summary>Writes the decoded content of part number partIndex to fileName.</summary>
        Public Function ExtractFile(ByVal partIndex As Integer, ByVal fileName As String) As Boolean
            Try
                Dim mimePart As MimePart = DirectCast(_parts(partIndex - 1), MimePart)
                Using stream As System.IO.FileStream = System.IO.File.Create(fileName)
                    mimePart.Content.DecodeTo(stream)
                End Using
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Starts a new message: addresses are comma-separated lists; an empty one is left out.</summary>
        Public Function ComposeMessage(ByVal from As String, ByVal [to] As String, ByVal cc As String, ByVal bcc As String,
                                       ByVal subject As String, ByVal messageText As String, ByVal htmlText As String,
                                       ByVal characterSet As MimeCharacterSet, ByVal encoding As MimeEncoding) As Boolean
            If Not _initialized Then
                LastErrorString = Licensing.NotLicensed
                Return False
            End If
            Try
                Dim message As New MimeMessage()
                message.From.AddRange(InternetAddressList.Parse(from))
                message.To.AddRange(InternetAddressList.Parse([to]))
                If cc <> "" Then message.Cc.AddRange(InternetAddressList.Parse(cc))
                If bcc <> "" Then message.Bcc.AddRange(InternetAddressList.Parse(bcc))
                message.Subject = subject
                Dim body As New BodyBuilder() With {.TextBody = messageText}
                If htmlText <> "" Then body.HtmlBody = htmlText
                message.Body = body.ToMessageBody()
                _message = message
                _part = 0
                FindParts()
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Adds the file as an attachment, making the body multipart/mixed if it is not yet.</summary>
        Public Function AttachFile(ByVal fileName As String) As Boolean
            Try
                Dim attachment As New MimePart(MimeTypes.GetMimeType(fileName)) With {
                    .Content = New MimeContent(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(fileName))),
                    .ContentDisposition = New ContentDisposition(ContentDisposition.Attachment),
                    .ContentTransferEncoding = ContentEncoding.Base64,
                    .FileName = System.IO.Path.GetFileName(fileName)}
                Dim mixed As Multipart = TryCast(_message.Body, Multipart)
                If mixed Is Nothing OrElse mixed.ContentType.MediaSubtype <> "mixed" Then
                    mixed = New Multipart("mixed")
                    If _message.Body IsNot Nothing Then mixed.Add(_message.Body)
                    _message.Body = mixed
                End If
                mixed.Add(attachment)
                FindParts()
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Return False
            End Try
        End Function

    End Class

End Namespace
