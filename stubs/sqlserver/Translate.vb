' Part of the stand-in for Microsoft SQL Server: turns T-SQL queries and expressions into SQLite SQL,
' typing each expression as SQL Server types it. Variables and parameters go in as literals of their
' current values; user functions are expanded in place; the old outer joins *= and =* become LEFT JOINs.
Imports Microsoft.SqlServer.TransactSql.ScriptDom

''' <summary>
''' Turns parsed T-SQL fragments from ScriptDom into SQLite SQL text, pairing each expression with
''' the SqlType that SQL Server would give it. TranslateQuery and TranslateSpec open a child Scope
''' and register each FROM table as a Source through TableRef. They then translate select items,
''' conditions (Bool) and expressions (Expr). Column resolves a name by walking Scope.Parent
''' outward, and Scope.Args carries the arguments of an inlined user function down to child scopes.
''' Comparisons and conversions go through Operands and Coerce, which fold literals into new
''' literals and otherwise emit CASTs or calls to tsql_* SQL functions.
''' </summary>
Public Class TExpr
    Public Sql As String
    Public Type As SqlType
    Public IsLiteral As Boolean
    Public Value As Object
    Public Sub New(sql As String, type As SqlType)
        Me.Sql = sql
        Me.Type = type
    End Sub
End Class

Public Class Source
    Public [Alias] As String
    Public Columns As List(Of ResultColumn)
    Public Table As TableInfo
End Class

Public Class Scope
    Public Sources As New List(Of Source)
    Public Parent As Scope
    Public SelectAliases As List(Of String)
    Public Args As Dictionary(Of String, TExpr)
    Public Function Child() As Scope
        Return New Scope With {.Parent = Me, .Args = Args}
    End Function
End Class

Public Class Translated
    Public Sql As String
    Public Columns As List(Of ResultColumn)
End Class

Partial Public Class Session

    Public Shared Function Qn(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Shared Function Lit(v As Object) As String
        If IsNull(v) Then Return "NULL"
        If TypeOf v Is Long OrElse TypeOf v Is Integer Then Return CLng(v).ToString(Inv)
        If TypeOf v Is Double Then
            Dim s = CDbl(v).ToString("R", Inv)
            If Not s.Contains("."c) AndAlso Not s.Contains("E"c) Then s &= ".0"
            Return s
        End If
        If TypeOf v Is Byte() Then Return "X'" & Convert.ToHexString(CType(v, Byte())) & "'"
        Return "'" & CStr(v).Replace("'", "''") & "'"
    End Function

    Private Shared Function LitExpr(v As Object, t As SqlType) As TExpr
        Return New TExpr(Lit(v), t) With {.IsLiteral = True, .Value = v}
    End Function

    ' ---------------------------------------------------------------- queries

    Private Function TranslateQuery(q As QueryExpression, scope As Scope) As Translated
        Select Case True
            Case TypeOf q Is QuerySpecification
                Return TranslateSpec(CType(q, QuerySpecification), scope, q.OrderByClause, False, False)
            Case TypeOf q Is QueryParenthesisExpression
                Return TranslateQuery(CType(q, QueryParenthesisExpression).QueryExpression, scope)
            Case TypeOf q Is BinaryQueryExpression
                Dim b = CType(q, BinaryQueryExpression)
                Dim first = TranslateQuery(b.FirstQueryExpression, scope)
                Dim second = TranslateQuery(b.SecondQueryExpression, scope)
                Dim op = Select1(b.BinaryQueryExpressionType)
                Dim sql = $"SELECT * FROM ({first.Sql}) {op}{If(b.All, " ALL", "")} SELECT * FROM ({second.Sql})"
                If b.OrderByClause IsNot Nothing Then
                    Dim s2 = scope.Child()
                    s2.SelectAliases = first.Columns.Select(Function(c) c.Name).ToList()
                    sql &= " ORDER BY " & String.Join(", ", b.OrderByClause.OrderByElements.Select(Function(o) OrderItem(o, s2)))
                End If
                Dim cols = first.Columns.Select(Function(c, i) New ResultColumn(c.Name, Wider(c.Type, second.Columns(i).Type))).ToList()
                Return New Translated With {.Sql = sql, .Columns = cols}
            Case Else
                Throw New TsqlException($"This server does not run {q.GetType().Name} queries.")
        End Select
    End Function

    Private Shared Function Select1(t As BinaryQueryExpressionType) As String
        Select Case t
            Case BinaryQueryExpressionType.Union : Return "UNION"
            Case BinaryQueryExpressionType.Except : Return "EXCEPT"
            Case Else : Return "INTERSECT"
        End Select
    End Function

    Private Function OrderItem(o As ExpressionWithSortOrder, scope As Scope) As String
        Dim e = o.Expression
        Dim sql As String
        Dim c = TryCast(e, ColumnReferenceExpression)
        If c IsNot Nothing AndAlso c.MultiPartIdentifier IsNot Nothing AndAlso c.MultiPartIdentifier.Count = 1 AndAlso scope.SelectAliases IsNot Nothing AndAlso scope.SelectAliases.Any(Function(a) a.Equals(c.MultiPartIdentifier(0).Value, StringComparison.OrdinalIgnoreCase)) Then
            sql = Qn(c.MultiPartIdentifier(0).Value)
        Else
            sql = Expr(e, scope).Sql
        End If
        Return sql & If(o.SortOrder = SortOrder.Descending, " DESC", "")
    End Function

    ''' <summary>A SELECT. withRowId adds the single table's rowid as a last column (for cursors).</summary>
    Private Function TranslateSpec(spec As QuerySpecification, parent As Scope, orderBy As OrderByClause, withRowId As Boolean, assigning As Boolean) As Translated
        Dim scope = parent.Child()
        Dim sb As New StringBuilder("SELECT ")
        If spec.UniqueRowFilter = UniqueRowFilter.Distinct Then sb.Append("DISTINCT ")
        Dim fromText As String = Nothing, whereSql As String = ""
        If spec.FromClause IsNot Nothing Then
            Dim f = FromSql(spec.FromClause, spec.WhereClause?.SearchCondition, scope)
            fromText = f.Item1 : whereSql = f.Item2
        ElseIf spec.WhereClause IsNot Nothing Then
            whereSql = Bool(spec.WhereClause.SearchCondition, scope)
        End If
        Dim cols As New List(Of ResultColumn)
        Dim items As New List(Of String)
        For Each el In spec.SelectElements
            Select Case True
                Case TypeOf el Is SelectStarExpression
                    Dim star = CType(el, SelectStarExpression)
                    Dim srcs = scope.Sources.AsEnumerable()
                    If star.Qualifier IsNot Nothing Then
                        Dim qn = star.Qualifier.Identifiers.Last().Value
                        srcs = srcs.Where(Function(s) s.Alias.Equals(qn, StringComparison.OrdinalIgnoreCase))
                        If Not srcs.Any() Then Throw New TsqlException($"The column prefix '{qn}' does not match with a table name or alias name used in the query.", 107)
                    End If
                    For Each s In srcs
                        For Each c In s.Columns
                            items.Add($"{Qn(s.Alias)}.{Qn(c.Name)} AS {Qn(c.Name)}")
                            cols.Add(New ResultColumn(c.Name, c.Type))
                        Next
                    Next
                Case TypeOf el Is SelectScalarExpression
                    Dim se = CType(el, SelectScalarExpression)
                    Dim t = Expr(se.Expression, scope)
                    Dim name = se.ColumnName?.Value
                    If name Is Nothing AndAlso TypeOf se.Expression Is ColumnReferenceExpression Then
                        name = CType(se.Expression, ColumnReferenceExpression).MultiPartIdentifier?.Identifiers.Last().Value
                    End If
                    items.Add(t.Sql & " AS " & Qn(If(name, "")))
                    cols.Add(New ResultColumn(If(name, ""), t.Type))
                Case TypeOf el Is SelectSetVariable
                    Dim sv = CType(el, SelectSetVariable)
                    Dim t = Expr(sv.Expression, scope)
                    items.Add(t.Sql)
                    cols.Add(New ResultColumn(sv.Variable.Name, t.Type))
            End Select
        Next
        If withRowId Then items.Add($"{Qn(scope.Sources(0).Alias)}.rowid")
        sb.Append(String.Join(", ", items))
        If fromText IsNot Nothing Then sb.Append(" FROM ").Append(fromText)
        If whereSql <> "" Then sb.Append(" WHERE ").Append(whereSql)
        If spec.GroupByClause IsNot Nothing Then
            sb.Append(" GROUP BY ").Append(String.Join(", ", spec.GroupByClause.GroupingSpecifications.Select(Function(g) Expr(CType(g, ExpressionGroupingSpecification).Expression, scope).Sql)))
        End If
        If spec.HavingClause IsNot Nothing Then sb.Append(" HAVING ").Append(Bool(spec.HavingClause.SearchCondition, scope))
        If orderBy IsNot Nothing Then
            scope.SelectAliases = cols.Select(Function(c) c.Name).Where(Function(n) n <> "").ToList()
            sb.Append(" ORDER BY ").Append(String.Join(", ", orderBy.OrderByElements.Select(Function(o) OrderItem(o, scope))))
        End If
        If spec.TopRowFilter IsNot Nothing Then
            If spec.TopRowFilter.Percent Then Throw New TsqlException("TOP PERCENT is not run by this server.")
            sb.Append(" LIMIT ").Append(Expr(spec.TopRowFilter.Expression, scope).Sql)
        End If
        Return New Translated With {.Sql = sb.ToString(), .Columns = cols}
    End Function

    ''' <summary>FROM and WHERE; with the old outer joins (*=, =*), the inner tables become LEFT JOINs
    ''' whose ON takes the join conditions and the WHERE conditions on the inner table alone.</summary>
    Private Function FromSql(from As FromClause, where As BooleanExpression, scope As Scope) As (String, String)
        Dim conjuncts As New List(Of BooleanExpression)
        If where IsNot Nothing Then Flatten(where, conjuncts)
        Dim outer = conjuncts.Where(Function(c) IsOldOuter(c)).ToList()
        If outer.Count = 0 Then
            Dim parts = from.TableReferences.Select(Function(r) TableRef(r, scope)).ToList()
            Return (String.Join(", ", parts), If(where Is Nothing, "", Bool(where, scope)))
        End If
        ' Aliases of the FROM list, to tell which table each outer condition makes inner.
        Dim aliasOf As New Dictionary(Of TableReference, String)
        For Each r In from.TableReferences
            Dim n = TryCast(r, NamedTableReference)
            If n IsNot Nothing Then aliasOf(r) = If(n.Alias?.Value, n.SchemaObject.BaseIdentifier.Value)
        Next
        Dim innerOf As New Dictionary(Of BooleanExpression, String)
        For Each c In outer
            Dim cmp = CType(c, BooleanComparisonExpression)
            Dim innerSide = If(cmp.ComparisonType = BooleanComparisonType.LeftOuterJoin, cmp.SecondExpression, cmp.FirstExpression)
            innerOf(c) = OwnerAlias(innerSide, from.TableReferences, aliasOf)
        Next
        Dim innerAliases = innerOf.Values.Distinct(StringComparer.OrdinalIgnoreCase).ToList()
        Dim firstSource = scope.Sources.Count
        Dim sb As New StringBuilder()
        Dim first = True
        For Each r In from.TableReferences
            If aliasOf.ContainsKey(r) AndAlso innerAliases.Contains(aliasOf(r), StringComparer.OrdinalIgnoreCase) Then Continue For
            If Not first Then sb.Append(", ")
            sb.Append(TableRef(r, scope))
            first = False
        Next
        Dim used As New HashSet(Of BooleanExpression)(outer)
        For Each a In innerAliases
            Dim r = aliasOf.First(Function(kv) kv.Value.Equals(a, StringComparison.OrdinalIgnoreCase)).Key
            sb.Append(" LEFT JOIN ").Append(TableRef(r, scope))
            Dim onParts As New List(Of String)
            For Each c In outer.Where(Function(x) innerOf(x).Equals(a, StringComparison.OrdinalIgnoreCase))
                Dim cmp = CType(c, BooleanComparisonExpression)
                onParts.Add(Compare(Expr(cmp.FirstExpression, scope), "=", Expr(cmp.SecondExpression, scope)))
            Next
            For Each c In conjuncts
                If used.Contains(c) Then Continue For
                Dim refs = ColumnRefs(c)
                If refs Is Nothing OrElse refs.Count = 0 Then Continue For
                If refs.All(Function(x) a.Equals(OwnerAlias(x, from.TableReferences, aliasOf), StringComparison.OrdinalIgnoreCase)) Then
                    onParts.Add(Bool(c, scope))
                    used.Add(c)
                End If
            Next
            sb.Append(" ON ").Append(String.Join(" AND ", onParts))
        Next
        ' SELECT * lists the tables in the order the FROM names them.
        Dim order = aliasOf.Values.ToList()
        Dim added = scope.Sources.Skip(firstSource).OrderBy(Function(x) order.FindIndex(Function(a) a.Equals(x.Alias, StringComparison.OrdinalIgnoreCase))).ToList()
        scope.Sources.RemoveRange(firstSource, added.Count)
        scope.Sources.AddRange(added)
        Dim rest = conjuncts.Where(Function(c) Not used.Contains(c)).Select(Function(c) "(" & Bool(c, scope) & ")").ToList()
        Return (sb.ToString(), String.Join(" AND ", rest))
    End Function

    Private Shared Function IsOldOuter(c As BooleanExpression) As Boolean
        Dim cmp = TryCast(c, BooleanComparisonExpression)
        Return cmp IsNot Nothing AndAlso (cmp.ComparisonType = BooleanComparisonType.LeftOuterJoin OrElse cmp.ComparisonType = BooleanComparisonType.RightOuterJoin)
    End Function

    Private Shared Sub Flatten(b As BooleanExpression, into As List(Of BooleanExpression))
        Dim bin = TryCast(b, BooleanBinaryExpression)
        If bin IsNot Nothing AndAlso bin.BinaryExpressionType = BooleanBinaryExpressionType.And Then
            Flatten(bin.FirstExpression, into) : Flatten(bin.SecondExpression, into)
            Return
        End If
        Dim par = TryCast(b, BooleanParenthesisExpression)
        If par IsNot Nothing AndAlso TypeOf par.Expression Is BooleanBinaryExpression AndAlso CType(par.Expression, BooleanBinaryExpression).BinaryExpressionType = BooleanBinaryExpressionType.And Then
            Flatten(par.Expression, into)
            Return
        End If
        into.Add(b)
    End Sub

    Private Class RefCollector
        Inherits TSqlFragmentVisitor
        Public Refs As New List(Of ColumnReferenceExpression)
        Public HasSubquery As Boolean
        Public Overrides Sub Visit(node As ColumnReferenceExpression)
            Refs.Add(node)
        End Sub
        Public Overrides Sub Visit(node As ScalarSubquery)
            HasSubquery = True
        End Sub
    End Class

    ''' <summary>The column references of a condition, or Nothing when it holds a subquery.</summary>
    Private Shared Function ColumnRefs(f As TSqlFragment) As List(Of ScalarExpression)
        Dim v As New RefCollector()
        f.Accept(v)
        If v.HasSubquery Then Return Nothing
        Return v.Refs.Cast(Of ScalarExpression)().ToList()
    End Function

    ''' <summary>The alias of the FROM table a column reference belongs to.</summary>
    Private Function OwnerAlias(e As ScalarExpression, refs As IList(Of TableReference), aliasOf As Dictionary(Of TableReference, String)) As String
        Dim c = TryCast(e, ColumnReferenceExpression)
        If c Is Nothing Then
            Dim p = TryCast(e, ParenthesisExpression)
            If p IsNot Nothing Then Return OwnerAlias(p.Expression, refs, aliasOf)
            Return ""
        End If
        Dim ids = c.MultiPartIdentifier.Identifiers
        If ids.Count >= 2 Then Return ids(ids.Count - 2).Value
        For Each kv In aliasOf
            Dim t = FindTable(CType(kv.Key, NamedTableReference).SchemaObject)
            If t IsNot Nothing AndAlso t.Columns.Any(Function(x) x.Name.Equals(ids(0).Value, StringComparison.OrdinalIgnoreCase)) Then Return kv.Value
        Next
        Return ""
    End Function

    Private Function TableRef(r As TableReference, scope As Scope) As String
        Select Case True
            Case TypeOf r Is NamedTableReference
                Dim n = CType(r, NamedTableReference)
                Dim t = RequireTable(n.SchemaObject)
                Dim a = If(n.Alias?.Value, n.SchemaObject.BaseIdentifier.Value)
                scope.Sources.Add(New Source With {.Alias = a, .Columns = t.Columns, .Table = t})
                Return $"{t.SqlName} AS {Qn(a)}"
            Case TypeOf r Is QualifiedJoin
                Dim j = CType(r, QualifiedJoin)
                Dim left = TableRef(j.FirstTableReference, scope)
                Dim right = TableRef(j.SecondTableReference, scope)
                Dim kind As String
                Select Case j.QualifiedJoinType
                    Case QualifiedJoinType.LeftOuter : kind = "LEFT JOIN"
                    Case QualifiedJoinType.RightOuter : kind = "RIGHT JOIN"
                    Case QualifiedJoinType.FullOuter : kind = "FULL JOIN"
                    Case Else : kind = "JOIN"
                End Select
                Return $"{left} {kind} {right} ON {Bool(j.SearchCondition, scope)}"
            Case TypeOf r Is UnqualifiedJoin
                Dim j = CType(r, UnqualifiedJoin)
                If j.UnqualifiedJoinType <> UnqualifiedJoinType.CrossJoin Then Throw New TsqlException("APPLY is not run by this server.")
                Return $"{TableRef(j.FirstTableReference, scope)} CROSS JOIN {TableRef(j.SecondTableReference, scope)}"
            Case TypeOf r Is JoinParenthesisTableReference
                Return "(" & TableRef(CType(r, JoinParenthesisTableReference).Join, scope) & ")"
            Case TypeOf r Is QueryDerivedTable
                Dim d = CType(r, QueryDerivedTable)
                Dim q = TranslateQuery(d.QueryExpression, scope.Parent)
                scope.Sources.Add(New Source With {.Alias = d.Alias.Value, .Columns = q.Columns})
                Return $"({q.Sql}) AS {Qn(d.Alias.Value)}"
            Case Else
                Throw New TsqlException($"This server does not take {r.GetType().Name} in FROM.")
        End Select
    End Function

    ' ---------------------------------------------------------------- conditions

    Private Function Bool(b As BooleanExpression, scope As Scope) As String
        Select Case True
            Case TypeOf b Is BooleanBinaryExpression
                Dim x = CType(b, BooleanBinaryExpression)
                Dim op = If(x.BinaryExpressionType = BooleanBinaryExpressionType.And, " AND ", " OR ")
                Return Bool(x.FirstExpression, scope) & op & Bool(x.SecondExpression, scope)
            Case TypeOf b Is BooleanParenthesisExpression
                Return "(" & Bool(CType(b, BooleanParenthesisExpression).Expression, scope) & ")"
            Case TypeOf b Is BooleanNotExpression
                Return "NOT (" & Bool(CType(b, BooleanNotExpression).Expression, scope) & ")"
            Case TypeOf b Is BooleanComparisonExpression
                Dim x = CType(b, BooleanComparisonExpression)
                Dim op As String
                Select Case x.ComparisonType
                    Case BooleanComparisonType.Equals, BooleanComparisonType.LeftOuterJoin, BooleanComparisonType.RightOuterJoin : op = "="
                    Case BooleanComparisonType.NotEqualToBrackets, BooleanComparisonType.NotEqualToExclamation : op = "<>"
                    Case BooleanComparisonType.GreaterThan : op = ">"
                    Case BooleanComparisonType.LessThan : op = "<"
                    Case BooleanComparisonType.GreaterThanOrEqualTo, BooleanComparisonType.NotLessThan : op = ">="
                    Case Else : op = "<="
                End Select
                Return Compare(Expr(x.FirstExpression, scope), op, Expr(x.SecondExpression, scope))
            Case TypeOf b Is BooleanIsNullExpression
                Dim x = CType(b, BooleanIsNullExpression)
                Return Expr(x.Expression, scope).Sql & If(x.IsNot, " IS NOT NULL", " IS NULL")
            Case TypeOf b Is BooleanTernaryExpression
                Dim x = CType(b, BooleanTernaryExpression)
                Dim a = Expr(x.FirstExpression, scope)
                Dim lo = Expr(x.SecondExpression, scope), hi = Expr(x.ThirdExpression, scope)
                Dim p1 = Operands(a, lo), p2 = Operands(a, hi)
                Return $"{p1.Item1}{If(x.TernaryExpressionType = BooleanTernaryExpressionType.NotBetween, " NOT", "")} BETWEEN {p1.Item2} AND {p2.Item2}"
            Case TypeOf b Is InPredicate
                Dim x = CType(b, InPredicate)
                Dim a = Expr(x.Expression, scope)
                Dim notIn = If(x.NotDefined, " NOT", "")
                If x.Subquery IsNot Nothing Then
                    Dim q = TranslateQuery(x.Subquery.QueryExpression, scope)
                    Dim left = a.Sql
                    If a.Type.IsString AndAlso q.Columns(0).Type.IsString Then left = $"({a.Sql}) COLLATE TSQL"
                    If a.Type.IsDate AndAlso q.Columns(0).Type.IsString Then Throw New TsqlException("IN of a date against text is not run by this server.")
                    Return $"{left}{notIn} IN ({q.Sql})"
                End If
                Dim vals = x.Values.Select(Function(v) Expr(v, scope)).ToList()
                Dim leftSql = a.Sql
                If a.Type.IsString AndAlso vals.All(Function(v) v.Type.IsString OrElse v.Type.Name = "null") Then leftSql = $"({a.Sql}) COLLATE TSQL"
                Return $"{leftSql}{notIn} IN ({String.Join(", ", vals.Select(Function(v) Operands(a, v).Item2))})"
            Case TypeOf b Is LikePredicate
                Dim x = CType(b, LikePredicate)
                Dim s = $"{Expr(x.FirstExpression, scope).Sql}{If(x.NotDefined, " NOT", "")} LIKE {Expr(x.SecondExpression, scope).Sql}"
                If x.EscapeExpression IsNot Nothing Then s &= " ESCAPE " & Expr(x.EscapeExpression, scope).Sql
                Return s
            Case TypeOf b Is ExistsPredicate
                Return "EXISTS (" & TranslateQuery(CType(b, ExistsPredicate).Subquery.QueryExpression, scope).Sql & ")"
            Case TypeOf b Is SubqueryComparisonPredicate
                Dim x = CType(b, SubqueryComparisonPredicate)
                Throw New TsqlException("ANY/ALL comparisons are not run by this server.")
            Case Else
                Throw New TsqlException($"This server does not take {b.GetType().Name} conditions.")
        End Select
    End Function

    Private Function Compare(a As TExpr, op As String, b As TExpr) As String
        Dim p = Operands(a, b)
        Return $"{p.Item1} {op} {p.Item2}"
    End Function

    ''' <summary>Both sides of a comparison, converted as SQL Server converts them: text against a date
    ''' reads as a date, text against a number as a number, and text against text compares with the
    ''' server's collation (case-insensitive, trailing spaces ignored).</summary>
    Private Function Operands(a As TExpr, b As TExpr) As (String, String)
        If a.Type.IsDate AndAlso b.Type.IsString Then Return (a.Sql, Coerce(b, a.Type).Sql)
        If b.Type.IsDate AndAlso a.Type.IsString Then Return (Coerce(a, b.Type).Sql, b.Sql)
        If a.Type.IsNumeric AndAlso b.Type.IsString Then Return (a.Sql, Coerce(b, If(a.Type.IsInteger, SqlType.BigInt, SqlType.Float)).Sql)
        If b.Type.IsNumeric AndAlso a.Type.IsString Then Return (Coerce(a, If(b.Type.IsInteger, SqlType.BigInt, SqlType.Float)).Sql, b.Sql)
        If a.Type.IsString AndAlso b.Type.IsString Then Return ($"({a.Sql}) COLLATE TSQL", b.Sql)
        Return (a.Sql, b.Sql)
    End Function

    ''' <summary>An expression converted to type t (implicitly, as in an assignment).</summary>
    Private Function Coerce(e As TExpr, t As SqlType, Optional style As Integer = -1) As TExpr
        If t Is Nothing OrElse t.Name = "null" OrElse e.Type.Name = "null" Then Return New TExpr(e.Sql, If(t, e.Type))
        If e.IsLiteral Then Return LitExpr(ConvertValue(e.Value, e.Type, t, style), t)
        If t.IsInteger AndAlso e.Type.IsInteger Then Return New TExpr(e.Sql, t)
        If t.IsString AndAlso e.Type.IsString AndAlso (t.Length <= 0 OrElse (e.Type.Length > 0 AndAlso e.Type.Length <= t.Length)) AndAlso t.Name <> "char" AndAlso t.Name <> "nchar" Then Return New TExpr(e.Sql, t)
        If t.IsDate AndAlso e.Type.IsDate AndAlso t.Name = e.Type.Name Then Return New TExpr(e.Sql, t)
        If (t.Name = "float" OrElse t.Name = "real") AndAlso e.Type.IsNumeric Then Return New TExpr($"CAST({e.Sql} AS REAL)", t)
        If t.IsInteger AndAlso e.Type.IsNumeric Then Return New TExpr($"CAST({e.Sql} AS INTEGER)", t)
        Return New TExpr($"tsql_convert({e.Sql}, {Lit(e.Type.ToString())}, {Lit(t.ToString())}, {style})", t)
    End Function

    Private Shared Function Wider(a As SqlType, b As SqlType) As SqlType
        If a.Name = "null" Then Return b
        If b.Name = "null" Then Return a
        If a.IsString AndAlso b.IsString Then Return New SqlType(If(a.Name.StartsWith("n") OrElse b.Name.StartsWith("n"), "nvarchar", "varchar"), If(a.Length < 0 OrElse b.Length < 0, -1, Math.Max(a.Length, b.Length)))
        If a.IsExact AndAlso b.IsExact OrElse a.IsExact AndAlso b.IsInteger OrElse a.IsInteger AndAlso b.IsExact Then
            Dim da = a.AsDecimal(), db = b.AsDecimal()
            Dim s = Math.Max(da.Scale, db.Scale)
            Return SqlType.Decimal(Math.Max(da.Precision - da.Scale, db.Precision - db.Scale) + s, s)
        End If
        Return If(b.Rank > a.Rank, b, a)
    End Function

    ' ---------------------------------------------------------------- expressions

    Private Function Expr(e As ScalarExpression, scope As Scope) As TExpr
        Select Case True
            Case TypeOf e Is IntegerLiteral
                Dim v = CType(e, IntegerLiteral).Value
                Dim l As Long = Long.Parse(v, Inv)
                ' An integer literal outside the int range is typed bigint here, whereas SQL
                ' Server types such a constant as numeric.
                Return LitExpr(l, If(l > Integer.MaxValue OrElse l < Integer.MinValue, SqlType.BigInt, SqlType.Int))
            Case TypeOf e Is NumericLiteral
                Dim v = CType(e, NumericLiteral).Value
                Dim digits = v.Replace(".", "").TrimStart("0"c).Length
                Dim scale = If(v.Contains("."c), v.Length - v.IndexOf("."c) - 1, 0)
                Return LitExpr(Double.Parse(v, Inv), SqlType.Decimal(Math.Max(digits, scale), scale))
            Case TypeOf e Is RealLiteral
                Return LitExpr(Double.Parse(CType(e, RealLiteral).Value, Inv), SqlType.Float)
            Case TypeOf e Is MoneyLiteral
                Return LitExpr(Double.Parse(CType(e, MoneyLiteral).Value.TrimStart("$"c), Inv), New SqlType("money", 0, 19, 4))
            Case TypeOf e Is StringLiteral
                Dim s = CType(e, StringLiteral)
                Return LitExpr(s.Value, New SqlType(If(s.IsNational, "nvarchar", "varchar"), Math.Max(1, s.Value.Length)))
            Case TypeOf e Is NullLiteral
                Return LitExpr(Nothing, SqlType.Null)
            Case TypeOf e Is BinaryLiteral
                Dim hex = CType(e, BinaryLiteral).Value.Substring(2)
                Return LitExpr(Convert.FromHexString(If(hex.Length Mod 2 = 1, "0" & hex, hex)), New SqlType("varbinary", Math.Max(1, hex.Length \ 2)))
            Case TypeOf e Is VariableReference
                Dim name = CType(e, VariableReference).Name
                Dim s = scope
                While s IsNot Nothing
                    If s.Args IsNot Nothing AndAlso s.Args.ContainsKey(name) Then Return s.Args(name)
                    s = s.Parent
                End While
                Dim v = GetVariable(name)
                Return LitExpr(v.Value, v.Type)
            Case TypeOf e Is GlobalVariableExpression
                Return GlobalVariable(CType(e, GlobalVariableExpression).Name)
            Case TypeOf e Is ColumnReferenceExpression
                Return Column(CType(e, ColumnReferenceExpression), scope)
            Case TypeOf e Is ParenthesisExpression
                Dim t = Expr(CType(e, ParenthesisExpression).Expression, scope)
                Return New TExpr("(" & t.Sql & ")", t.Type) With {.IsLiteral = t.IsLiteral, .Value = t.Value}
            Case TypeOf e Is UnaryExpression
                Dim u = CType(e, UnaryExpression)
                Dim t = Expr(u.Expression, scope)
                If u.UnaryExpressionType = UnaryExpressionType.Negative Then
                    If t.IsLiteral AndAlso (TypeOf t.Value Is Long OrElse TypeOf t.Value Is Double) Then Return LitExpr(If(TypeOf t.Value Is Long, -CLng(t.Value), CObj(-CDbl(t.Value))), t.Type)
                    Return New TExpr("(-" & t.Sql & ")", t.Type)
                End If
                If u.UnaryExpressionType = UnaryExpressionType.BitwiseNot Then Return New TExpr("(~" & t.Sql & ")", t.Type)
                Return t
            Case TypeOf e Is BinaryExpression
                Return Arithmetic(CType(e, BinaryExpression), scope)
            Case TypeOf e Is FunctionCall
                Return FunctionExpr(CType(e, FunctionCall), scope)
            Case TypeOf e Is LeftFunctionCall
                Dim p = CType(e, LeftFunctionCall).Parameters
                Dim s = ToStringExpr(Expr(p(0), scope))
                Return New TExpr($"substr({s.Sql}, 1, {Expr(p(1), scope).Sql})", s.Type)
            Case TypeOf e Is RightFunctionCall
                Dim p = CType(e, RightFunctionCall).Parameters
                Dim s = ToStringExpr(Expr(p(0), scope))
                Return New TExpr($"tsql_right({s.Sql}, {Expr(p(1), scope).Sql})", s.Type)
            Case TypeOf e Is CastCall
                Dim c = CType(e, CastCall)
                Return Convert1(Expr(c.Parameter, scope), TypeFrom(c.DataType), -1)
            Case TypeOf e Is ConvertCall
                Dim c = CType(e, ConvertCall)
                Dim style = If(c.Style Is Nothing, -1, CInt(CLng(Evaluate(c.Style).Item2)))
                Return Convert1(Expr(c.Parameter, scope), TypeFrom(c.DataType), style)
            Case TypeOf e Is SearchedCaseExpression
                Dim c = CType(e, SearchedCaseExpression)
                Dim sb As New StringBuilder("CASE")
                Dim t = SqlType.Null
                For Each w In c.WhenClauses
                    Dim th = Expr(w.ThenExpression, scope)
                    t = Wider(t, th.Type)
                    sb.Append(" WHEN ").Append(Bool(w.WhenExpression, scope)).Append(" THEN ").Append(th.Sql)
                Next
                If c.ElseExpression IsNot Nothing Then
                    Dim el = Expr(c.ElseExpression, scope)
                    t = Wider(t, el.Type)
                    sb.Append(" ELSE ").Append(el.Sql)
                End If
                Return New TExpr(sb.Append(" END").ToString(), t)
            Case TypeOf e Is SimpleCaseExpression
                Dim c = CType(e, SimpleCaseExpression)
                Dim input = Expr(c.InputExpression, scope)
                Dim sb As New StringBuilder("CASE")
                Dim t = SqlType.Null
                For Each w In c.WhenClauses
                    Dim th = Expr(w.ThenExpression, scope)
                    t = Wider(t, th.Type)
                    sb.Append(" WHEN ").Append(Compare(input, "=", Expr(w.WhenExpression, scope))).Append(" THEN ").Append(th.Sql)
                Next
                If c.ElseExpression IsNot Nothing Then
                    Dim el = Expr(c.ElseExpression, scope)
                    t = Wider(t, el.Type)
                    sb.Append(" ELSE ").Append(el.Sql)
                End If
                Return New TExpr(sb.Append(" END").ToString(), t)
            Case TypeOf e Is CoalesceExpression
                Dim list = CType(e, CoalesceExpression).Expressions.Select(Function(x) Expr(x, scope)).ToList()
                Dim t = list.Select(Function(x) x.Type).Aggregate(AddressOf Wider)
                Return New TExpr("coalesce(" & String.Join(", ", list.Select(Function(x) Coerce(x, t).Sql)) & ")", t)
            Case TypeOf e Is NullIfExpression
                Dim n = CType(e, NullIfExpression)
                Dim a = Expr(n.FirstExpression, scope), b = Expr(n.SecondExpression, scope)
                Dim p = Operands(a, b)
                Return New TExpr($"CASE WHEN {p.Item1} = {p.Item2} THEN NULL ELSE {a.Sql} END", a.Type)
            Case TypeOf e Is ScalarSubquery
                Dim q = TranslateQuery(CType(e, ScalarSubquery).QueryExpression, scope)
                Return New TExpr("(" & q.Sql & ")", q.Columns(0).Type)
            Case TypeOf e Is ParameterlessCall
                Dim p = CType(e, ParameterlessCall)
                If p.ParameterlessCallType = ParameterlessCallType.CurrentTimestamp Then Return New TExpr("tsql_getdate()", SqlType.DateTime)
                ' Every parameterless call other than CURRENT_TIMESTAMP, such as CURRENT_USER,
                ' SESSION_USER, SYSTEM_USER or USER, gives the fixed name 'sa' here, whereas SQL
                ' Server returns the connected user's or login's name.
                Return LitExpr("sa", New SqlType("nvarchar", 128))
            Case Else
                Throw New TsqlException($"This server does not take {e.GetType().Name} expressions.")
        End Select
    End Function

    Private Function GlobalVariable(name As String) As TExpr
        Select Case name.ToUpperInvariant()
            Case "@@FETCH_STATUS" : Return LitExpr(fetchStatus, SqlType.Int)
            Case "@@ROWCOUNT" : Return LitExpr(rowCountVar, SqlType.Int)
            ' @@ERROR is always 0 here, whereas SQL Server gives the error number of the last
            ' statement.
            Case "@@ERROR" : Return LitExpr(0L, SqlType.Int)
            Case "@@IDENTITY" : Return LitExpr(If(lastIdentity Is Nothing, Nothing, CObj(CDbl(CLng(lastIdentity)))), SqlType.Decimal(38, 0))
            Case "@@TRANCOUNT" : Return LitExpr(CLng(tranCount), SqlType.Int)
            ' @@SPID is fixed at 51, whereas SQL Server gives the session's own id.
            Case "@@SPID" : Return LitExpr(51L, New SqlType("smallint"))
            Case "@@VERSION" : Return LitExpr("Microsoft SQL Server (stand-in over SQLite)", New SqlType("nvarchar", 300))
            Case "@@SERVERNAME" : Return LitExpr(Environment.MachineName, New SqlType("nvarchar", 128))
            Case Else : Throw New TsqlException($"Must declare the scalar variable ""{name}"".", 137)
        End Select
    End Function

    Private Function Column(c As ColumnReferenceExpression, scope As Scope) As TExpr
        If c.ColumnType <> ColumnType.Regular Then Throw New TsqlException($"This server does not take {c.ColumnType} column references.")
        Dim ids = c.MultiPartIdentifier.Identifiers
        Dim name = ids.Last().Value
        Dim qualifier = If(ids.Count >= 2, ids(ids.Count - 2).Value, Nothing)
        Dim s = scope
        While s IsNot Nothing
            Dim found As Source = Nothing, col As ResultColumn = Nothing
            For Each src In s.Sources
                If qualifier IsNot Nothing AndAlso Not src.Alias.Equals(qualifier, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim cc = src.Columns.FirstOrDefault(Function(x) x.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                If cc Is Nothing Then Continue For
                If found IsNot Nothing Then Throw New TsqlException($"Ambiguous column name '{name}'.", 209)
                found = src : col = cc
            Next
            If found IsNot Nothing Then Return New TExpr($"{Qn(found.Alias)}.{Qn(col.Name)}", col.Type)
            If qualifier IsNot Nothing AndAlso s.Sources.Any(Function(x) x.Alias.Equals(qualifier, StringComparison.OrdinalIgnoreCase)) Then Exit While
            s = s.Parent
        End While
        If qualifier Is Nothing AndAlso scope.SelectAliases IsNot Nothing AndAlso scope.SelectAliases.Contains(name, StringComparer.OrdinalIgnoreCase) Then Return New TExpr(Qn(name), SqlType.Null)
        If qualifier IsNot Nothing Then Throw New TsqlException($"The multi-part identifier ""{String.Join(".", ids.Select(Function(i) i.Value))}"" could not be bound.", 4104)
        Throw New TsqlException($"Invalid column name '{name}'.", 207)
    End Function

    Private Function Arithmetic(b As BinaryExpression, scope As Scope) As TExpr
        Dim x = Expr(b.FirstExpression, scope), y = Expr(b.SecondExpression, scope)
        Dim op = b.BinaryExpressionType
        Dim tx = x.Type, ty = y.Type
        If tx.Name = "null" Then tx = ty
        If ty.Name = "null" Then ty = tx
        If op = BinaryExpressionType.Add AndAlso tx.IsString AndAlso ty.IsString Then
            Dim len = If(tx.Length < 0 OrElse ty.Length < 0, -1, tx.Length + ty.Length)
            Return New TExpr($"({x.Sql} || {y.Sql})", New SqlType(If(tx.Name.StartsWith("n") OrElse ty.Name.StartsWith("n"), "nvarchar", "varchar"), If(len > 8000, -1, len)))
        End If
        If (op = BinaryExpressionType.Add OrElse op = BinaryExpressionType.Subtract) AndAlso tx.IsDate AndAlso ty.IsNumeric Then
            Return New TExpr($"tsql_dateadd('day', {If(op = BinaryExpressionType.Subtract, "-", "")}({y.Sql}), {x.Sql})", tx)
        End If
        If op = BinaryExpressionType.Add AndAlso ty.IsDate AndAlso tx.IsNumeric Then Return New TExpr($"tsql_dateadd('day', {x.Sql}, {y.Sql})", ty)
        If op = BinaryExpressionType.Subtract AndAlso tx.IsDate AndAlso ty.IsDate Then
            Return New TExpr($"tsql_dateadd('millisecond', tsql_datediff('millisecond', {y.Sql}, {x.Sql}), '1900-01-01 00:00:00.000')", SqlType.DateTime)
        End If
        ' Numbers: the higher type wins; text meeting a number is read as that number.
        Dim hi = If(ty.Rank > tx.Rank, ty, tx)
        Dim t As SqlType
        If hi.Name = "float" OrElse hi.Name = "real" OrElse hi.IsDate Then
            t = SqlType.Float
        ElseIf hi.IsExact OrElse (tx.IsExact OrElse ty.IsExact) Then
            Dim a = tx.AsDecimal(), c = ty.AsDecimal()
            Select Case op
                Case BinaryExpressionType.Multiply
                    t = SqlType.Decimal(a.Precision + c.Precision + 1, a.Scale + c.Scale)
                Case BinaryExpressionType.Divide
                    Dim s = Math.Max(6, a.Scale + c.Precision + 1)
                    t = SqlType.Decimal(a.Precision - a.Scale + c.Scale + s, s)
                Case Else
                    Dim s = Math.Max(a.Scale, c.Scale)
                    t = SqlType.Decimal(Math.Max(a.Precision - a.Scale, c.Precision - c.Scale) + s + 1, s)
            End Select
        ElseIf hi.IsInteger Then
            t = If(tx.Name = "bigint" OrElse ty.Name = "bigint", SqlType.BigInt, SqlType.Int)
        Else
            Throw New TsqlException($"The data types {tx} and {ty} are incompatible in the {op} operator.", 402)
        End If
        Dim xs = If(tx.IsString, Coerce(x, If(t.IsInteger, SqlType.BigInt, SqlType.Float)).Sql, x.Sql)
        Dim ys = If(ty.IsString, Coerce(y, If(t.IsInteger, SqlType.BigInt, SqlType.Float)).Sql, y.Sql)
        Select Case op
            Case BinaryExpressionType.Add : Return New TExpr($"({xs} + {ys})", t)
            Case BinaryExpressionType.Subtract : Return New TExpr($"({xs} - {ys})", t)
            Case BinaryExpressionType.Multiply : Return New TExpr($"({xs} * {ys})", t)
            Case BinaryExpressionType.Divide
                If t.IsInteger Then Return New TExpr($"tsql_intdiv({xs}, {ys})", t)
                Return New TExpr($"tsql_div({xs}, {ys})", t)
            Case BinaryExpressionType.Modulo : Return New TExpr($"({xs} % {ys})", t)
            Case BinaryExpressionType.BitwiseAnd : Return New TExpr($"({xs} & {ys})", t)
            Case BinaryExpressionType.BitwiseOr : Return New TExpr($"({xs} | {ys})", t)
            Case Else : Throw New TsqlException($"The operator {op} is not run by this server.")
        End Select
    End Function

    Private Function ToStringExpr(e As TExpr) As TExpr
        If e.Type.IsString OrElse e.Type.Name = "null" Then Return e
        Return Coerce(e, SqlType.VarChar(30))
    End Function

    Private Function Convert1(e As TExpr, t As SqlType, style As Integer) As TExpr
        If t.IsString AndAlso t.Length = 0 Then t = New SqlType(t.Name, 30)
        If t.IsExact AndAlso Not e.IsLiteral Then
            Return New TExpr($"tsql_convert({e.Sql}, {Lit(e.Type.ToString())}, {Lit(t.ToString())}, {style})", t)
        End If
        Dim r = Coerce(e, t, style)
        If r.Sql = e.Sql AndAlso Not e.IsLiteral AndAlso t.IsString AndAlso e.Type.IsString AndAlso t.Length > 0 AndAlso (e.Type.Length < 0 OrElse e.Type.Length > t.Length) Then
            Return New TExpr($"substr({e.Sql}, 1, {t.Length})", t)
        End If
        Return New TExpr(r.Sql, t) With {.IsLiteral = r.IsLiteral, .Value = r.Value}
    End Function

    Private Shared Function DatePartName(e As ScalarExpression) As String
        Dim c = TryCast(e, ColumnReferenceExpression)
        If c IsNot Nothing Then Return NormalPart(c.MultiPartIdentifier.Identifiers.Last().Value)
        Dim s = TryCast(e, Literal)
        If s IsNot Nothing Then Return NormalPart(s.Value)
        Throw New TsqlException("Invalid parameter 1 specified for date function: " & e.GetType().Name, 1023)
    End Function

    Private Function AsDate(e As TExpr) As TExpr
        If e.Type.IsDate Then Return e
        Return Coerce(e, SqlType.DateTime)
    End Function

    Private Function FunctionExpr(f As FunctionCall, scope As Scope) As TExpr
        Dim name = f.FunctionName.Value.ToLowerInvariant()
        If f.CallTarget IsNot Nothing Then
            Dim uf = GetFunction(f.FunctionName.Value)
            If uf Is Nothing Then Throw New TsqlException($"Cannot find either column ""dbo"" or the user-defined function or aggregate ""dbo.{f.FunctionName.Value}"", or the name is ambiguous.", 4121)
            If f.Parameters.Count <> uf.Parameters.Count Then Throw New TsqlException($"An insufficient number of arguments were supplied for the procedure or function dbo.{f.FunctionName.Value}.", 313)
            Dim inner As New Scope With {.Args = New Dictionary(Of String, TExpr)(StringComparer.OrdinalIgnoreCase)}
            For i = 0 To uf.Parameters.Count - 1
                Dim a = Coerce(Expr(f.Parameters(i), scope), uf.Parameters(i).Item2)
                inner.Args(uf.Parameters(i).Item1) = New TExpr("(" & a.Sql & ")", a.Type) With {.IsLiteral = a.IsLiteral, .Value = a.Value}
            Next
            Dim body = Coerce(Expr(uf.Body, inner), uf.ReturnType)
            Return New TExpr("(" & body.Sql & ")", uf.ReturnType)
        End If
        Dim p = f.Parameters
        Dim args = Function(i As Integer) Expr(p(i), scope)
        Select Case name
            Case "count"
                If p.Count = 1 AndAlso TypeOf p(0) Is ColumnReferenceExpression AndAlso CType(p(0), ColumnReferenceExpression).ColumnType = ColumnType.Wildcard Then Return New TExpr("count(*)", SqlType.Int)
                Return New TExpr($"count({If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")}{args(0).Sql})", SqlType.Int)
            Case "sum", "avg", "min", "max"
                Dim a = args(0)
                Dim distinct = If(f.UniqueRowFilter = UniqueRowFilter.Distinct, "DISTINCT ", "")
                Dim t = a.Type
                If name = "sum" AndAlso t.IsExact Then t = SqlType.Decimal(38, t.Scale)
                If (name = "sum" OrElse name = "avg") AndAlso t.IsInteger Then t = If(t.Name = "bigint", SqlType.BigInt, SqlType.Int)
                If name = "avg" AndAlso t.IsExact Then t = SqlType.Decimal(38, Math.Max(6, t.Scale))
                If name = "avg" AndAlso t.IsInteger Then Return New TExpr($"CAST(avg({distinct}{a.Sql}) AS INTEGER)", t)
                Return New TExpr($"{name}({distinct}{a.Sql})", t)
            Case "isnull"
                Dim a = args(0), b = args(1)
                Dim t = If(a.Type.Name = "null", b.Type, a.Type)
                Return New TExpr($"ifnull({a.Sql}, {Coerce(b, t).Sql})", t)
            Case "round"
                Dim a = args(0)
                Return New TExpr($"tsql_round({a.Sql}, {args(1).Sql})", If(a.Type.IsString, SqlType.Float, a.Type))
            Case "str"
                Dim len = If(p.Count > 1, args(1).Sql, "10"), dec = If(p.Count > 2, args(2).Sql, "0")
                Dim n = If(p.Count > 1 AndAlso TypeOf p(1) Is IntegerLiteral, CInt(CType(p(1), IntegerLiteral).Value), 10)
                Return New TExpr($"tsql_str({args(0).Sql}, {len}, {dec})", SqlType.VarChar(n))
            Case "len"
                Return New TExpr($"length(rtrim({ToStringExpr(args(0)).Sql}, ' '))", SqlType.Int)
            Case "datalength"
                Return New TExpr($"length(CAST({args(0).Sql} AS BLOB))", SqlType.Int)
            Case "substring"
                Dim s = ToStringExpr(args(0))
                Return New TExpr($"substr({s.Sql}, {args(1).Sql}, {args(2).Sql})", s.Type)
            Case "upper", "lower"
                Dim s = ToStringExpr(args(0))
                Return New TExpr($"{name}({s.Sql})", s.Type)
            Case "ltrim", "rtrim"
                Dim s = ToStringExpr(args(0))
                Return New TExpr($"{name}({s.Sql}, ' ')", New SqlType(If(s.Type.Name.StartsWith("n"), "nvarchar", "varchar"), s.Type.Length))
            Case "replace"
                Dim s = ToStringExpr(args(0))
                ' REPLACE is always typed varchar(max) here, even for nvarchar input, whereas SQL
                ' Server returns nvarchar when an argument is nvarchar.
                Return New TExpr($"tsql_replace({s.Sql}, {ToStringExpr(args(1)).Sql}, {ToStringExpr(args(2)).Sql})", New SqlType("varchar", -1))
            Case "charindex"
                Return New TExpr($"tsql_charindex({ToStringExpr(args(0)).Sql}, {ToStringExpr(args(1)).Sql}, {If(p.Count > 2, args(2).Sql, "1")})", SqlType.Int)
            Case "replicate"
                ' REPLICATE and SPACE are typed varchar(max) whatever their input, whereas SQL
                ' Server's REPLICATE keeps the input's character type, so nvarchar input gives
                ' nvarchar.
                Return New TExpr($"tsql_replicate({ToStringExpr(args(0)).Sql}, {args(1).Sql})", New SqlType("varchar", -1))
            Case "space"
                Return New TExpr($"tsql_replicate(' ', {args(0).Sql})", New SqlType("varchar", -1))
            ' sysdatetime is typed datetime here, like getdate, whereas SQL Server returns
            ' datetime2(7) for it.
            Case "getdate", "current_timestamp", "sysdatetime"
                Return New TExpr("tsql_getdate()", SqlType.DateTime)
            Case "datediff"
                Return New TExpr($"tsql_datediff({Lit(DatePartName(p(0)))}, {AsDate(args(1)).Sql}, {AsDate(args(2)).Sql})", SqlType.Int)
            Case "dateadd"
                Dim d = AsDate(args(2))
                Return New TExpr($"tsql_dateadd({Lit(DatePartName(p(0)))}, {args(1).Sql}, {d.Sql})", d.Type)
            Case "datepart"
                Return New TExpr($"tsql_datepart({Lit(DatePartName(p(0)))}, {AsDate(args(1)).Sql})", SqlType.Int)
            Case "year", "month", "day"
                Return New TExpr($"tsql_datepart('{name}', {AsDate(args(0)).Sql})", SqlType.Int)
            Case "abs"
                Dim a = args(0)
                Return New TExpr($"abs({a.Sql})", a.Type)
            Case "ceiling", "floor"
                Dim a = args(0)
                Return New TExpr($"tsql_{name}({a.Sql})", If(a.Type.IsExact, SqlType.Decimal(a.Type.Precision, 0), a.Type))
            Case "power"
                Dim a = args(0)
                Return New TExpr($"tsql_power({a.Sql}, {args(1).Sql})", If(a.Type.IsInteger, SqlType.Int, SqlType.Float))
            Case "sqrt"
                Return New TExpr($"tsql_power({args(0).Sql}, 0.5)", SqlType.Float)
            Case "isnumeric"
                Return New TExpr($"tsql_isnumeric({args(0).Sql})", SqlType.Int)
            Case "isdate"
                Return New TExpr($"tsql_isdate({args(0).Sql})", SqlType.Int)
            Case "newid"
                Return New TExpr("tsql_newid()", New SqlType("uniqueidentifier"))
            ' ident_current ignores its table argument and, like scope_identity, gives the
            ' session's last identity, whereas SQL Server's IDENT_CURRENT gives the last identity
            ' of the named table from any session.
            Case "scope_identity", "ident_current"
                Return LitExpr(If(lastIdentity Is Nothing, Nothing, CObj(CDbl(CLng(lastIdentity)))), SqlType.Decimal(38, 0))
            Case "object_id"
                Dim a = args(0)
                Return LitExpr(ObjectId(CStr(a.Value)), SqlType.Int)
            Case "db_id"
                Dim n = CStr(args(0).Value)
                Dim exists = n.Equals(Catalog, StringComparison.OrdinalIgnoreCase) OrElse IO.File.Exists(IO.Path.Combine(DataDir, n.ToLowerInvariant() & ".sqlite"))
                ' The id is built from the name's .NET hash code plus 5 rather than being a real
                ' database id, and .NET string hash codes can differ from one process to the next,
                ' whereas SQL Server's DB_ID returns the database's stored, stable id.
                Return LitExpr(If(exists, CObj(CLng(Math.Abs(n.ToLowerInvariant().GetHashCode() Mod 1000) + 5)), Nothing), SqlType.Int)
            ' db_name ignores any argument and gives the current catalog, whereas SQL Server's
            ' DB_NAME(id) names the database with that id.
            Case "db_name"
                Return LitExpr(Catalog, New SqlType("nvarchar", 128))
            Case "coalesce"
                Dim list = p.Select(Function(x) Expr(x, scope)).ToList()
                Dim t = list.Select(Function(x) x.Type).Aggregate(AddressOf Wider)
                Return New TExpr("coalesce(" & String.Join(", ", list.Select(Function(x) Coerce(x, t).Sql)) & ")", t)
            Case Else
                Throw New TsqlException($"'{f.FunctionName.Value}' is not a recognized built-in function name.", 195)
        End Select
    End Function
End Class
