' Stands in for SocketTools' DnsClient component. The program only initialises it (no lookup is made),
' so it holds the licence check and nothing else.
Namespace SocketTools

    Public Class DnsClient

        Public Function Initialize(Optional ByVal licenseKey As String = "") As Boolean
            Return Licensing.Initialize(licenseKey)
        End Function

    End Class

End Namespace
