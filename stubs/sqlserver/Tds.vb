' Part of the stand-in for Microsoft SQL Server: the TDS 7.4 protocol as System.Data.SqlClient speaks
' it (PRELOGIN without encryption, LOGIN7, SQL batches, RPC sp_executesql, attention).
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Reads TDS messages from one TCP client, answers each one by its packet type, and splits every
''' reply into packets of a fixed 4096-byte size. TdsConnection.Run loops over ReadMessage, which
''' joins packets until one has the end-of-message bit set, and hands batches and RPCs to the
''' Session that Login creates. Replies are built in a TokenWriter and sent through Send.
''' TokenWriter's Rows and Done also make it the IResults sink that Session.Execute writes result
''' sets into, while NoResults is a sink that ignores every call.
''' </summary>
Public Class ResultColumn
    Public Name As String
    Public Type As SqlType
    Public Sub New(name As String, type As SqlType)
        Me.Name = name
        Me.Type = type
    End Sub
End Class

''' <summary>Where a batch's results go: one client's TDS stream, or nowhere (the schema at start).</summary>
Public Interface IResults
    Sub Rows(columns As List(Of ResultColumn), rows As List(Of Object()))
    Sub Done(count As Long, hasCount As Boolean, Optional isSelect As Boolean = False)
End Interface

Public Class NoResults
    Implements IResults
    Public Sub Rows(columns As List(Of ResultColumn), rows As List(Of Object())) Implements IResults.Rows
    End Sub
    Public Sub Done(count As Long, hasCount As Boolean, Optional isSelect As Boolean = False) Implements IResults.Done
    End Sub
End Class

''' <summary>Builds a TDS token stream.</summary>
Public Class TokenWriter
    Implements IResults
    Public ReadOnly Buffer As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(Buffer, Encoding.Unicode)
    Public InProc As Boolean
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub Rows(columns As List(Of ResultColumn), rows As List(Of Object())) Implements IResults.Rows
        ' Strings and binaries longer than a plain column holds go out as (max) columns.
        Dim longCol(columns.Count - 1) As Boolean
        For i = 0 To columns.Count - 1
            Dim t = columns(i).Type
            If t.IsString OrElse t.IsBinary Then
                Dim limit = If(t.IsBinary, 8000, 4000)
                longCol(i) = t.Length < 0 OrElse t.Length > limit OrElse rows.Any(Function(r) TypeOf r(i) Is String AndAlso CStr(r(i)).Length > limit OrElse TypeOf r(i) Is Byte() AndAlso CType(r(i), Byte()).Length > limit)
            End If
        Next
        w.Write(CByte(&H81))
        w.Write(CUShort(columns.Count))
        For i = 0 To columns.Count - 1
            Dim t = columns(i).Type
            w.Write(0UI)
            w.Write(CUShort(&H9)) ' nullable, updateable unknown
            If t.IsInteger AndAlso t.Name <> "bit" Then
                w.Write(CByte(&H26)) : w.Write(CByte(IntSize(t)))
            ElseIf t.Name = "bit" Then
                w.Write(CByte(&H68)) : w.Write(CByte(1))
            ElseIf t.IsExact Then
                w.Write(CByte(&H6A)) : w.Write(CByte(17)) : w.Write(CByte(Math.Max(1, t.Precision))) : w.Write(CByte(t.Scale))
            ElseIf t.Name = "float" Then
                w.Write(CByte(&H6D)) : w.Write(CByte(8))
            ElseIf t.Name = "real" Then
                w.Write(CByte(&H6D)) : w.Write(CByte(4))
            ElseIf t.IsDate Then
                w.Write(CByte(&H6F)) : w.Write(CByte(8))
            ElseIf t.IsBinary Then
                w.Write(CByte(&HA5)) : w.Write(CUShort(If(longCol(i), &HFFFF, Math.Max(1, t.Length))))
            ElseIf t.IsString Then
                w.Write(CByte(&HE7)) : w.Write(CUShort(If(longCol(i), &HFFFF, Math.Max(1, If(t.Length > 0, t.Length, 4000)) * 2))) : w.Write(Collation)
            Else
                w.Write(CByte(&H26)) : w.Write(CByte(4))
            End If
            BVarChar(If(columns(i).Name, ""))
        Next
        For Each r In rows
            w.Write(CByte(&HD1))
            For i = 0 To columns.Count - 1
                WriteValue(columns(i).Type, r(i), longCol(i))
            Next
        Next
    End Sub

    Private Shared Function IntSize(t As SqlType) As Integer
        Select Case t.Name
            Case "bigint" : Return 8
            Case "smallint" : Return 2
            Case "tinyint" : Return 1
            Case Else : Return 4
        End Select
    End Function

    Private Sub WriteValue(t As SqlType, v As Object, isLong As Boolean)
        Dim isNull = Conv.IsNull(v)
        If t.IsInteger AndAlso t.Name <> "bit" Then
            Dim n = IntSize(t)
            If isNull Then w.Write(CByte(0)) : Return
            Dim l = CLng(ConvertValue(v, SqlType.Float, SqlType.BigInt))
            w.Write(CByte(n))
            Select Case n
                Case 8 : w.Write(l)
                Case 4 : w.Write(CInt(l))
                Case 2 : w.Write(CShort(l))
                Case Else : w.Write(CByte(l))
            End Select
        ElseIf t.Name = "bit" Then
            If isNull Then w.Write(CByte(0)) : Return
            w.Write(CByte(1)) : w.Write(CByte(If(ToDouble(v) <> 0, 1, 0)))
        ElseIf t.IsExact Then
            If isNull Then w.Write(CByte(0)) : Return
            Dim d = Math.Round(CDec(ToDouble(v)), t.Scale, MidpointRounding.AwayFromZero)
            Dim scaled = System.Numerics.BigInteger.Parse(Math.Abs(d).ToString("F" & t.Scale, Inv).Replace(".", ""))
            w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1)))
            Dim bytes = scaled.ToByteArray()
            Dim mag(15) As Byte
            Array.Copy(bytes, mag, Math.Min(16, bytes.Length))
            w.Write(mag)
        ElseIf t.Name = "float" OrElse t.Name = "real" Then
            If isNull Then w.Write(CByte(0)) : Return
            If t.Name = "real" Then
                w.Write(CByte(4)) : w.Write(CSng(ToDouble(v)))
            Else
                w.Write(CByte(8)) : w.Write(ToDouble(v))
            End If
        ElseIf t.IsDate Then
            If isNull Then w.Write(CByte(0)) : Return
            Dim d = ToDate(v)
            Dim days = CInt(Math.Floor((d.Date - New Date(1900, 1, 1)).TotalDays))
            Dim ticks = CUInt(Math.Min(25919999, Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            w.Write(CByte(8)) : w.Write(days) : w.Write(ticks)
        ElseIf t.IsBinary OrElse t.IsString Then
            Dim bytes As Byte() = Nothing
            If Not isNull Then
                If t.IsBinary Then
                    bytes = If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.Latin1.GetBytes(CStr(v)))
                Else
                    Dim s = If(TypeOf v Is Byte(), Encoding.Latin1.GetString(CType(v, Byte())), ToText(v, SqlType.Float, -1))
                    If (t.Name = "char" OrElse t.Name = "nchar") AndAlso t.Length > 0 Then s = s.PadRight(t.Length)
                    bytes = Encoding.Unicode.GetBytes(s)
                End If
            End If
            If isLong Then
                If isNull Then w.Write(ULong.MaxValue) : Return
                w.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then w.Write(CUInt(bytes.Length)) : w.Write(bytes)
                w.Write(0UI)
            Else
                If isNull Then w.Write(CUShort(&HFFFF)) : Return
                w.Write(CUShort(bytes.Length)) : w.Write(bytes)
            End If
        Else
            w.Write(CByte(0))
        End If
    End Sub

    Public Sub Done(count As Long, hasCount As Boolean, Optional isSelect As Boolean = False) Implements IResults.Done
        DoneToken(If(InProc, &HFF, &HFD), CUShort(If(hasCount, &H10, 0) Or 1), count, If(isSelect, &HC1, &HC3))
    End Sub

    Public Sub DoneToken(token As Integer, status As UShort, count As Long, Optional command As Integer = &HC1)
        w.Write(CByte(token)) : w.Write(status) : w.Write(CUShort(command)) : w.Write(count)
    End Sub

    Public Sub [Error](number As Integer, message As String)
        Dim body As New MemoryStream()
        Dim b As New BinaryWriter(body, Encoding.Unicode)
        b.Write(number) : b.Write(CByte(1)) : b.Write(CByte(16))
        b.Write(CUShort(message.Length)) : b.Write(Encoding.Unicode.GetBytes(message))
        b.Write(CByte(0)) : b.Write(CByte(0)) : b.Write(1I)
        w.Write(CByte(&HAA)) : w.Write(CUShort(body.Length)) : w.Write(body.ToArray())
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * newValue.Length + 2 * oldValue.Length))
        w.Write(CByte(type)) : BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Public Sub CollationChange()
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(CByte(7)) : w.Write(CByte(5)) : w.Write(Collation) : w.Write(CByte(0))
    End Sub

    Public Sub LoginAck()
        Dim name = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(1 + 4 + 1 + 2 * name.Length + 4))
        w.Write(CByte(1)) : w.Write({CByte(&H74), CByte(0), CByte(0), CByte(4)})
        BVarChar(name) : w.Write({CByte(11), CByte(0), CByte(0), CByte(0)})
    End Sub

    Public Sub ReturnStatus(value As Integer)
        w.Write(CByte(&H79)) : w.Write(value)
    End Sub

    Private Sub BVarChar(s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Function ToArray() As Byte()
        w.Flush()
        Return Buffer.ToArray()
    End Function
End Class

''' <summary>One client connection: its socket, its session, its messages.</summary>
Public Class TdsConnection
    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private session As Session
    Private packetSize As Integer = 4096

    Public Sub New(client As TcpClient)
        Me.client = client
        client.NoDelay = True
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Integer
                Dim message = ReadMessage(type)
                If message Is Nothing Then Exit Do
                Select Case type
                    Case 18 : SendPreloginResponse()
                    Case 16 : Login(message)
                    Case 1 : SqlBatch(message)
                    Case 3 : Rpc(message)
                    Case 6
                        Dim t As New TokenWriter()
                        t.DoneToken(&HFD, &H20, 0)
                        Send(t.ToArray())
                    ' A transaction manager request is answered with a bare DONE and its content
                    ' is never read, so it neither begins nor ends a transaction, unlike SQL
                    ' Server.
                    Case 14
                        Dim t As New TokenWriter()
                        t.DoneToken(&HFD, 0, 0)
                        Send(t.ToArray())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Finally
            If session IsNot Nothing Then session.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r = stream.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    Private Function ReadMessage(ByRef type As Integer) As Byte()
        Dim data As New MemoryStream()
        Do
            Dim header = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim body = ReadExact(length - 8)
            If body Is Nothing Then Return Nothing
            data.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        Return data.ToArray()
    End Function

    Private Sub Send(tokens As Byte(), Optional type As Byte = 4)
        Dim offset = 0
        Dim id As Byte = 1
        Do
            Dim n = Math.Min(packetSize - 8, tokens.Length - offset)
            Dim last = offset + n >= tokens.Length
            Dim packet(n + 7) As Byte
            packet(0) = type
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            packet(6) = id : id = CByte((id + 1) Mod 256)
            Array.Copy(tokens, offset, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            offset += n
            If last Then Exit Do
        Loop
    End Sub

    Private Sub SendPreloginResponse()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS, terminator.
        Dim options = {(0, 6), (1, 1), (2, 1), (3, 4), (4, 1)}
        Dim ms As New MemoryStream()
        Dim offset = options.Length * 5 + 1
        For Each o In options
            ms.WriteByte(CByte(o.Item1))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(o.Item2))
            offset += o.Item2
        Next
        ms.WriteByte(&HFF)
        ms.Write({CByte(11), CByte(0), CByte(0), CByte(0), CByte(0), CByte(0)}, 0, 6)
        ms.WriteByte(2)
        ms.WriteByte(0)
        ms.Write({CByte(0), CByte(0), CByte(0), CByte(0)}, 0, 4)
        ms.WriteByte(0)
        Send(ms.ToArray())
    End Sub

    ''' <summary>
    ''' The user name and password in LOGIN7 are never read, so any login succeeds once the database
    ''' opens, whereas SQL Server authenticates them.
    ''' </summary>
    Private Sub Login(m As Byte())
        ' The packet size the client asks for is read but not used: replies always use 4096 bytes
        ' and the packet-size ENVCHANGE reports 4096 as both the old and new values, whereas SQL
        ' Server agrees to the size the client requests.
        Dim requested = BitConverter.ToInt32(m, 8)
        Dim dbOffset = BitConverter.ToUInt16(m, 68), dbLength = BitConverter.ToUInt16(m, 70)
        Dim database = Encoding.Unicode.GetString(m, dbOffset, dbLength * 2)
        ' An empty database name falls back to a fixed name here, whereas SQL Server uses the
        ' login's default database.
        If database = "" Then database = "chirowrite"
        Dim t As New TokenWriter()
        Try
            session = New Session(database)
        Catch ex As Exception
            t.Error(4060, $"Cannot open database ""{database}"" requested by the login. The login failed.")
            t.DoneToken(&HFD, 2, 0)
            Send(t.ToArray())
            Return
        End Try
        t.EnvChange(1, database, "master")
        t.CollationChange()
        t.EnvChange(2, "us_english", "")
        t.LoginAck()
        t.EnvChange(4, packetSize.ToString(), packetSize.ToString())
        t.DoneToken(&HFD, 0, 0)
        Send(t.ToArray())
    End Sub

    Private Shared Function SkipAllHeaders(m As Byte()) As Integer
        Return BitConverter.ToInt32(m, 0)
    End Function

    Private Sub SqlBatch(m As Byte())
        Dim start = SkipAllHeaders(m)
        Dim text = Encoding.Unicode.GetString(m, start, m.Length - start)
        Dim t As New TokenWriter()
        Try
            session.Execute(text, Nothing, t)
        Catch ex As TsqlException
            t.Error(ex.Number, ex.Message)
        Catch ex As Exception
            t.Error(50000, ex.Message)
        End Try
        t.DoneToken(&HFD, CUShort(If(session.LastBatchFailed, 2, 0)), 0)
        Send(t.ToArray())
    End Sub

    Private Sub Rpc(m As Byte())
        Dim r As New BinaryReader(New MemoryStream(m), Encoding.Unicode)
        r.BaseStream.Position = SkipAllHeaders(m)
        Dim t As New TokenWriter() With {.InProc = True}
        Dim ok = True
        Try
            Dim nameLength = r.ReadUInt16()
            Dim procName As String
            If nameLength = &HFFFF Then
                Dim id = r.ReadUInt16()
                procName = If(id = 10, "sp_executesql", "proc" & id)
            Else
                procName = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
            End If
            r.ReadUInt16()
            Dim values As New List(Of (String, SqlType, Object))
            While r.BaseStream.Position < r.BaseStream.Length
                Dim pname = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                ' The parameter status flags are skipped, so output parameters are never sent
                ' back, whereas SQL Server returns their values in RETURNVALUE tokens.
                r.ReadByte()
                values.Add(ReadParameter(r, pname))
            End While
            ' Any RPC other than sp_executesql fails with error 2812, whereas SQL Server runs the
            ' named stored procedure.
            If Not procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New TsqlException($"Could not find stored procedure '{procName}'.", 2812)
            End If
            Dim text = CStr(values(0).Item3)
            Dim params As New Dictionary(Of String, (SqlType, Object))(StringComparer.OrdinalIgnoreCase)
            Dim declared = If(values.Count > 1, Session.ParseParameterList(CStr(values(1).Item3)), New List(Of (String, SqlType)))
            For i = 2 To values.Count - 1
                Dim name = values(i).Item1
                If name = "" AndAlso i - 2 < declared.Count Then name = declared(i - 2).Item1
                Dim dt = declared.FirstOrDefault(Function(d) d.Item1.Equals(name, StringComparison.OrdinalIgnoreCase)).Item2
                If dt Is Nothing Then dt = values(i).Item2
                params(name) = (dt, ConvertValue(values(i).Item3, values(i).Item2, dt))
            Next
            session.Execute(text, params, t)
            ok = Not session.LastBatchFailed
        Catch ex As TsqlException
            t.Error(ex.Number, ex.Message) : ok = False
        Catch ex As Exception
            t.Error(50000, ex.Message) : ok = False
        End Try
        t.ReturnStatus(0)
        t.DoneToken(&HFE, CUShort(If(ok, 0, 2)), 0)
        Send(t.ToArray())
    End Sub

    ''' <summary>Reads one RPC parameter: TYPE_INFO then value, as SQLite-style value.</summary>
    Private Shared Function ReadParameter(r As BinaryReader, name As String) As (String, SqlType, Object)
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H7A, &H3A
                r.ReadByte()
                Dim len = r.ReadByte()
                Dim b = r.ReadBytes(len)
                If len = 0 Then Return (name, SqlType.Int, Nothing)
                Select Case type
                    Case &H26
                        Dim t = If(len = 8, SqlType.BigInt, If(len = 2, New SqlType("smallint"), If(len = 1, New SqlType("tinyint"), SqlType.Int)))
                        Dim v As Long = If(len = 8, BitConverter.ToInt64(b, 0), If(len = 4, BitConverter.ToInt32(b, 0), If(len = 2, BitConverter.ToInt16(b, 0), b(0))))
                        Return (name, t, v)
                    Case &H68 : Return (name, SqlType.Bit, CLng(b(0)))
                    Case &H6D : Return (name, SqlType.Float, If(len = 8, BitConverter.ToDouble(b, 0), CDbl(BitConverter.ToSingle(b, 0))))
                    Case &H6E, &H7A, &H3A
                        Dim raw As Long = If(len = 8, (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4), BitConverter.ToInt32(b, 0))
                        Return (name, New SqlType("money", 0, 19, 4), raw / 10000.0)
                    Case &H6F
                        Dim d As Date
                        If len = 8 Then
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3)
                        Else
                            d = New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        End If
                        Return (name, SqlType.DateTime, DateText(d))
                    Case Else : Return (name, New SqlType("uniqueidentifier"), New Guid(b).ToString())
                End Select
            Case &H6A, &H6C
                r.ReadByte()
                Dim p = r.ReadByte(), s = r.ReadByte()
                Dim len = r.ReadByte()
                If len = 0 Then Return (name, SqlType.Decimal(p, s), Nothing)
                Dim sign = r.ReadByte()
                Dim mag = r.ReadBytes(len - 1)
                Dim big As New System.Numerics.BigInteger(mag.Concat({CByte(0)}).ToArray())
                ' A decimal parameter is turned into a Double, so digits beyond Double precision
                ' are not kept, whereas SQL Server holds the exact decimal value.
                Dim v = CDbl(big) / Math.Pow(10, s)
                Return (name, SqlType.Decimal(p, s), If(sign = 0, -v, v))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim maxLen = r.ReadUInt16()
                Dim isText = type <> &HA5 AndAlso type <> &HAD
                If isText Then r.ReadBytes(5)
                Dim bytes As Byte()
                If maxLen = &HFFFF Then
                    Dim total = r.ReadUInt64()
                    If total = ULong.MaxValue Then
                        bytes = Nothing
                    Else
                        Dim ms As New MemoryStream()
                        Do
                            Dim chunk = r.ReadUInt32()
                            If chunk = 0 Then Exit Do
                            ms.Write(r.ReadBytes(CInt(chunk)), 0, CInt(chunk))
                        Loop
                        bytes = ms.ToArray()
                    End If
                Else
                    Dim len = r.ReadUInt16()
                    bytes = If(len = &HFFFF, Nothing, r.ReadBytes(len))
                End If
                Dim unicode = type = &HE7 OrElse type = &HEF
                Dim t = New SqlType(If(isText, If(unicode, "nvarchar", "varchar"), "varbinary"), If(maxLen = &HFFFF, -1, If(unicode, maxLen \ 2, CInt(maxLen))))
                If bytes Is Nothing Then Return (name, t, Nothing)
                If Not isText Then Return (name, t, bytes)
                Return (name, t, If(unicode, Encoding.Unicode.GetString(bytes), Encoding.Latin1.GetString(bytes)))
            Case &H28
                Dim len = r.ReadByte()
                If len = 0 Then Return (name, New SqlType("date"), Nothing)
                Dim b = r.ReadBytes(3)
                Return (name, New SqlType("date"), DateText(New Date(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))))
            Case &H2A
                Dim scale = r.ReadByte()
                Dim len = r.ReadByte()
                If len = 0 Then Return (name, SqlType.DateTime, Nothing)
                Dim b = r.ReadBytes(len)
                Dim timeLen = len - 3
                Dim t As Long = 0
                For i = timeLen - 1 To 0 Step -1
                    t = (t << 8) Or b(i)
                Next
                Dim days = b(timeLen) Or (CInt(b(timeLen + 1)) << 8) Or (CInt(b(timeLen + 2)) << 16)
                Dim ticks = CLng(t * Math.Pow(10, 7 - scale))
                Return (name, SqlType.DateTime, DateText(New Date(1, 1, 1).AddDays(days).AddTicks(ticks)))
            Case Else
                Throw New TsqlException($"Parameter type 0x{type:X2} is not supported by this server.")
        End Select
    End Function
End Class
