' Stands in for SocketTools' PopClient component: a POP3 client (port 110, plain), handed to MailKit's
' Pop3Client. Messages are returned as their raw text.
Imports MailKit.Net.Pop3
Imports MailKit.Security

Namespace SocketTools

    ''' <summary>
    ''' Initialize must succeed before Connect, which opens a MailKit session on port 110 without
    ''' TLS, logs in, and disposes the session on failure. MessageCount, LastMessage and GetMessage
    ''' all read that open session. GetMessage turns the 1-based message number into MailKit's
    ''' 0-based index.
    ''' </summary>
    Public Class PopClient

        Private _initialized As Boolean
        Private _pop As Pop3Client

        Public Property HostName As String = ""
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property LastErrorString As String = ""

        Public Function Initialize(Optional ByVal licenseKey As String = "") As Boolean
            _initialized = Licensing.Initialize(licenseKey)
            Return _initialized
        End Function

        Public Sub Uninitialize()
            Disconnect()
            _initialized = False
        End Sub

        Public Function Connect() As Boolean
            If Not _initialized Then
                LastErrorString = Licensing.NotLicensed
                Return False
            End If
            Try
                _pop = New Pop3Client()
                _pop.Connect(HostName, 110, SecureSocketOptions.None)
                _pop.Authenticate(UserName, Password)
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Disconnect()
                Return False
            End Try
        End Function

        Public ReadOnly Property MessageCount As Integer
            Get
                Return _pop.Count
            End Get
        End Property

        ''' <summary>The number of the last message; POP3 numbers them 1 to the count.</summary>
        Public ReadOnly Property LastMessage As Integer
            Get
                Return _pop.Count
            End Get
        End Property

        ''' <summary>Fetches message number messageNumber (from 1) as raw text, one character a byte.</summary>
        Public Function GetMessage(ByVal messageNumber As Integer, ByRef message As String) As Boolean
            Try
                Using stream As IO.Stream = _pop.GetStream(messageNumber - 1)
                    Using reader As New IO.StreamReader(stream, MailMessage.RawText)
                        message = reader.ReadToEnd()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Return False
            End Try
        End Function

        Public Sub Disconnect()
            If _pop IsNot Nothing Then
                If _pop.IsConnected Then
                    Try
                        _pop.Disconnect(True)
                    Catch
                    End Try
                End If
                _pop.Dispose()
                _pop = Nothing
            End If
        End Sub

    End Class

End Namespace
