' Stands in for SocketTools' FtpClient component: an FTP/FTPS client, handed to FluentFTP. Secure with
' ftpSecureImplicit connects over TLS, with ftpSecureExplicit it upgrades with AUTH TLS; Passive chooses
' passive or active data connections; Timeout is in seconds.
Imports Fluent = FluentFTP

Namespace SocketTools

    ''' <summary>
    ''' Initialize must succeed before Connect, which builds a new FluentFTP client on each call and
    ''' disposes it again on failure. PutFile and PutData both go through Put, which needs a live
    ''' connection and returns False with LastErrorString set when the upload status is not Success
    ''' or an exception is thrown. Disconnect disposes the client and drops it, so the next Connect
    ''' starts afresh.
    ''' </summary>
    Public Class FtpClient

        Public Enum FtpFileType
            filetypeBinary = 1
        End Enum

        Public Enum FtpOptions
            ftpSecureExplicit = 1
            ftpSecureImplicit = 2
        End Enum

        Private _initialized As Boolean
        Private _ftp As Fluent.FtpClient

        Public Property HostName As String = ""
        Public Property RemotePort As Integer = 21
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property Passive As Boolean
        Public Property FileType As FtpFileType = FtpFileType.filetypeBinary
        Public Property Timeout As Integer = 20
        Public Property Secure As Boolean
        Public Property Options As FtpOptions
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
            Try
                _ftp = New Fluent.FtpClient(HostName, UserName, Password, RemotePort)
                _ftp.Config.ConnectTimeout = Timeout * 1000
                _ftp.Config.ReadTimeout = Timeout * 1000
                _ftp.Config.DataConnectionType = If(Passive, Fluent.FtpDataConnectionType.PASV, Fluent.FtpDataConnectionType.PORT)
                _ftp.Config.UploadDataType = Fluent.FtpDataType.Binary
                If Secure Then
                    _ftp.Config.EncryptionMode = If(Options = FtpOptions.ftpSecureImplicit, Fluent.FtpEncryptionMode.Implicit, Fluent.FtpEncryptionMode.Explicit)
                End If
                _ftp.Connect()
                Return True
            Catch ex As Exception
                LastErrorString = ex.Message
                Disconnect()
                Return False
            End Try
        End Function

        ''' <summary>Uploads the local file under the remote name.</summary>
        Public Function PutFile(ByVal localFile As String, ByVal remoteFile As String) As Boolean
            Return Put(Function() _ftp.UploadFile(localFile, remoteFile, Fluent.FtpRemoteExists.Overwrite))
        End Function

        ''' <summary>Uploads the first length bytes of buffer under the remote name.</summary>
        Public Function PutData(ByVal remoteFile As String, ByVal buffer As Byte(), ByVal length As Integer) As Boolean
            Return Put(Function() _ftp.UploadStream(New IO.MemoryStream(buffer, 0, length), remoteFile, Fluent.FtpRemoteExists.Overwrite))
        End Function

        Private Function Put(ByVal upload As Func(Of Fluent.FtpStatus)) As Boolean
            If _ftp Is Nothing OrElse Not _ftp.IsConnected Then
                LastErrorString = If(_initialized, "Not connected to a server", Licensing.NotLicensed)
                Return False
            End If
            Try
                If upload() = Fluent.FtpStatus.Success Then Return True
                LastErrorString = "The file was not uploaded"
                Return False
            Catch ex As Exception
                LastErrorString = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
                Return False
            End Try
        End Function

        Public Sub Disconnect()
            If _ftp IsNot Nothing Then
                If _ftp.IsConnected Then
                    Try
                        _ftp.Disconnect()
                    Catch
                    End Try
                End If
                _ftp.Dispose()
                _ftp = Nothing
            End If
        End Sub

    End Class

End Namespace
