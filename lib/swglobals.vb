Imports System.Data.SqlClient

Namespace Melralin.Solutions.globals

    ''' <summary>The program's globals, set by the start.</summary>
    Public Module swglobals

        Public gDBConnection1 As SqlConnection
        Public gDBConnection2 As SqlConnection
        Public gDBConnection4 As SqlConnection
        Public gnEmployeeId As Integer
        Public gSystemOfficeId As Integer
        Public gTimeOffset As Integer
        Public gNickNameRule As String = ""
        Public gApplicationExeDirectory As String = ""

    End Module

End Namespace
