' Stands in for the maker's database helper (Melralin.Solutions.swdbhelper.dbHelper): runs a command on
' one of the program's open connections.
Imports System.Data.SqlClient

Namespace Melralin.Solutions.swdbhelper

    Public Class dbHelper

        Private Shared Function CreateCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType,
                                              ByVal commandText As String, ByVal commandParameters As SqlParameter()) As SqlCommand
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = commandType
            If commandParameters IsNot Nothing Then
                command.Parameters.AddRange(commandParameters)
            End If
            Return command
        End Function

        ''' <summary>Runs the command and returns its reader; the connection stays open when the reader closes.</summary>
        Public Shared Function ExecuteReader(ByVal connection As SqlConnection, ByVal commandType As CommandType,
                                             ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As SqlDataReader
            Return CreateCommand(connection, commandType, commandText, commandParameters).ExecuteReader()
        End Function

        ''' <summary>Runs the command and returns the number of rows it changed.</summary>
        Public Shared Function ExecuteNonQuery(ByVal connection As SqlConnection, ByVal commandType As CommandType,
                                               ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As Integer
            Using command As SqlCommand = CreateCommand(connection, commandType, commandText, commandParameters)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Runs the command and returns its result sets as the tables of a new DataSet.</summary>
        Public Shared Function ExecuteDataset(ByVal connection As SqlConnection, ByVal commandType As CommandType,
                                              ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As DataSet
            Dim result As New DataSet()
            Using command As SqlCommand = CreateCommand(connection, commandType, commandText, commandParameters)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
            Return result
        End Function

    End Class

End Namespace
