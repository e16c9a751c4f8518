' Stands in for SocketTools' SmtpClient component: an SMTP client, handed to MailKit's SmtpClient. Secure
' with smtpSecureImplicit connects over TLS, with smtpSecureExplicit it upgrades with STARTTLS; a user
' name makes it log in.
Imports MailKit.Security
Imports MimeKit

Namespace SocketTools

    ''' <summary>
    ''' Initialize must succeed before Connect, which picks SslOnConnect or StartTls from Secure and
    ''' Options (no TLS otherwise) and logs in only when UserName is not empty. SendMessage parses
    ''' the raw text with MimeKit and sends it over the session Connect opened, to the mailboxes
    ''' parsed from the recipient list.
    ''' </summary>
    Public Class SmtpClient

        Public Enum SmtpOptions
            smtpSecureExplicit = 1
            smtpSecureImplicit = 2
        End Enum

        Private _initialized As Boolean
        Private _smtp As MailKit.Net.Smtp.SmtpClient

        Public Property HostName As String = ""
        Public Property RemotePort As Integer = 25
        ''' <summary>Extended SMTP (EHLO); MailKit always greets with EHLO.</summary>
        Public Property Extended As Boolean
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property Secure As Boolean
        Public Property Options As SmtpOptions
        Public Property LastErrorString As String = ""

        Public Function Initialize(Optional ByVal licenseKey As String = "") As Boolean
            _initialized = Licensing.Initialize(licenseKey)
            Return _initialized
        End Function

        Public Function Connect() As Boolean
            If Not _initialized Then
                LastErrorString = Licensing.NotLicensed
                Return False
            End If
            Dim security As SecureSocketOptions = SecureSocketOptions.None
            If Secure Then
                security = If(Options = SmtpOptions.smtpSecureImplicit, SecureSocketOptions.SslOnConnect, SecureSocketOptions.StartTls)
            End If
            Try
                _smtp = New MailKit.Net.Smtp.SmtpClient()
                _smtp.Connect(HostName, RemotePort, security)
                If UserName <> "" Then _smtp.Authenticate(UserName, Password)
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Disconnect()
                Return False
            End Try
        End Function

        ''' <summary>Sends the message text from the sender to each address of the comma-separated list.</summary>
        Public Function SendMessage(ByVal sender As String, ByVal recipients As String, ByVal message As String) As Boolean
            Try
                Dim mime As MimeMessage
                Using stream As New System.IO.MemoryStream(MailMessage.RawText.GetBytes(message))
                    mime = MimeMessage.Load(stream)
                End Using
                _smtp.Send(mime, MailboxAddress.Parse(sender), InternetAddressList.Parse(recipients).Mailboxes)
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Return False
            End Try
        End Function

        Public Sub Disconnect()
            If _smtp IsNot Nothing Then
                If _smtp.IsConnected Then
                    Try
                        _smtp.Disconnect(True)
                    Catch
                    End Try
                End If
                _smtp.Dispose()
                _smtp = Nothing
            End If
        End Sub

    End Class

End Namespace
