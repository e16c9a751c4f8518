' Part of the stand-in for Microsoft SQL Server: the T-SQL built-in functions and the default
' collation (case-insensitive, trailing spaces ignored), added to each SQLite connection.
Imports Microsoft.Data.Sqlite

Partial Public Class Session
    Private Shared Sub RegisterFunctions(db As SqliteConnection)
        db.CreateCollation("TSQL", Function(a As String, b As String) CompareText(a, b))
        db.CreateFunction(Of Object, String, String, Long, Object)("tsql_convert",
            Function(v, fromT, toT, style) ConvertValue(v, SqlType.Parse(fromT), SqlType.Parse(toT), CInt(style)), True)
        db.CreateFunction(Of Object, Object, Object)("tsql_round", AddressOf RoundFunction, True)
        db.CreateFunction(Of Object, Long, Long, Object)("tsql_str", Function(v, l, d) StrFunction(v, CInt(l), CInt(d)), True)
        db.CreateFunction(Of String, Object, Object, Object)("tsql_datediff",
            Function(part, a, b) If(IsNull(a) OrElse IsNull(b), Nothing, CObj(Conv.DateDiff(part, ToDate(a), ToDate(b)))), True)
        db.CreateFunction(Of String, Object, Object, Object)("tsql_dateadd",
            Function(part, n, d) If(IsNull(n) OrElse IsNull(d), Nothing, CObj(DateText(Conv.DateAdd(part, ToDouble(n), ToDate(d))))), True)
        db.CreateFunction(Of String, Object, Object)("tsql_datepart",
            Function(part, d) If(IsNull(d), Nothing, CObj(Conv.DatePart(part, ToDate(d)))), True)
        db.CreateFunction(Of Object)("tsql_getdate", Function() DateText(Date.Now), False)
        db.CreateFunction(Of Object, Object, Object)("tsql_div", AddressOf Divide, True)
        db.CreateFunction(Of Object, Object, Object)("tsql_intdiv", AddressOf IntDivide, True)
        ' A negative length is clamped to 0 here, so RIGHT gives an empty string, whereas SQL
        ' Server raises an invalid length parameter error.
        db.CreateFunction(Of Object, Object, Object)("tsql_right",
            Function(s, n) If(IsNull(s) OrElse IsNull(n), Nothing, CObj(Right(CStr(s), CInt(Math.Max(0, ToDouble(n)))))), True)
        db.CreateFunction(Of Object, Object, Object, Object)("tsql_replace",
            Function(s, a, b) If(IsNull(s) OrElse IsNull(a) OrElse IsNull(b), Nothing, CObj(If(CStr(a) = "", CStr(s), CStr(s).Replace(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)))), True)
        db.CreateFunction(Of Object, Object, Object, Object)("tsql_charindex", AddressOf CharIndex, True)
        db.CreateFunction(Of Object, Object, Object)("tsql_replicate",
            Function(s, n) If(IsNull(s) OrElse IsNull(n) OrElse ToDouble(n) < 0, Nothing, CObj(String.Concat(Enumerable.Repeat(CStr(s), CInt(ToDouble(n)))))), True)
        db.CreateFunction(Of Object, Object)("tsql_ceiling", Function(v) If(IsNull(v), Nothing, If(TypeOf v Is Long, v, CObj(Math.Ceiling(ToDouble(v))))), True)
        db.CreateFunction(Of Object, Object)("tsql_floor", Function(v) If(IsNull(v), Nothing, If(TypeOf v Is Long, v, CObj(Math.Floor(ToDouble(v))))), True)
        db.CreateFunction(Of Object, Object, Object)("tsql_power",
            Function(a, b) If(IsNull(a) OrElse IsNull(b), Nothing, If(TypeOf a Is Long AndAlso TypeOf b Is Long, CObj(CLng(Math.Pow(CLng(a), CLng(b)))), CObj(Math.Pow(ToDouble(a), ToDouble(b))))), True)
        db.CreateFunction(Of Object, Long)("tsql_isnumeric", AddressOf IsNumericFunction, True)
        db.CreateFunction(Of Object, Long)("tsql_isdate", Function(v) If(Not IsNull(v) AndAlso TypeOf v Is String AndAlso TryDate(v) IsNot Nothing, 1L, 0L), True)
        db.CreateFunction(Of String)("tsql_newid", Function() Guid.NewGuid().ToString().ToUpperInvariant(), False)
    End Sub

    Private Shared Function RoundFunction(v As Object, n As Object) As Object
        If IsNull(v) OrElse IsNull(n) Then Return Nothing
        Dim digits = CInt(ToDouble(n))
        If TypeOf v Is Long AndAlso digits >= 0 Then Return v
        Dim d = CDec(ToDouble(v))
        If digits >= 0 Then Return CDbl(Math.Round(d, Math.Min(digits, 28), MidpointRounding.AwayFromZero))
        Dim f = CDec(Math.Pow(10, -digits))
        Dim r = Math.Round(d / f, MidpointRounding.AwayFromZero) * f
        If TypeOf v Is Long Then Return CLng(r)
        Return CDbl(r)
    End Function

    Private Shared Function Divide(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        Dim y = ToDouble(b)
        If y = 0 Then Throw New TsqlException("Divide by zero error encountered.", 8134)
        Return ToDouble(a) / y
    End Function

    Private Shared Function IntDivide(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return Nothing
        Dim y = ToDouble(b)
        If y = 0 Then Throw New TsqlException("Divide by zero error encountered.", 8134)
        If TypeOf a Is Long AndAlso TypeOf b Is Long Then Return CLng(a) \ CLng(b)
        Return CLng(Math.Truncate(ToDouble(a) / y))
    End Function

    Private Shared Function CharIndex(find As Object, s As Object, start As Object) As Object
        If IsNull(find) OrElse IsNull(s) Then Return Nothing
        Dim from = If(IsNull(start), 1, Math.Max(1, CInt(ToDouble(start))))
        If from > CStr(s).Length Then Return 0L
        Return CLng(CStr(s).IndexOf(CStr(find), from - 1, StringComparison.OrdinalIgnoreCase) + 1)
    End Function

    Private Shared Function IsNumericFunction(v As Object) As Long
        If IsNull(v) Then Return 0
        If TypeOf v Is Long OrElse TypeOf v Is Double Then Return 1
        Dim d As Double
        Dim s = CStr(v).Trim()
        ' A lone sign or a bare dollar sign counts as not numeric here, whereas SQL Server's
        ' ISNUMERIC returns 1 for +, - and $ on their own and also accepts other currency symbols
        ' that this stub rejects.
        If s = "" OrElse s = "." OrElse s = "-" OrElse s = "+" Then Return 0
        Return If(Double.TryParse(s.TrimStart("$"c), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Inv, d), 1, 0)
    End Function
End Class
