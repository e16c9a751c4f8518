' Stands in for Microsoft SQL Server: a TDS server on 127.0.0.1 that keeps each database as a SQLite
' file and runs the T-SQL the program sends over SQLite.
' Usage: sqlserver PORT DATADIR [SCHEMA_SQL]  (with SCHEMA_SQL: a fresh database with that script run)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: sqlserver PORT DATADIR [SCHEMA_SQL]")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        Session.DataDir = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Session.DataDir)
        If args.Length > 2 Then
            For Each f In Directory.GetFiles(Session.DataDir, "*.sqlite*")
                File.Delete(f)
            Next
            Using s As New Session("chirowrite")
                Dim n = 0
                Dim text = If(File.Exists(args(2)), File.ReadAllText(args(2)), "")
                For Each batch In Regex.Split(text, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    n += 1
                    If batch.Trim() = "" Then Continue For
                    Try
                        s.Execute(batch, Nothing, New NoResults())
                    Catch ex As Exception
                        Console.Error.WriteLine($"{args(2)}: batch {n}: {ex.Message}")
                        Return 1
                    End Try
                Next
            End Using
        Else
            Using s As New Session("chirowrite")
                s.LoadFunctions()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"listening on 127.0.0.1:{port}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim connection As New TdsConnection(client)
            Dim t As New Threading.Thread(AddressOf connection.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
