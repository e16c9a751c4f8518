' Stands in for SocketTools' runtime licensing. No key is ever accepted: Initialize refuses every key, as
' a component does on a machine without a SocketTools licence, and the components then refuse to
' connect or compose. Only the test assembly (InternalsVisibleTo) can mark the licence as installed.
Namespace SocketTools

    Friend Module Licensing

        ''' <summary>Set by a test's own call alone; the program never sets it.</summary>
        Friend Installed As Boolean = False

        Friend Const NotLicensed As String = "This component is not licensed: the runtime license key is not valid"

        ''' <summary>What Initialize answers, whatever key it was given.</summary>
        Friend Function Initialize(ByVal licenseKey As String) As Boolean
            Return Installed
        End Function

    End Module

End Namespace
