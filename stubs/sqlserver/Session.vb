' Part of the stand-in for Microsoft SQL Server: one connection's session (its SQLite connection,
' temp tables, cursors, SET ROWCOUNT, last identity) and the interpreter of T-SQL batches: DECLARE,
' SET, SELECT @v =, IF/ELSE, WHILE, BEGIN/END, cursors, temp tables, DML and DDL.
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Public Class Variable
    Public Type As SqlType
    Public Value As Object
End Class

Public Class CursorState
    Public Definition As SelectStatement
    Public Columns As List(Of ResultColumn)
    Public Rows As List(Of Object())
    Public RowIds As List(Of Long)
    Public Table As String
    Public Position As Integer = -1
    Public IsOpen As Boolean
End Class

Public Class UserFunction
    Public Parameters As List(Of (String, SqlType))
    Public ReturnType As SqlType
    Public Body As ScalarExpression
End Class

Public Class TableInfo
    Public Schema As String
    Public Name As String
    Public Columns As New List(Of ResultColumn)
    Public Identity As String
    Public ReadOnly Property SqlName As String
        Get
            Return Schema & "." & Session.Qn(Name)
        End Get
    End Property
End Class

Partial Public Class Session
    Implements IDisposable

    Public Shared DataDir As String
    Private Shared ReadOnly Functions As New Dictionary(Of String, UserFunction)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly Triggers As New Dictionary(Of String, List(Of CreateTriggerStatement))(StringComparer.OrdinalIgnoreCase)
    Private Shared ddlVersion As Integer

    Public ReadOnly Db As SqliteConnection
    Public ReadOnly Catalog As String
    Private currentDb As String = "main"
    Private ReadOnly cursors As New Dictionary(Of String, CursorState)(StringComparer.OrdinalIgnoreCase)
    Private vars As Dictionary(Of String, Variable)
    Private fetchStatus As Long = -1
    Private rowCountVar As Long
    Private lastIdentity As Object
    Private rowLimit As Long
    Private tranCount As Integer
    Private results As IResults
    Private tableCache As New Dictionary(Of String, TableInfo)(StringComparer.OrdinalIgnoreCase)
    Private cacheVersion As Integer
    Public LastBatchFailed As Boolean

    Public Sub New(catalog As String)
        Me.Catalog = catalog
        Db = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = Path.Combine(DataDir, catalog.ToLowerInvariant() & ".sqlite"), .Pooling = False}.ToString())
        Db.Open()
        RegisterFunctions(Db)
        Run("PRAGMA journal_mode=WAL; PRAGMA busy_timeout=30000;")
        For Each f In Directory.GetFiles(DataDir, "*.sqlite")
            Dim name = Path.GetFileNameWithoutExtension(f)
            If Not name.Equals(catalog, StringComparison.OrdinalIgnoreCase) Then Attach(name)
        Next
    End Sub

    Private Sub Attach(name As String)
        Run($"ATTACH DATABASE {Lit(Path.Combine(DataDir, name.ToLowerInvariant() & ".sqlite"))} AS {Qn(name.ToLowerInvariant())}; PRAGMA {Qn(name.ToLowerInvariant())}.journal_mode=WAL;")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Dispose()
    End Sub

    Private Function Run(sql As String) As Integer
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            Try
                Return cmd.ExecuteNonQuery()
            Catch ex As SqliteException
                Throw Translate(ex)
            End Try
        End Using
    End Function

    Private Function Query(sql As String, Optional limit As Long = 0) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            Try
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        For i = 0 To r.FieldCount - 1
                            row(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                        Next
                        rows.Add(row)
                        If limit > 0 AndAlso rows.Count >= limit Then Exit While
                    End While
                End Using
            Catch ex As SqliteException
                Throw Translate(ex)
            End Try
        End Using
        Return rows
    End Function

    Private Function Scalar(sql As String) As Object
        Dim rows = Query(sql)
        Return If(rows.Count = 0, Nothing, rows(0)(0))
    End Function

    Private Shared Function Translate(ex As SqliteException) As TsqlException
        Dim m = ex.Message
        ' Every UNIQUE failure is reported as a PRIMARY KEY violation with error 2627, whereas SQL
        ' Server words a UNIQUE constraint violation differently and gives error 2601 for a unique
        ' index.
        If m.Contains("UNIQUE constraint failed") OrElse m.Contains("PRIMARY KEY") Then Return New TsqlException("Violation of PRIMARY KEY constraint. Cannot insert duplicate key. " & m, 2627)
        If m.Contains("NOT NULL constraint failed") Then Return New TsqlException("Cannot insert the value NULL into column. " & m, 515)
        Return New TsqlException(m, 50000)
    End Function

    ' ---------------------------------------------------------------- parsing

    Public Shared Function Parse(text As String) As TSqlScript
        Dim errors As IList(Of ParseError) = Nothing
        Dim script = TryCast(New TSql170Parser(False).Parse(New StringReader(text), errors), TSqlScript)
        If errors.Count = 0 Then Return script
        ' The old outer joins (*=, =*) parse at compatibility level 80, which this server runs.
        Dim errors80 As IList(Of ParseError) = Nothing
        Dim script80 = TryCast(New TSql80Parser(False).Parse(New StringReader(text), errors80), TSqlScript)
        If errors80.Count = 0 Then Return script80
        Dim e = errors(0)
        Throw New TsqlException($"Incorrect syntax near line {e.Line}: {e.Message}", 102)
    End Function

    Public Shared Function ParseParameterList(text As String) As List(Of (String, SqlType))
        Dim list As New List(Of (String, SqlType))
        If String.IsNullOrWhiteSpace(text) Then Return list
        Dim script = Parse("DECLARE " & text)
        For Each d In CType(script.Batches(0).Statements(0), DeclareVariableStatement).Declarations
            list.Add((d.VariableName.Value, TypeFrom(d.DataType)))
        Next
        Return list
    End Function

    Public Shared Function TypeFrom(dt As DataTypeReference) As SqlType
        Dim sd = TryCast(dt, SqlDataTypeReference)
        If sd Is Nothing Then Return SqlType.Parse(CType(dt, DataTypeReference).Name.BaseIdentifier.Value)
        Dim name = sd.SqlDataTypeOption.ToString().ToLowerInvariant()
        If sd.Parameters.Count > 0 Then
            name &= "(" & String.Join(",", sd.Parameters.Select(Function(p) If(TypeOf p Is MaxLiteral, "max", p.Value))) & ")"
        End If
        Return SqlType.Parse(name)
    End Function

    ' ---------------------------------------------------------------- running batches

    ''' <summary>Runs a batch (or several, separated by GO) with the given parameters.</summary>
    Public Sub Execute(text As String, params As Dictionary(Of String, (SqlType, Object)), output As IResults)
        LastBatchFailed = False
        results = output
        Try
            Dim script = Parse(text)
            For Each batch In script.Batches
                vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
                If params IsNot Nothing Then
                    For Each p In params
                        vars(p.Key) = New Variable With {.Type = p.Value.Item1, .Value = p.Value.Item2}
                    Next
                End If
                ' Any error stops the rest of the text, whereas in SQL Server many runtime errors,
                ' such as a constraint violation, end only the statement and the batch goes on.
                For Each s In batch.Statements
                    If RunStatement(s) = Flow.Return Then Exit For
                Next
            Next
        Catch
            LastBatchFailed = True
            Throw
        End Try
    End Sub

    Private Enum Flow
        Normal
        Break
        [Continue]
        [Return]
    End Enum

    Private Function RunStatements(list As IList(Of TSqlStatement)) As Flow
        For Each s In list
            Dim f = RunStatement(s)
            If f <> Flow.Normal Then Return f
        Next
        Return Flow.Normal
    End Function

    Private Function RunStatement(s As TSqlStatement) As Flow
        Select Case True
            Case TypeOf s Is BeginEndBlockStatement
                Return RunStatements(CType(s, BeginEndBlockStatement).StatementList.Statements)
            Case TypeOf s Is IfStatement
                Dim st = CType(s, IfStatement)
                If Condition(st.Predicate) Then
                    Return RunStatement(st.ThenStatement)
                ElseIf st.ElseStatement IsNot Nothing Then
                    Return RunStatement(st.ElseStatement)
                End If
            Case TypeOf s Is WhileStatement
                Dim st = CType(s, WhileStatement)
                Dim guard = 0
                While Condition(st.Predicate)
                    guard += 1
                    ' SQL Server puts no cap on WHILE iterations, but this stub fails after ten
                    ' million.
                    If guard > 10000000 Then Throw New TsqlException("WHILE loop did not end.")
                    Dim f = RunStatement(st.Statement)
                    If f = Flow.Break Then Exit While
                    If f = Flow.Return Then Return f
                End While
            Case TypeOf s Is BreakStatement
                Return Flow.Break
            Case TypeOf s Is ContinueStatement
                Return Flow.Continue
            Case TypeOf s Is ReturnStatement
                Return Flow.Return
            Case TypeOf s Is DeclareVariableStatement
                For Each d In CType(s, DeclareVariableStatement).Declarations
                    Dim name = d.VariableName.Value
                    ' The check runs each time the DECLARE runs, so a DECLARE inside a WHILE body
                    ' fails on the second pass, which SQL Server allows.
                    If vars.ContainsKey(name) Then Throw New TsqlException($"The variable name '{name}' has already been declared. Variable names must be unique within a query batch or stored procedure.", 134)
                    Dim v As New Variable With {.Type = TypeFrom(d.DataType)}
                    vars(name) = v
                    If d.Value IsNot Nothing Then Assign(v, Evaluate(d.Value))
                Next
            Case TypeOf s Is SetVariableStatement
                Dim st = CType(s, SetVariableStatement)
                Dim v = GetVariable(st.Variable.Name)
                Dim value = Evaluate(st.Expression)
                If st.AssignmentKind <> AssignmentKind.Equals Then
                    Dim op = st.AssignmentKind.ToString().Replace("Equals", "")
                    value = Evaluate(New BinaryExpression With {.FirstExpression = st.Variable, .SecondExpression = st.Expression, .BinaryExpressionType = [Enum].Parse(Of BinaryExpressionType)(op)})
                End If
                Assign(v, value)
            Case TypeOf s Is SelectStatement
                RunSelect(CType(s, SelectStatement))
            Case TypeOf s Is InsertStatement
                RunInsert(CType(s, InsertStatement).InsertSpecification)
            Case TypeOf s Is UpdateStatement
                RunUpdate(CType(s, UpdateStatement).UpdateSpecification)
            Case TypeOf s Is DeleteStatement
                RunDelete(CType(s, DeleteStatement).DeleteSpecification)
            Case TypeOf s Is CreateTableStatement
                CreateTable(CType(s, CreateTableStatement))
            Case TypeOf s Is DropTableStatement
                Dim st = CType(s, DropTableStatement)
                For Each o In st.Objects
                    Dim t = FindTable(o)
                    If t Is Nothing Then
                        If st.IsIfExists Then Continue For
                        Throw New TsqlException($"Cannot drop the table '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission.", 3701)
                    End If
                    ' Triggers kept for the table stay registered under its name, so a table
                    ' created again with that name fires them, whereas SQL Server drops a table's
                    ' triggers along with it.
                    Run($"DROP TABLE {t.SqlName}")
                    SchemaChanged()
                Next
            Case TypeOf s Is TruncateTableStatement
                ' TRUNCATE runs as a plain DELETE, so the identity counter is not reset to its
                ' seed as it is in SQL Server.
                Run($"DELETE FROM {RequireTable(CType(s, TruncateTableStatement).TableName).SqlName}")
            Case TypeOf s Is CreateIndexStatement
                Dim st = CType(s, CreateIndexStatement)
                Dim t = RequireTable(st.OnName)
                Run($"CREATE {If(st.Unique, "UNIQUE ", "")}INDEX {t.Schema}.{Qn(t.Name & "_" & st.Name.Value)} ON {Qn(t.Name)} ({String.Join(", ", st.Columns.Select(Function(c) Qn(c.Column.MultiPartIdentifier.Identifiers.Last().Value)))})")
            Case TypeOf s Is CreateFunctionStatement
                CreateFunction(CType(s, CreateFunctionStatement))
            Case TypeOf s Is CreateTriggerStatement
                CreateTrigger(CType(s, CreateTriggerStatement))
            Case TypeOf s Is DeclareCursorStatement
                Dim st = CType(s, DeclareCursorStatement)
                Dim name = st.Name.Value
                If cursors.ContainsKey(name) Then Throw New TsqlException($"A cursor with the name '{name}' already exists.", 16915)
                cursors(name) = New CursorState With {.Definition = st.CursorDefinition.Select}
            Case TypeOf s Is OpenCursorStatement
                OpenCursor(GetCursor(CType(s, OpenCursorStatement).Cursor))
            Case TypeOf s Is FetchCursorStatement
                Fetch(CType(s, FetchCursorStatement))
            Case TypeOf s Is CloseCursorStatement
                Dim c = GetCursor(CType(s, CloseCursorStatement).Cursor)
                If Not c.IsOpen Then Throw New TsqlException("The cursor is not open.", 16917)
                c.IsOpen = False : c.Rows = Nothing
            Case TypeOf s Is DeallocateCursorStatement
                Dim c = CType(s, DeallocateCursorStatement).Cursor
                GetCursor(c)
                cursors.Remove(c.Name.Value)
            Case TypeOf s Is SetRowCountStatement
                ' The limit applies only to SELECT results and to SELECT @v = reads, whereas SQL
                ' Server's SET ROWCOUNT also limits INSERT, UPDATE and DELETE.
                rowLimit = CLng(Evaluate(CType(s, SetRowCountStatement).NumberRows).Item2)
            ' PRINT sends no message and SET IDENTITY_INSERT has no effect, so explicit identity
            ' values go in whether it is ON or not, whereas SQL Server sends PRINT text to the
            ' client and rejects such inserts while it is OFF.
            Case TypeOf s Is PredicateSetStatement, TypeOf s Is SetTransactionIsolationLevelStatement, TypeOf s Is SetIdentityInsertStatement, TypeOf s Is PrintStatement
                ' Session options and messages: nothing to do here.
            Case TypeOf s Is BeginTransactionStatement
                If tranCount = 0 Then Run("BEGIN")
                tranCount += 1
            Case TypeOf s Is CommitTransactionStatement
                ' COMMIT or ROLLBACK with no open transaction is silently ignored here, whereas
                ' SQL Server raises errors 3902 and 3903.
                If tranCount = 1 Then Run("COMMIT")
                tranCount = Math.Max(0, tranCount - 1)
            Case TypeOf s Is RollbackTransactionStatement
                If tranCount > 0 Then Run("ROLLBACK")
                tranCount = 0
            Case TypeOf s Is UseStatement
                Dim name = CType(s, UseStatement).DatabaseName.Value
                currentDb = DatabaseSchema(name)
            Case TypeOf s Is CreateDatabaseStatement
                Dim name = CType(s, CreateDatabaseStatement).DatabaseName.Value
                ' An existing database file is not an error here, whereas SQL Server rejects
                ' CREATE DATABASE for a name that already exists.
                If Not File.Exists(Path.Combine(DataDir, name.ToLowerInvariant() & ".sqlite")) Then Attach(name)
            Case Else
                Throw New TsqlException($"This server does not run {s.GetType().Name} statements.", 50000)
        End Select
        Return Flow.Normal
    End Function

    Private Function DatabaseSchema(name As String) As String
        If name.Equals(Catalog, StringComparison.OrdinalIgnoreCase) Then Return "main"
        If name.Equals("tempdb", StringComparison.OrdinalIgnoreCase) Then Return "temp"
        Dim lower = name.ToLowerInvariant()
        Dim attached = Query("PRAGMA database_list").Any(Function(r) CStr(r(1)) = lower)
        If Not attached Then
            If Not File.Exists(Path.Combine(DataDir, lower & ".sqlite")) Then Throw New TsqlException($"Database '{name}' does not exist.", 911)
            Attach(lower)
        End If
        Return Qn(lower)
    End Function

    Private Sub SchemaChanged()
        Threading.Interlocked.Increment(ddlVersion)
        tableCache.Clear()
    End Sub

    Private Function GetVariable(name As String) As Variable
        Dim v As Variable = Nothing
        If Not vars.TryGetValue(name, v) Then Throw New TsqlException($"Must declare the scalar variable ""{name}"".", 137)
        Return v
    End Function

    Private Sub Assign(v As Variable, value As (SqlType, Object))
        v.Value = ConvertValue(value.Item2, value.Item1, v.Type)
    End Sub

    ''' <summary>Evaluates a scalar expression that has no FROM: SELECT expr.</summary>
    Private Function Evaluate(e As ScalarExpression) As (SqlType, Object)
        Dim t = Expr(e, New Scope())
        Return (t.Type, Scalar("SELECT " & t.Sql))
    End Function

    Private Function Condition(b As BooleanExpression) As Boolean
        Dim sql = Bool(b, New Scope())
        Dim v = Scalar($"SELECT CASE WHEN {sql} THEN 1 ELSE 0 END")
        Return CLng(v) = 1
    End Function

    ' ---------------------------------------------------------------- SELECT

    Private Sub RunSelect(s As SelectStatement)
        Dim spec = TryCast(s.QueryExpression, QuerySpecification)
        If spec IsNot Nothing AndAlso spec.SelectElements.Any(Function(e) TypeOf e Is SelectSetVariable) Then
            ' SELECT @a = x, @b = y [FROM ...]: each row assigns in turn, so the last row wins; no
            ' row leaves the variables as they were.
            Dim q = TranslateSpec(spec, New Scope(), Nothing, False, True)
            Dim rows = Query(q.Sql, rowLimit)
            Dim targets = spec.SelectElements.Cast(Of SelectSetVariable)().ToList()
            For Each r In rows
                For i = 0 To targets.Count - 1
                    Dim v = GetVariable(targets(i).Variable.Name)
                    Assign(v, (q.Columns(i).Type, r(i)))
                Next
            Next
            rowCountVar = rows.Count
            Return
        End If
        Dim tq = TranslateQuery(s.QueryExpression, New Scope())
        If s.Into IsNot Nothing Then
            Dim target = TargetName(s.Into)
            If FindTable(s.Into) IsNot Nothing Then Throw New TsqlException($"There is already an object named '{s.Into.BaseIdentifier.Value}' in the database.", 2714)
            ' An unnamed column becomes col plus its position, whereas SQL Server refuses SELECT
            ' INTO when a column has no name.
            Dim cols = tq.Columns.Select(Function(c, i) Qn(If(c.Name = "", "col" & i, c.Name)) & " " & ColumnDecl(c.Type)).ToList()
            Run($"CREATE {If(target.Item1 = "temp", "TEMP ", "")}TABLE {target.Item1}.{Qn(target.Item2)} ({String.Join(", ", cols)})")
            SchemaChanged()
            Dim n = Run($"INSERT INTO {target.Item1}.{Qn(target.Item2)} {tq.Sql}")
            rowCountVar = n
            results.Done(n, True)
            Return
        End If
        Dim data = Query(tq.Sql, rowLimit)
        rowCountVar = data.Count
        results.Rows(tq.Columns, data)
        results.Done(data.Count, True, True)
    End Sub

    Private Function ColumnDecl(t As SqlType) As String
        If t.Name = "null" OrElse t.Name = "bool" Then Return "int"
        Return t.Declared() & If(t.IsString, " COLLATE TSQL", "")
    End Function

    ' ---------------------------------------------------------------- cursors

    Private Function GetCursor(id As CursorId) As CursorState
        Dim c As CursorState = Nothing
        If Not cursors.TryGetValue(id.Name.Value, c) Then Throw New TsqlException($"A cursor with the name '{id.Name.Value}' does not exist.", 16916)
        Return c
    End Function

    Private Sub OpenCursor(c As CursorState)
        If c.IsOpen Then Throw New TsqlException("The cursor is already open.", 16905)
        Dim spec = TryCast(c.Definition.QueryExpression, QuerySpecification)
        Dim updatable = spec IsNot Nothing AndAlso spec.UniqueRowFilter <> UniqueRowFilter.Distinct AndAlso spec.GroupByClause Is Nothing AndAlso spec.FromClause IsNot Nothing AndAlso spec.FromClause.TableReferences.Count = 1 AndAlso TypeOf spec.FromClause.TableReferences(0) Is NamedTableReference
        Dim q As Translated
        If updatable Then
            q = TranslateSpec(spec, New Scope(), c.Definition.QueryExpression.OrderByClause, True, False)
            c.Table = RequireTable(CType(spec.FromClause.TableReferences(0), NamedTableReference).SchemaObject).SqlName
        Else
            q = TranslateQuery(c.Definition.QueryExpression, New Scope())
        End If
        ' The rows are read once at OPEN, so later changes to the table are not seen through the
        ' cursor, whereas a SQL Server cursor declared without STATIC, KEYSET or FAST_FORWARD is
        ' dynamic.
        Dim rows = Query(q.Sql)
        c.Columns = q.Columns
        If updatable Then
            c.RowIds = rows.Select(Function(r) CLng(r(r.Length - 1))).ToList()
        End If
        c.Rows = rows
        c.Position = -1
        c.IsOpen = True
    End Sub

    Private Sub Fetch(s As FetchCursorStatement)
        Dim c = GetCursor(s.Cursor)
        If Not c.IsOpen Then Throw New TsqlException("The cursor is not open.", 16917)
        ' The FETCH orientation is ignored, so every FETCH moves to the next row, whereas SQL
        ' Server also runs PRIOR, FIRST, LAST, ABSOLUTE and RELATIVE on scrollable cursors.
        c.Position += 1
        If c.Position >= c.Rows.Count Then
            c.Position = c.Rows.Count
            fetchStatus = -1
            Return
        End If
        fetchStatus = 0
        Dim row = c.Rows(c.Position)
        For i = 0 To s.IntoVariables.Count - 1
            Assign(GetVariable(s.IntoVariables(i).Name), (c.Columns(i).Type, row(i)))
        Next
    End Sub

    Private Function CurrentRowId(id As CursorId) As Long
        Dim c = GetCursor(id)
        If Not c.IsOpen OrElse c.RowIds Is Nothing OrElse c.Position < 0 OrElse c.Position >= c.Rows.Count Then Throw New TsqlException("The cursor is READ ONLY or not positioned on a row.", 16929)
        Return c.RowIds(c.Position)
    End Function

    ' ---------------------------------------------------------------- DML

    Private Sub RunInsert(spec As InsertSpecification)
        Dim target = RequireTable(CType(spec.Target, NamedTableReference).SchemaObject)
        Dim cols As List(Of ResultColumn)
        If spec.Columns.Count > 0 Then
            cols = spec.Columns.Select(Function(c) FindColumn(target, c.MultiPartIdentifier.Identifiers.Last().Value)).ToList()
        Else
            cols = target.Columns.Where(Function(c) c.Name <> target.Identity).ToList()
        End If
        Dim colList = String.Join(", ", cols.Select(Function(c) Qn(c.Name)))
        Dim sql As String
        Select Case True
            Case TypeOf spec.InsertSource Is ValuesInsertSource
                Dim rows As New List(Of String)
                For Each rv In CType(spec.InsertSource, ValuesInsertSource).RowValues
                    If rv.ColumnValues.Count <> cols.Count Then Throw New TsqlException("Column name or number of supplied values does not match table definition.", 213)
                    rows.Add("(" & String.Join(", ", rv.ColumnValues.Select(Function(v, i) Coerce(Expr(v, New Scope()), cols(i).Type).Sql)) & ")")
                Next
                sql = $"INSERT INTO {target.SqlName} ({colList}) VALUES {String.Join(", ", rows)}"
            Case TypeOf spec.InsertSource Is SelectInsertSource
                Dim q = TranslateQuery(CType(spec.InsertSource, SelectInsertSource).Select, New Scope())
                If q.Columns.Count <> cols.Count Then Throw New TsqlException("Column name or number of supplied values does not match table definition.", 213)
                Dim conv = String.Join(", ", cols.Select(Function(c, i) Coerce(New TExpr("q." & Qn("c" & i), q.Columns(i).Type), c.Type).Sql))
                sql = $"WITH q({String.Join(", ", q.Columns.Select(Function(c, i) Qn("c" & i)))}) AS ({q.Sql}) INSERT INTO {target.SqlName} ({colList}) SELECT {conv} FROM q"
            Case Else
                Throw New TsqlException("This server runs INSERT with VALUES or SELECT only.")
        End Select
        Dim n = Run(sql)
        If target.Identity IsNot Nothing Then lastIdentity = Scalar("SELECT last_insert_rowid()")
        rowCountVar = n
        results.Done(n, True)
        FireTriggers(target, TriggerActionType.Insert)
    End Sub

    Private Sub RunUpdate(spec As UpdateSpecification)
        If spec.FromClause IsNot Nothing Then Throw New TsqlException("This server runs UPDATE without FROM only.")
        Dim target = RequireTable(CType(spec.Target, NamedTableReference).SchemaObject)
        Dim scope As New Scope()
        scope.Sources.Add(New Source With {.Alias = target.Name, .Columns = target.Columns})
        Dim sets As New List(Of String)
        For Each c In spec.SetClauses
            Dim a = CType(c, AssignmentSetClause)
            Dim col = FindColumn(target, a.Column.MultiPartIdentifier.Identifiers.Last().Value)
            sets.Add(Qn(col.Name) & " = " & Coerce(Expr(a.NewValue, scope), col.Type).Sql)
        Next
        Dim sql = $"UPDATE {target.SqlName} SET {String.Join(", ", sets)}"
        sql &= WhereOf(spec.WhereClause, scope)
        Dim n = Run(sql)
        rowCountVar = n
        results.Done(n, True)
        FireTriggers(target, TriggerActionType.Update)
    End Sub

    Private Function WhereOf(w As WhereClause, scope As Scope) As String
        If w Is Nothing Then Return ""
        If w.Cursor IsNot Nothing Then Return " WHERE rowid = " & CurrentRowId(w.Cursor)
        Return " WHERE " & Bool(w.SearchCondition, scope)
    End Function

    Private Sub RunDelete(spec As DeleteSpecification)
        Dim named = CType(spec.Target, NamedTableReference)
        Dim sql As String
        If spec.FromClause Is Nothing Then
            Dim target = RequireTable(named.SchemaObject)
            Dim scope As New Scope()
            scope.Sources.Add(New Source With {.Alias = target.Name, .Columns = target.Columns})
            sql = $"DELETE FROM {target.SqlName}" & WhereOf(spec.WhereClause, scope)
        Else
            ' DELETE x FROM a x, b WHERE ...: the rows of x that the join finds.
            Dim scope As New Scope()
            Dim from = FromSql(spec.FromClause, spec.WhereClause?.SearchCondition, scope)
            Dim name = named.SchemaObject.BaseIdentifier.Value
            Dim src = scope.Sources.FirstOrDefault(Function(x) x.Alias.Equals(name, StringComparison.OrdinalIgnoreCase))
            If src Is Nothing Then Throw New TsqlException($"Invalid object name '{name}'.", 208)
            sql = $"DELETE FROM {src.Table.SqlName} WHERE rowid IN (SELECT {Qn(src.Alias)}.rowid FROM {from.Item1}{If(from.Item2 = "", "", " WHERE " & from.Item2)})"
        End If
        ' No triggers are fired for DELETE, unlike INSERT and UPDATE here and unlike SQL Server,
        ' where AFTER DELETE triggers run.
        Dim n = Run(sql)
        rowCountVar = n
        results.Done(n, True)
    End Sub

    ' ---------------------------------------------------------------- DDL

    Private Function TargetName(name As SchemaObjectName) As (String, String)
        Dim baseName = name.BaseIdentifier.Value
        If baseName.StartsWith("#") Then Return ("temp", baseName)
        Dim db = name.DatabaseIdentifier?.Value
        Return (If(db Is Nothing, currentDb, DatabaseSchema(db)), baseName)
    End Function

    Private Sub CreateTable(s As CreateTableStatement)
        Dim target = TargetName(s.SchemaObjectName)
        If FindTable(s.SchemaObjectName) IsNot Nothing Then Throw New TsqlException($"There is already an object named '{target.Item2}' in the database.", 2714)
        Dim parts As New List(Of String)
        Dim hasIdentity = s.Definition.ColumnDefinitions.Any(Function(c) c.IdentityOptions IsNot Nothing)
        For Each c In s.Definition.ColumnDefinitions
            Dim t = TypeFrom(c.DataType)
            Dim d = Qn(c.ColumnIdentifier.Value) & " "
            If c.IdentityOptions IsNot Nothing Then
                d &= "INTEGER PRIMARY KEY AUTOINCREMENT"
            Else
                d &= ColumnDecl(t)
                For Each k In c.Constraints
                    If TypeOf k Is NullableConstraintDefinition AndAlso Not CType(k, NullableConstraintDefinition).Nullable Then d &= " NOT NULL"
                    If TypeOf k Is UniqueConstraintDefinition Then
                        d &= If(CType(k, UniqueConstraintDefinition).IsPrimaryKey AndAlso Not hasIdentity, " PRIMARY KEY", " UNIQUE")
                    End If
                Next
                If c.DefaultConstraint IsNot Nothing Then d &= " DEFAULT (" & Coerce(Expr(c.DefaultConstraint.Expression, New Scope()), t).Sql & ")"
            End If
            parts.Add(d)
        Next
        For Each k In s.Definition.TableConstraints
            Dim u = TryCast(k, UniqueConstraintDefinition)
            ' Only PRIMARY KEY and UNIQUE constraints are kept, here and in the column loop above,
            ' so CHECK and FOREIGN KEY constraints, which SQL Server enforces, are dropped without
            ' an error.
            If u Is Nothing Then Continue For
            Dim cols = String.Join(", ", u.Columns.Select(Function(c) Qn(c.Column.MultiPartIdentifier.Identifiers.Last().Value)))
            parts.Add(If(u.IsPrimaryKey AndAlso Not hasIdentity, "PRIMARY KEY", "UNIQUE") & " (" & cols & ")")
        Next
        Run($"CREATE {If(target.Item1 = "temp", "TEMP ", "")}TABLE {target.Item1}.{Qn(target.Item2)} ({String.Join(", ", parts)})")
        SchemaChanged()
    End Sub

    Private Sub CreateFunction(s As CreateFunctionStatement)
        Dim body = s.StatementList?.Statements
        Dim ret = If(body IsNot Nothing AndAlso body.Count = 1, TryCast(body(0), ReturnStatement), Nothing)
        If ret Is Nothing AndAlso body IsNot Nothing AndAlso body.Count = 1 AndAlso TypeOf body(0) Is BeginEndBlockStatement Then
            Dim inner = CType(body(0), BeginEndBlockStatement).StatementList.Statements
            If inner.Count = 1 Then ret = TryCast(inner(0), ReturnStatement)
        End If
        If ret Is Nothing OrElse TypeOf s.ReturnType IsNot ScalarFunctionReturnType Then Throw New TsqlException("This server takes scalar functions whose body is a single RETURN expression.")
        Dim f As New UserFunction With {
            .Parameters = s.Parameters.Select(Function(p) (p.VariableName.Value, TypeFrom(p.DataType))).ToList(),
            .ReturnType = TypeFrom(CType(s.ReturnType, ScalarFunctionReturnType).DataType),
            .Body = ret.Expression}
        SyncLock Functions
            Functions(s.Name.BaseIdentifier.Value) = f
        End SyncLock
        Keep(s.Name.BaseIdentifier.Value, s)
    End Sub

    Private Sub CreateTrigger(s As CreateTriggerStatement)
        If s.TriggerType = TriggerType.InsteadOf Then Throw New TsqlException("INSTEAD OF triggers are not run by this server.")
        Dim t = RequireTable(s.TriggerObject.Name)
        SyncLock Triggers
            Dim list As List(Of CreateTriggerStatement) = Nothing
            If Not Triggers.TryGetValue(t.SqlName, list) Then list = New List(Of CreateTriggerStatement) : Triggers(t.SqlName) = list
            list.RemoveAll(Function(x) x.Name.BaseIdentifier.Value.Equals(s.Name.BaseIdentifier.Value, StringComparison.OrdinalIgnoreCase))
            list.Add(s)
        End SyncLock
        Keep(s.Name.BaseIdentifier.Value, s)
    End Sub

    ''' <summary>Runs a table's AFTER triggers for one statement, as SQL Server does (once per statement;
    ''' the inserted and deleted tables are not kept).</summary>
    Private Sub FireTriggers(t As TableInfo, action As TriggerActionType)
        Dim list As List(Of CreateTriggerStatement) = Nothing
        SyncLock Triggers
            If Not Triggers.TryGetValue(t.SqlName, list) Then Return
            list = list.Where(Function(x) x.TriggerActions.Any(Function(a) a.TriggerActionType = action)).ToList()
        End SyncLock
        Dim saved = vars, savedCount = rowCountVar, savedResults = results
        Try
            results = New NoResults()
            For Each trig In list
                vars = New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
                RunStatements(trig.StatementList.Statements)
            Next
        Finally
            vars = saved : rowCountVar = savedCount : results = savedResults
        End Try
    End Sub

    ''' <summary>Keeps a function's or trigger's definition in the database, so a server started again
    ''' on the same folder has it.</summary>
    Private Sub Keep(name As String, s As TSqlFragment)
        Run("CREATE TABLE IF NOT EXISTS main.__functions (name TEXT PRIMARY KEY, definition TEXT)")
        Dim text = String.Join("", s.ScriptTokenStream.Skip(s.FirstTokenIndex).Take(s.LastTokenIndex - s.FirstTokenIndex + 1).Select(Function(t) t.Text))
        Run($"INSERT OR REPLACE INTO main.__functions VALUES ({Lit(name)}, {Lit(text)})")
    End Sub

    Public Sub LoadFunctions()
        If Query("SELECT name FROM main.sqlite_master WHERE name = '__functions'").Count = 0 Then Return
        For Each r In Query("SELECT definition FROM main.__functions")
            Execute(CStr(r(0)), Nothing, New NoResults())
        Next
    End Sub

    Private Function GetFunction(name As String) As UserFunction
        SyncLock Functions
            Dim f As UserFunction = Nothing
            Return If(Functions.TryGetValue(name, f), f, Nothing)
        End SyncLock
    End Function

    ' ---------------------------------------------------------------- tables

    Private Function FindTable(name As SchemaObjectName) As TableInfo
        Dim t = TargetName(name)
        Return LoadTable(t.Item1, t.Item2)
    End Function

    Private Function RequireTable(name As SchemaObjectName) As TableInfo
        Dim t = FindTable(name)
        If t Is Nothing Then Throw New TsqlException($"Invalid object name '{name.BaseIdentifier.Value}'.", 208)
        Return t
    End Function

    Private Function LoadTable(schema As String, name As String) As TableInfo
        If cacheVersion <> ddlVersion Then tableCache.Clear() : cacheVersion = ddlVersion
        Dim key = schema & "." & name
        Dim info As TableInfo = Nothing
        If tableCache.TryGetValue(key, info) Then Return info
        Dim rows = Query($"PRAGMA {schema}.table_info({Qn(name)})")
        If rows.Count = 0 Then Return Nothing
        info = New TableInfo With {.Schema = schema, .Name = name}
        For Each r In rows
            Dim decl = CStr(If(r(2), ""))
            If decl = "INTEGER" AndAlso CLng(r(5)) = 1 Then info.Identity = CStr(r(1))
            info.Columns.Add(New ResultColumn(CStr(r(1)), SqlType.Parse(decl)))
        Next
        tableCache(key) = info
        Return info
    End Function

    Private Shared Function FindColumn(t As TableInfo, name As String) As ResultColumn
        Dim c = t.Columns.FirstOrDefault(Function(x) x.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
        If c Is Nothing Then Throw New TsqlException($"Invalid column name '{name}'.", 207)
        Return c
    End Function

    Private Function ObjectId(name As String) As Object
        Dim parts = name.Split("."c)
        Dim baseName = parts.Last().Trim("["c, "]"c)
        Dim schema As String
        If baseName.StartsWith("#") Then
            schema = "temp"
        ElseIf parts.Length >= 3 AndAlso parts(0) <> "" Then
            If Not parts(0).Equals(Catalog, StringComparison.OrdinalIgnoreCase) AndAlso Not File.Exists(Path.Combine(DataDir, parts(0).ToLowerInvariant() & ".sqlite")) Then Return Nothing
            schema = DatabaseSchema(parts(0))
        Else
            schema = currentDb
        End If
        Dim master = If(schema = "temp", "temp.sqlite_master", schema & ".sqlite_master")
        Dim r = Query($"SELECT rowid FROM {master} WHERE type = 'table' AND name = {Lit(baseName)} COLLATE NOCASE")
        If r.Count > 0 Then Return r(0)(0)
        ' Every user function gives the same id, 1, and a table's id is its SQLite row number
        ' within one database, whereas SQL Server's OBJECT_ID gives each object its own id.
        If GetFunction(baseName) IsNot Nothing Then Return 1L
        Return Nothing
    End Function
End Class
