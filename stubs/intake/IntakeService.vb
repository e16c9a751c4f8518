' Stands in for the intake web service that ChiroIntakePatients posts to, which can't be had here: a small HTTP
' server on loopback that answers the screen's POST (clientId, start_dt, end_dt) from candidate files in a
' folder, in the reply format the screen parses, with the fields encrypted by the program's own EncryptionAES.
'
' Usage: intake.exe PREFIX FOLDER [KEY]   e.g. intake.exe http://127.0.0.1:8731/ /tmp/candidates
' KEY is the program's EncryptionKey setting when it isn't the default.
' Each candidate is a FOLDER/*.json file: {"CandidateId": 12, "Name": "Ann Smith", "DateOfBirth": "1980-02-01",
' "Address": "1 Main St", "Phone": "555-0100", "CreateDate": "2026-12-01", "Data": { SubmitDataDTO }}.
Imports System.Net
Imports Newtonsoft.Json.Linq
Imports Melralin.Solutions.globals.swglobals

Public Module IntakeService

    Sub Main(ByVal args() As String)
        If args.Length > 2 Then gEncryptionKey = args(2)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(args(0))
        listener.Start()
        Console.WriteLine("listening on " & args(0))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim form As Specialized.NameValueCollection
            Using reader As New IO.StreamReader(context.Request.InputStream)
                form = Web.HttpUtility.ParseQueryString(reader.ReadToEnd())
            End Using
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(Reply(args(1), CDate(form("start_dt")), CDate(form("end_dt"))))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>The service writes its dates as en-US text, as the screen expects ("12:00:00 AM").</summary>
    Private ReadOnly EnUs As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")

    ''' <summary>The candidates created between the two dates, as the screen parses them.</summary>
    Public Function Reply(ByVal folder As String, ByVal fromDate As Date, ByVal toDate As Date) As String
        Dim candidates As New List(Of String)
        For Each file As String In IO.Directory.GetFiles(folder, "*.json")
            Dim c As JObject = JObject.Parse(IO.File.ReadAllText(file))
            Dim created As Date = CDate(c("CreateDate"))
            If created.Date >= fromDate.Date AndAlso created.Date <= toDate.Date Then
                Dim id As String = c("CandidateId").ToString
                candidates.Add(EncryptionAES(id, 1, 256) & "," & c("Name").ToString & "~" & CDate(c("DateOfBirth")).ToString(EnUs) & "~" &
                    EncryptionAES(c("Address").ToString, 1, 256) & "~" & id & "~" &
                    EncryptionAES(c("Data").ToString(Newtonsoft.Json.Formatting.None), 1, 256) & "~" & created.ToString(EnUs) & "~" & c("Phone").ToString)
            End If
        Next
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<string xmlns=""http://tempuri.org/"">Candidates: " & String.Join("`", candidates) & "</string>"
    End Function

End Module
