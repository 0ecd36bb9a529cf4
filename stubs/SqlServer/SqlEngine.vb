' Part of a stand-in for SQL Server used for development and tests: runs T-SQL batches against
' a SQLite file. TSqlRewriter.vb turns each statement into SQLite SQL, TSqlFunctions.vb supplies
' the T-SQL built-ins; this file handles variables, IF, errors and the typing of result columns.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class SqlColumn
    Public Name As String
    Public TypeName As String      ' one of "int", "bigint", "float", "bit", "nvarchar", "varbinary"
End Class

Public Class SqlResult
    Public Columns As List(Of SqlColumn)   ' Nothing when the statement returns no result set
    Public Rows As List(Of Object())       ' values: Nothing for NULL, Integer, Long, Double, Boolean, String, Byte()
    Public RowCount As Integer             ' rows returned, or rows affected; -1 when not applicable
    Public ErrorNumber As Integer          ' 0 = no error
    Public ErrorMessage As String          ' Nothing = no error; an error result ends the list
End Class

Public Class SqlEngine
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly conn As SqliteConnection
    Private ReadOnly gate As New Object()

    Private Class Var
        Public TypeName As String = "", Len As Integer = -1, Value As Object
    End Class

    Public Sub New(dataFile As String, scripts As IEnumerable(Of String))
        TSql.Register()
        Dim isNew = dataFile = ":memory:" OrElse Not File.Exists(dataFile)
        conn = New SqliteConnection("Data Source=" & dataFile)
        conn.Open()
        If Not isNew OrElse scripts Is Nothing Then Return
        For Each script In scripts
            For Each batch In Regex.Split(script, "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Dim t = TSqlRewriter.Lex(batch)
                ' fn_find and fn_split are built into the engine; their T-SQL bodies are for a real server
                If t.Count = 0 OrElse (t.Count > 1 AndAlso t(0).Up() = "CREATE" AndAlso t(1).Up() = "FUNCTION") Then Continue For
                For Each r In Execute(batch, Nothing)
                    If r.ErrorMessage IsNot Nothing Then Console.Error.WriteLine("SqlEngine script error " & r.ErrorNumber & ": " & r.ErrorMessage)
                Next
            Next
        Next
    End Sub

    Public Function Execute(batch As String, parameters As IDictionary(Of String, Object)) As List(Of SqlResult)
        Dim results As New List(Of SqlResult)
        SyncLock gate
            Dim vars As New Dictionary(Of String, Var)(StringComparer.OrdinalIgnoreCase)
            If parameters IsNot Nothing Then
                For Each p In parameters
                    vars(If(p.Key.StartsWith("@"), "", "@") & p.Key) = New Var With {.Value = p.Value}
                Next
            End If
            Dim rw As New TSqlRewriter()
            Try
                For Each st In TSqlRewriter.Split(TSqlRewriter.Lex(batch))
                    RunStmt(st.Toks, st.Body, vars, rw, results)
                Next
            Catch ex As TSqlError
                results.Add(New SqlResult With {.ErrorNumber = ex.Number, .ErrorMessage = ex.Message, .RowCount = -1})
            Catch ex As Exception     ' a statement the rewriter cannot read
                results.Add(New SqlResult With {.ErrorNumber = 102, .ErrorMessage = "Incorrect syntax: " & ex.Message, .RowCount = -1})
            End Try
        End SyncLock
        Return results
    End Function

    Private Sub RunStmt(t As List(Of Tok), body As Integer, vars As Dictionary(Of String, Var), rw As TSqlRewriter, results As List(Of SqlResult))
        Dim head = t(0).Up()
        Select Case head
            Case "DECLARE"   ' DECLARE @a type [= expr] [, ...]
                For Each d In TSqlRewriter.Args(t.GetRange(1, t.Count - 1))
                    Dim j = If(d.Count > 1 AndAlso IsW(d(1), "AS"), 2, 1)
                    Dim v As New Var With {.TypeName = d(j).Text.ToLowerInvariant(), .Len = TSqlRewriter.TypeLen(d.Skip(j).ToList(), 1)}
                    vars(d(0).Text) = v
                    Dim eq = d.FindIndex(Function(x) TSqlRewriter.IsO(x, "="))
                    If eq > 0 Then v.Value = Coerce(Eval(d.Skip(eq + 1).ToList(), vars, rw), v)
                Next
            Case "SET"       ' SET @a = expr; SET options are accepted and ignored
                If t.Count > 2 AndAlso t(1).Text.StartsWith("@") AndAlso TSqlRewriter.IsO(t(2), "=") Then
                    Dim v As Var = Nothing
                    If Not vars.TryGetValue(t(1).Text, v) Then Throw Undeclared(t(1).Text)
                    v.Value = Coerce(Eval(t.Skip(3).ToList(), vars, rw), v)
                End If
            Case "IF"        ' IF condition statement
                If body < 0 Then Throw New TSqlError(102, "Incorrect syntax near 'IF'.")
                Dim cond = New List(Of Tok) From {New Tok("w"c, "CASE"), New Tok("w"c, "WHEN")}
                cond.AddRange(t.GetRange(1, body - 1))
                cond.AddRange(TSqlRewriter.Lex("THEN 1 ELSE 0 END"))
                If Convert.ToInt64(Eval(cond, vars, rw)) = 1 Then RunStmt(t.Skip(body).ToList(), -1, vars, rw, results)
            ' USE and PRINT do nothing here, unlike SQL Server. The database is not switched, and
            ' no message reaches the client.
            Case "USE", "PRINT"
            Case Else
                ' CREATE FUNCTION and CREATE PROCEDURE are skipped without an error, so the object
                ' never exists, whereas SQL Server would create it.
                If head = "CREATE" AndAlso t.Count > 1 AndAlso (t(1).Up() = "FUNCTION" OrElse t(1).Up() = "PROCEDURE") Then Return
                Dim s = Subst(t, vars)
                If head = "SELECT" Then s = TSqlRewriter.NameColumns(s)
                Dim res = Run(If(head = "CREATE" AndAlso IsW(t(1), "TABLE"), rw.RwCreateTable(s), rw.Rw(s)), head)
                results.Add(res)
                If head = "INSERT" AndAlso res.RowCount > 0 Then
                    Using cmd As New SqliteCommand("SELECT last_insert_rowid()", conn)
                        rw.ScopeIdentity = cmd.ExecuteScalar()
                    End Using
                End If
        End Select
    End Sub

    Private Shared Function IsW(k As Tok, s As String) As Boolean
        Return TSqlRewriter.IsW(k, s)
    End Function

    Private Shared Function Undeclared(name As String) As TSqlError
        Return New TSqlError(137, "Must declare the scalar variable """ & name & """.")
    End Function

    ''' <summary>Puts the values of @variables and @parameters into the statement as literals.</summary>
    Private Shared Function Subst(t As List(Of Tok), vars As Dictionary(Of String, Var)) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each k In t
            If k.Kind = "w"c AndAlso k.Text.StartsWith("@") AndAlso Not k.Text.StartsWith("@@") Then
                Dim v As Var = Nothing
                If Not vars.TryGetValue(k.Text, v) Then Throw Undeclared(k.Text)
                r.Add(Literal(v.Value))
            Else
                r.Add(k)
            End If
        Next
        Return r
    End Function

    Private Shared Function Literal(v As Object) As Tok
        If TSql.IsNull(v) Then Return New Tok("w"c, "NULL")
        If TypeOf v Is String OrElse TypeOf v Is Char OrElse TypeOf v Is Guid Then Return New Tok("s"c, v.ToString())
        If TypeOf v Is Boolean Then Return New Tok("n"c, If(CBool(v), "1", "0"))
        If TypeOf v Is DateTime Then Return New Tok("s"c, CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Inv))
        If TypeOf v Is Byte() Then Return New Tok("w"c, "X'" & BitConverter.ToString(CType(v, Byte())).Replace("-", "") & "'")
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return New Tok("n"c, CDbl(v).ToString("R", Inv))
        Return New Tok("n"c, Convert.ToString(v, Inv))
    End Function

    ''' <summary>Assignment to a declared variable: character types are cut to their length.</summary>
    Private Shared Function Coerce(v As Object, d As Var) As Object
        If v Is Nothing Then Return Nothing
        Dim n = d.TypeName
        If n.Contains("char") OrElse n.Contains("text") Then
            Dim s = TSql.Str(v)
            Return If(d.Len >= 0 AndAlso s.Length > d.Len, s.Substring(0, d.Len), s)
        End If
        Try
            If n.Contains("int") Then Return CLng(Math.Truncate(Convert.ToDouble(v, Inv)))
            ' decimal, numeric, money and smallmoney variables hold a Double here. They therefore
            ' lose the exact decimal arithmetic that SQL Server keeps for these types.
            If {"float", "real", "money", "smallmoney", "decimal", "numeric"}.Contains(n) Then Return Convert.ToDouble(v, Inv)
        Catch ex As FormatException
            Throw New TSqlError(245, "Conversion failed when converting the value '" & TSql.Str(v) & "' to data type " & n & ".")
        End Try
        Return v
    End Function

    ''' <summary>Value of one expression (SELECT expr), Nothing for NULL.</summary>
    Private Function Eval(expr As List(Of Tok), vars As Dictionary(Of String, Var), rw As TSqlRewriter) As Object
        Dim l = New List(Of Tok) From {New Tok("w"c, "SELECT")}
        l.AddRange(expr)
        Dim r = Run(rw.Rw(Subst(l, vars)), "SELECT")
        Return If(r.Rows.Count > 0, r.Rows(0)(0), Nothing)
    End Function

    ''' <summary>Runs one rewritten statement inside a savepoint; any error undoes it and is thrown as TSqlError.</summary>
    Private Function Run(sql As String, head As String) As SqlResult
        TSql.PendingError = Nothing
        Exec("SAVEPOINT st")
        Try
            Dim res As New SqlResult With {.RowCount = -1}
            Using cmd As New SqliteCommand(sql, conn), r = cmd.ExecuteReader()
                If r.FieldCount > 0 Then
                    res = ReadResult(r)
                ElseIf head = "INSERT" OrElse head = "UPDATE" OrElse head = "DELETE" Then
                    res.RowCount = r.RecordsAffected
                End If
            End Using
            If TSql.PendingError IsNot Nothing Then Throw TSql.PendingError
            Exec("RELEASE st")
            Return res
        Catch ex As Exception
            Exec("ROLLBACK TO st") : Exec("RELEASE st")
            Throw ToTSqlError(ex)
        End Try
    End Function

    Private Sub Exec(sql As String)
        Using cmd As New SqliteCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>SQLite's message mapped to the SQL Server error number a client would see.</summary>
    Private Shared Function ToTSqlError(ex As Exception) As TSqlError
        If TypeOf ex Is TSqlError Then Return CType(ex, TSqlError)
        Dim m = ex.Message.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Last().Trim(), g As Match
        g = Regex.Match(m, "no such table: (?:\w+\.)?(.+)")
        If g.Success Then Return New TSqlError(208, "Invalid object name '" & g.Groups(1).Value & "'.")
        g = Regex.Match(m, "no such column: (.+)")
        If g.Success Then Return New TSqlError(207, "Invalid column name '" & g.Groups(1).Value & "'.")
        g = Regex.Match(m, "(?:table|index|view) ""?([^""]+?)""? already exists")
        If g.Success Then Return New TSqlError(2714, "There is already an object named '" & g.Groups(1).Value & "' in the database.")
        g = Regex.Match(m, "no such function: (.+)")
        If g.Success Then Return New TSqlError(195, "'" & g.Groups(1).Value & "' is not a recognized built-in function name.")
        g = Regex.Match(m, "NOT NULL constraint failed: (.+)")
        If g.Success Then Return New TSqlError(515, "Cannot insert the value NULL into column '" & g.Groups(1).Value & "'; column does not allow nulls.")
        ' Every SQLite uniqueness failure becomes 2627. SQL Server gives 2601 when the duplicate
        ' hits a unique index rather than a PRIMARY KEY or UNIQUE constraint.
        If m.Contains("UNIQUE constraint") Then Return New TSqlError(2627, "Violation of PRIMARY KEY or UNIQUE constraint (" & m & ").")
        If m.Contains("syntax error") OrElse m.Contains("incomplete input") OrElse m.Contains("unrecognized token") Then Return New TSqlError(102, "Incorrect syntax (" & m & ").")
        ' Any other SQLite failure is reported as 50000. SQL Server keeps that number for
        ' user-raised messages and would give a specific error number instead.
        Return New TSqlError(50000, m)
    End Function

    Private Shared Function ReadResult(r As SqliteDataReader) As SqlResult
        Dim n = r.FieldCount, decl(n - 1) As String
        Dim res As New SqlResult With {.Columns = New List(Of SqlColumn), .Rows = New List(Of Object())}
        For i = 0 To n - 1
            decl(i) = If(r.GetDataTypeName(i), "").ToLowerInvariant()
        Next
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                Dim v = r.GetValue(i)
                row(i) = If(TypeOf v Is DBNull, Nothing, v)
            Next
            res.Rows.Add(row)
        End While
        For i = 0 To n - 1
            Dim ty = DeclaredType(decl(i))
            If ty Is Nothing OrElse Not ConvertColumn(res.Rows, i, ty, decl(i).Contains("date")) Then
                ' Expression columns take their type from the values returned. The same query can
                ' report int for one result and nvarchar for another, for example when the result
                ' is empty or all NULL. In SQL Server, the query alone fixes the type.
                ty = ValueType(res.Rows, i)
                ConvertColumn(res.Rows, i, ty, False)
            End If
            res.Columns.Add(New SqlColumn With {.Name = r.GetName(i), .TypeName = ty})
        Next
        res.RowCount = res.Rows.Count
        Return res
    End Function

    ''' <summary>Result type of a table column from its declared ts_ type; Nothing for expressions.</summary>
    Private Shared Function DeclaredType(d As String) As String
        If d = "integer" Then Return "int"          ' an IDENTITY column
        If Not d.StartsWith("ts_") Then Return Nothing
        d = d.Substring(3)
        If d = "bigint" Then Return "bigint"
        If d.Contains("int") Then Return "int"
        If d = "bit" Then Return "bit"
        ' These exact numeric and money types reach the client as float, not as the decimal or
        ' money types that SQL Server would send.
        If {"float", "real", "money", "smallmoney", "decimal", "numeric"}.Contains(d) Then Return "float"
        If d.Contains("binary") OrElse d = "image" Then Return "varbinary"
        Return "nvarchar"
    End Function

    Private Shared Function ValueType(rows As List(Of Object()), i As Integer) As String
        Dim hasL = False, hasD = False, hasS = False, hasB = False, big = False
        For Each row In rows
            Dim v = row(i)
            If TypeOf v Is Long Then
                hasL = True
                If CLng(v) < Integer.MinValue OrElse CLng(v) > Integer.MaxValue Then big = True
            ElseIf TypeOf v Is Double Then
                hasD = True
            ElseIf TypeOf v Is Byte() Then
                hasB = True
            ElseIf v IsNot Nothing Then
                hasS = True
            End If
        Next
        If hasS OrElse (hasB AndAlso (hasL OrElse hasD)) Then Return "nvarchar"
        If hasB Then Return "varbinary"
        If hasD Then Return "float"
        If hasL Then Return If(big, "bigint", "int")
        Return "nvarchar"
    End Function

    ''' <summary>Converts column i of every row to the type; False (rows untouched) when a value does not fit.</summary>
    Private Shared Function ConvertColumn(rows As List(Of Object()), i As Integer, ty As String, isDate As Boolean) As Boolean
        Dim vals(rows.Count - 1) As Object
        For k = 0 To rows.Count - 1
            Dim v = rows(k)(i), s = TryCast(v, String), o As Object = Nothing, l As Long, d As Double, dt As DateTime
            If v Is Nothing Then
            ElseIf ty = "int" OrElse ty = "bigint" Then
                If TypeOf v Is Long Then
                    l = CLng(v)
                ElseIf TypeOf v Is Double AndAlso CDbl(v) = Math.Truncate(CDbl(v)) AndAlso Math.Abs(CDbl(v)) < 9.0E+18 Then
                    l = CLng(v)
                ElseIf s Is Nothing OrElse Not Long.TryParse(s.Trim(), NumberStyles.AllowLeadingSign, Inv, l) Then
                    Return False
                End If
                If ty = "bigint" Then
                    o = l
                ElseIf l >= Integer.MinValue AndAlso l <= Integer.MaxValue Then
                    o = CInt(l)
                Else
                    Return False
                End If
            ElseIf ty = "float" Then
                If TypeOf v Is Long OrElse TypeOf v Is Double Then
                    o = Convert.ToDouble(v, Inv)
                ElseIf s IsNot Nothing AndAlso Double.TryParse(s.Trim(), NumberStyles.Float, Inv, d) Then
                    o = d
                Else
                    Return False
                End If
            ElseIf ty = "bit" Then
                Dim u = If(s, "").Trim().ToLowerInvariant()
                If TypeOf v Is Long OrElse TypeOf v Is Double Then
                    o = Convert.ToDouble(v, Inv) <> 0
                ElseIf u = "true" OrElse u = "1" OrElse u = "false" OrElse u = "0" Then
                    o = (u = "true" OrElse u = "1")
                Else
                    Return False
                End If
            ElseIf ty = "varbinary" Then
                If Not TypeOf v Is Byte() Then Return False
                o = v
            ElseIf isDate AndAlso s IsNot Nothing AndAlso TSql.ParseDate(s, dt) Then
                o = dt.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv)      ' datetime is sent as text
            Else
                o = TSql.Str(v)
            End If
            vals(k) = o
        Next
        For k = 0 To rows.Count - 1
            rows(k)(i) = vals(k)
        Next
        Return True
    End Function
End Class
