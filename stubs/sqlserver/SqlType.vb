' Part of the stand-in for Microsoft SQL Server: T-SQL data types and the conversions between them.
' Values are kept as SQLite keeps them: Long (integers, bit), Double (decimal, money, float),
' String (text, and dates as "yyyy-MM-dd HH:mm:ss.fff"), Byte() (binary), Nothing (NULL).
Imports System.Globalization

Public Class SqlType
    Public Name As String
    Public Length As Integer
    Public Precision As Integer
    Public Scale As Integer

    Public Sub New(name As String, Optional length As Integer = 0, Optional precision As Integer = 0, Optional scale As Integer = 0)
        Me.Name = name.ToLowerInvariant()
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
    End Sub

    Public Shared ReadOnly Int As New SqlType("int")
    Public Shared ReadOnly BigInt As New SqlType("bigint")
    Public Shared ReadOnly Bit As New SqlType("bit")
    Public Shared ReadOnly Float As New SqlType("float")
    Public Shared ReadOnly DateTime As New SqlType("datetime")
    Public Shared ReadOnly Null As New SqlType("null")
    Public Shared ReadOnly Bool As New SqlType("bool")

    Public Shared Function VarChar(n As Integer) As SqlType
        Return New SqlType("varchar", n)
    End Function

    Public Shared Function [Decimal](p As Integer, s As Integer) As SqlType
        If p > 38 Then
            s = Math.Max(Math.Min(s, 6), s - (p - 38))
            p = 38
        End If
        Return New SqlType("decimal", 0, p, s)
    End Function

    ''' <summary>Reads a declared type such as "decimal(7,2)", "varchar(max)" or "int".</summary>
    Public Shared Function Parse(text As String) As SqlType
        If String.IsNullOrWhiteSpace(text) Then Return Null
        Dim t = text.Trim().ToLowerInvariant()
        Dim name = t, args As String() = {}
        Dim p = t.IndexOf("("c)
        If p >= 0 Then
            name = t.Substring(0, p).Trim()
            args = t.Substring(p + 1).TrimEnd(")"c, " "c).Split(","c).Select(Function(a) a.Trim()).ToArray()
        End If
        If name = "integer" Then name = "int"
        If name = "numeric" Then name = "decimal"
        If name = "sysname" Then Return New SqlType("nvarchar", 128)
        Dim r As New SqlType(name)
        Select Case name
            Case "decimal"
                r.Precision = If(args.Length > 0, CInt(args(0)), 18)
                r.Scale = If(args.Length > 1, CInt(args(1)), 0)
            Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary"
                If args.Length > 0 Then
                    r.Length = If(args(0) = "max", -1, CInt(args(0)))
                Else
                    r.Length = If(name.StartsWith("var") OrElse name.StartsWith("nvar"), 30, 1)
                End If
            Case "text", "ntext", "image"
                r.Length = -1
            Case "money"
                r.Precision = 19 : r.Scale = 4
            Case "smallmoney"
                r.Precision = 10 : r.Scale = 4
            Case "float"
                If args.Length > 0 AndAlso CInt(args(0)) <= 24 Then r.Name = "real"
        End Select
        Return r
    End Function

    Public Overrides Function ToString() As String
        Select Case Name
            Case "decimal" : Return $"decimal({Precision},{Scale})"
            Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary"
                Return $"{Name}({If(Length < 0, "max", Length.ToString())})"
            Case Else : Return Name
        End Select
    End Function

    Public ReadOnly Property IsString As Boolean
        Get
            Return Name = "char" OrElse Name = "varchar" OrElse Name = "nchar" OrElse Name = "nvarchar" OrElse Name = "text" OrElse Name = "ntext" OrElse Name = "uniqueidentifier"
        End Get
    End Property

    Public ReadOnly Property IsDate As Boolean
        Get
            Return Name = "datetime" OrElse Name = "smalldatetime" OrElse Name = "date" OrElse Name = "datetime2"
        End Get
    End Property

    Public ReadOnly Property IsInteger As Boolean
        Get
            Return Name = "int" OrElse Name = "bigint" OrElse Name = "smallint" OrElse Name = "tinyint" OrElse Name = "bit"
        End Get
    End Property

    Public ReadOnly Property IsExact As Boolean
        Get
            Return Name = "decimal" OrElse Name = "money" OrElse Name = "smallmoney"
        End Get
    End Property

    Public ReadOnly Property IsNumeric As Boolean
        Get
            Return IsInteger OrElse IsExact OrElse Name = "float" OrElse Name = "real"
        End Get
    End Property

    Public ReadOnly Property IsBinary As Boolean
        Get
            Return Name = "binary" OrElse Name = "varbinary" OrElse Name = "image"
        End Get
    End Property

    ''' <summary>SQL Server's data type precedence: the higher wins in an expression.</summary>
    Public ReadOnly Property Rank As Integer
        Get
            Dim order = {"datetime2", "datetime", "smalldatetime", "date", "float", "real", "decimal", "money", "smallmoney", "bigint", "int", "smallint", "tinyint", "bit", "ntext", "text", "image", "uniqueidentifier", "nvarchar", "nchar", "varchar", "char", "varbinary", "binary", "null"}
            Dim i = Array.IndexOf(order, Name)
            Return If(i < 0, 0, 100 - i)
        End Get
    End Property

    ''' <summary>The type as a decimal(p,s), for decimal arithmetic.</summary>
    Public Function AsDecimal() As SqlType
        Select Case Name
            Case "decimal", "money", "smallmoney" : Return [Decimal](Precision, Scale)
            Case "bigint" : Return [Decimal](19, 0)
            Case "int" : Return [Decimal](10, 0)
            Case "smallint" : Return [Decimal](5, 0)
            Case "tinyint" : Return [Decimal](3, 0)
            Case Else : Return [Decimal](1, 0)
        End Select
    End Function

    ''' <summary>The SQLite column type a table column of this type is declared with.</summary>
    Public Function Declared() As String
        Return ToString().Replace("(max)", "(-1)")
    End Function
End Class

''' <summary>An error that goes back to the client as an ERROR token.</summary>
Public Class TsqlException
    Inherits Exception
    Public Number As Integer
    Public Sub New(message As String, Optional number As Integer = 50000)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public Module Conv
    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    Public Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Public Function DateText(d As Date) As String
        Return d.ToString(DateFormat, Inv)
    End Function

    ''' <summary>Reads a date as SQL Server reads one (us_english, mdy), or Nothing.</summary>
    Public Function TryDate(v As Object) As Date?
        If IsNull(v) Then Return Nothing
        If TypeOf v Is Date Then Return CDate(v)
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return New Date(1900, 1, 1).AddDays(CDbl(v))
        Dim s = CStr(v).Trim()
        If s = "" Then Return New Date(1900, 1, 1)
        Dim d As Date
        Dim formats = {DateFormat, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.fff"}
        If Date.TryParseExact(s, formats, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        If Date.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Return Nothing
    End Function

    Public Function ToDate(v As Object) As Date
        Dim d = TryDate(v)
        If d Is Nothing Then Throw New TsqlException("Conversion failed when converting date and/or time from character string.", 241)
        Return d.Value
    End Function

    Public Function ToDouble(v As Object) As Double
        If TypeOf v Is Long Then Return CLng(v)
        If TypeOf v Is Double Then Return CDbl(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        Dim d As Double
        If Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, d) Then Return d
        Throw New TsqlException($"Error converting data type varchar to numeric.", 8114)
    End Function

    ''' <summary>Converts a value of type fromT to type toT, as CONVERT(toT, v, style) would.</summary>
    Public Function ConvertValue(v As Object, fromT As SqlType, toT As SqlType, Optional style As Integer = -1) As Object
        If IsNull(v) Then Return Nothing
        If fromT Is Nothing Then fromT = SqlType.Null
        Select Case toT.Name
            ' Integer targets take no range check: any value that fits a Long comes back
            ' unchanged, whereas SQL Server raises an arithmetic overflow error when the value
            ' does not fit int, smallint or tinyint.
            Case "int", "bigint", "smallint", "tinyint"
                If TypeOf v Is Long Then Return v
                If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
                If TypeOf v Is String AndAlso fromT.IsDate Then Return CLng(Math.Floor((ToDate(v) - New Date(1900, 1, 1)).TotalDays + 0.5))
                Dim s = CStr(v).Trim(), l As Long
                If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then Return l
                If s = "" Then Return 0L
                Throw New TsqlException($"Conversion failed when converting the varchar value '{s}' to data type int.", 245)
            Case "bit"
                If TypeOf v Is String Then
                    Dim s = CStr(v).Trim().ToLowerInvariant()
                    If s = "true" Then Return 1L
                    If s = "false" Then Return 0L
                End If
                Return If(ToDouble(v) <> 0, 1L, 0L)
            Case "decimal", "money", "smallmoney"
                Dim d = ToDouble(v)
                ' Only the target scale is applied here, and the value stays a Double; precision
                ' is ignored. SQL Server raises an arithmetic overflow error when the value has
                ' more integer digits than precision minus scale allows.
                Return Math.Round(d, toT.Scale, MidpointRounding.AwayFromZero)
            Case "float", "real"
                If TypeOf v Is String AndAlso fromT.IsDate Then Return (ToDate(v) - New Date(1900, 1, 1)).TotalDays
                Return ToDouble(v)
            Case "datetime", "smalldatetime", "datetime2"
                Dim d = ToDate(v)
                If toT.Name = "smalldatetime" Then d = New Date(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0).AddMinutes(If(d.Second >= 30, 1, 0))
                ' Milliseconds are kept as they are; SQL Server's datetime rounds them to steps of
                ' 1/300 of a second.
                Return DateText(d)
            Case "date"
                Return DateText(ToDate(v).Date)
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "uniqueidentifier"
                Dim s = ToText(v, fromT, style)
                If toT.Length > 0 AndAlso s.Length > toT.Length Then s = s.Substring(0, toT.Length)
                If (toT.Name = "char" OrElse toT.Name = "nchar") AndAlso toT.Length > 0 Then s = s.PadRight(toT.Length)
                Return s
            Case "binary", "varbinary", "image"
                If TypeOf v Is Byte() Then Return v
                Return Encoding.Latin1.GetBytes(CStr(v))
            Case Else
                Return v
        End Select
    End Function

    ''' <summary>A value as text, the way SQL Server shows it in a character type.</summary>
    Public Function ToText(v As Object, fromT As SqlType, style As Integer) As String
        If TypeOf v Is Byte() Then Return Encoding.Latin1.GetString(CType(v, Byte()))
        If fromT.IsDate Then
            Dim d = ToDate(v)
            Select Case style
                Case 1 : Return d.ToString("MM/dd/yy", Inv)
                Case 101 : Return d.ToString("MM/dd/yyyy", Inv)
                Case 103 : Return d.ToString("dd/MM/yyyy", Inv)
                Case 110 : Return d.ToString("MM-dd-yyyy", Inv)
                Case 111 : Return d.ToString("yyyy/MM/dd", Inv)
                Case 112 : Return d.ToString("yyyyMMdd", Inv)
                Case 108 : Return d.ToString("HH:mm:ss", Inv)
                Case 23 : Return d.ToString("yyyy-MM-dd", Inv)
                Case 120, 20 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Inv)
                Case 121, 21 : Return d.ToString(DateFormat, Inv)
                Case 126 : Return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Inv)
                ' The day comes out unpadded, as in "Jan 1 2020 12:00AM". SQL Server's default
                ' style pads the day to two characters with a space, giving "Jan  1 2020 12:00AM".
                Case Else : Return d.ToString("MMM d yyyy h:mmtt", Inv).Replace("  ", " ").PadLeft(0)
            End Select
        End If
        If TypeOf v Is Long Then Return CLng(v).ToString(Inv)
        If TypeOf v Is Double Then
            Dim d = CDbl(v)
            If fromT.IsExact Then Return Math.Round(d, fromT.Scale, MidpointRounding.AwayFromZero).ToString("F" & fromT.Scale, Inv)
            If fromT.IsInteger Then Return CLng(d).ToString(Inv)
            Dim g = d.ToString("G6", Inv)
            Return g.Replace("E+", "e+").Replace("E-", "e-")
        End If
        Return CStr(v)
    End Function

    ''' <summary>STR(x, length, decimals): right-justified, '*' when it does not fit.</summary>
    Public Function StrFunction(v As Object, length As Integer, decimals As Integer) As Object
        If IsNull(v) Then Return Nothing
        Dim d = ToDouble(v)
        decimals = Math.Max(0, Math.Min(decimals, 16))
        Dim s = Math.Round(d, decimals, MidpointRounding.AwayFromZero).ToString("F" & decimals, Inv)
        If s.Length > length AndAlso decimals > 0 Then
            Dim intLen = Math.Round(d, 0, MidpointRounding.AwayFromZero).ToString("F0", Inv).Length
            If intLen <= length Then
                Dim fit = Math.Max(0, length - intLen - 1)
                s = Math.Round(d, fit, MidpointRounding.AwayFromZero).ToString("F" & fit, Inv)
            End If
        End If
        If s.Length > length Then Return New String("*"c, length)
        Return s.PadLeft(length)
    End Function

    ''' <summary>DATEDIFF: the number of datepart boundaries crossed from a to b.</summary>
    Public Function DateDiff(part As String, a As Date, b As Date) As Long
        Select Case NormalPart(part)
            Case "year" : Return b.Year - a.Year
            Case "quarter" : Return (b.Year * 4 + (b.Month - 1) \ 3) - (a.Year * 4 + (a.Month - 1) \ 3)
            Case "month" : Return (b.Year * 12 + b.Month) - (a.Year * 12 + a.Month)
            Case "day", "dayofyear" : Return CLng((b.Date - a.Date).TotalDays)
            Case "week" : Return CLng(((b.Date.AddDays(-CInt(b.DayOfWeek))) - a.Date.AddDays(-CInt(a.DayOfWeek))).TotalDays / 7)
            Case "hour" : Return CLng((Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)) / TimeSpan.TicksPerHour)
            Case "minute" : Return CLng((Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)) / TimeSpan.TicksPerMinute)
            Case "second" : Return CLng((Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)) / TimeSpan.TicksPerSecond)
            ' Every part not matched above lands here and counts milliseconds, weekday included.
            ' SQL Server's DATEDIFF counts days for weekday.
            Case Else : Return CLng((b - a).TotalMilliseconds)
        End Select
    End Function

    Private Function Trunc(d As Date, unit As Long) As Long
        Return d.Ticks - d.Ticks Mod unit
    End Function

    Public Function DateAdd(part As String, n As Double, d As Date) As Date
        Dim i = CInt(Math.Truncate(n))
        Select Case NormalPart(part)
            Case "year" : Return d.AddYears(i)
            Case "quarter" : Return d.AddMonths(i * 3)
            Case "month" : Return d.AddMonths(i)
            Case "day", "dayofyear", "weekday" : Return d.AddDays(i)
            Case "week" : Return d.AddDays(i * 7)
            Case "hour" : Return d.AddHours(i)
            Case "minute" : Return d.AddMinutes(i)
            Case "second" : Return d.AddSeconds(i)
            Case Else : Return d.AddMilliseconds(i)
        End Select
    End Function

    Public Function DatePart(part As String, d As Date) As Long
        Select Case NormalPart(part)
            Case "year" : Return d.Year
            Case "quarter" : Return (d.Month - 1) \ 3 + 1
            Case "month" : Return d.Month
            Case "day" : Return d.Day
            Case "dayofyear" : Return d.DayOfYear
            ' Sunday always gives 1, which matches SQL Server only under the default us_english
            ' DATEFIRST of 7; this stub ignores SET DATEFIRST.
            Case "weekday" : Return CInt(d.DayOfWeek) + 1
            Case "week" : Return CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday)
            Case "hour" : Return d.Hour
            Case "minute" : Return d.Minute
            Case "second" : Return d.Second
            Case Else : Return d.Millisecond
        End Select
    End Function

    Public Function NormalPart(part As String) As String
        Select Case part.ToLowerInvariant()
            Case "yy", "yyyy", "year" : Return "year"
            Case "qq", "q", "quarter" : Return "quarter"
            Case "mm", "m", "month" : Return "month"
            Case "dy", "y", "dayofyear" : Return "dayofyear"
            Case "dd", "d", "day" : Return "day"
            Case "wk", "ww", "week" : Return "week"
            Case "dw", "w", "weekday" : Return "weekday"
            Case "hh", "hour" : Return "hour"
            Case "mi", "n", "minute" : Return "minute"
            Case "ss", "s", "second" : Return "second"
            Case "ms", "millisecond" : Return "millisecond"
            Case Else : Throw New TsqlException($"'{part}' is not a recognized datediff option.", 155)
        End Select
    End Function

    ''' <summary>SQL Server's default collation: case-insensitive, trailing spaces ignored.</summary>
    Public Function CompareText(a As String, b As String) As Integer
        Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
    End Function
End Module
