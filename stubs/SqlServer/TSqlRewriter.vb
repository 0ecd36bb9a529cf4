' Part of a stand-in for SQL Server used for development and tests: reads T-SQL into tokens,
' splits a batch into statements and rewrites each statement into SQLite's dialect.
' Expressions are rebuilt with T-SQL precedence so that + and / become tsql_add/tsql_div calls
' (string concatenation or arithmetic decided on the values, as SQL Server's typing does).
Imports System.Text.RegularExpressions

Public Class Tok
    Public Kind As Char      ' s string, q quoted name, w word, n number, o operator or punctuation
    Public Text As String
    Public Sub New(kind As Char, text As String)
        Me.Kind = kind : Me.Text = text
    End Sub
    ''' <summary>Upper-case text of a word or operator; "" for strings, names and numbers.</summary>
    Public Function Up() As String
        Return If(Kind = "w"c OrElse Kind = "o"c, Text.ToUpperInvariant(), "")
    End Function
    Public Function Sql() As String
        If Kind = "s"c Then Return "'" & Text.Replace("'", "''") & "'"
        If Kind = "q"c Then Return """" & Text.Replace("""", """""") & """"
        Return Text
    End Function
End Class

Public Class Stmt
    Public Toks As New List(Of Tok)
    Public Body As Integer = -1     ' IF: index where the statement under the condition starts
End Class

Public Class TSqlRewriter
    ''' <summary>Value of scope_identity() / @@IDENTITY: the last row inserted by this batch.</summary>
    Public ScopeIdentity As Object

    Private Shared ReadOnly NumRx As New Regex("\G(?:\d+\.?\d*|\.\d+)(?:[eE][+-]?\d+)?")
    Private Shared ReadOnly StmtKw As New HashSet(Of String) From {"SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "CREATE", "DROP", "ALTER", "TRUNCATE", "USE", "PRINT"}
    Private Shared ReadOnly Bound As New HashSet(Of String) From {"SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "LIKE", "IS", "IN", "BETWEEN", "AS", "ON", "JOIN", "LEFT", "RIGHT", "INNER", "OUTER", "CROSS", "FULL", "UNION", "ALL", "EXCEPT", "INTERSECT", "DISTINCT", "ORDER", "GROUP", "BY", "HAVING", "ASC", "DESC", "WHEN", "THEN", "ELSE", "INSERT", "INTO", "VALUES", "UPDATE", "SET", "DELETE", "ESCAPE", "LIMIT", "COLLATE", "TABLE", "DROP", "=", "<", ">", "<=", ">=", "<>", "!=", ",", ";"}

    Public Shared Function IsO(k As Tok, s As String) As Boolean
        Return k.Kind = "o"c AndAlso k.Text = s
    End Function
    Public Shared Function IsW(k As Tok, s As String) As Boolean
        Return k.Kind = "w"c AndAlso k.Up() = s
    End Function
    Private Shared Function IsOp(s As String) As Boolean
        Return s.Length = 1 AndAlso "+-*/%".Contains(s)
    End Function

    Public Shared Function Lex(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> ChrW(10) : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2) : i = If(e < 0, n, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                r.Add(New Tok("s"c, Quoted(sql, i, "'"c)))
            ElseIf c = "["c OrElse c = """"c Then
                r.Add(New Tok("q"c, Quoted(sql, i, If(c = "["c, "]"c, """"c))))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim m = NumRx.Match(sql, i) : r.Add(New Tok("n"c, m.Value)) : i += m.Length
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
                r.Add(New Tok("w"c, sql.Substring(i, j - i))) : i = j
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" Then
                    r.Add(New Tok("o"c, two)) : i += 2
                Else
                    r.Add(New Tok("o"c, c.ToString())) : i += 1
                End If
            End If
        End While
        Return r
    End Function

    Private Shared Function Quoted(s As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder : i += 1
        While True
            If i >= s.Length Then Throw New TSqlError(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
            If s(i) = close Then
                If i + 1 < s.Length AndAlso s(i + 1) = close Then sb.Append(close) : i += 2 : Continue While
                i += 1 : Return sb.ToString()
            End If
            sb.Append(s(i)) : i += 1
        End While
        Return Nothing
    End Function

    ''' <summary>Splits on ';' and where T-SQL starts a statement without one, e.g.
    ''' "INSERT ... VALUES (...) select scope_identity()" or "declare @x int set @x = 1".</summary>
    Public Shared Function Split(t As List(Of Tok)) As List(Of Stmt)
        Dim res As New List(Of Stmt), cur As New Stmt, depth = 0, head = "", prev = "", absorbed = False
        For Each k In t
            Dim u = k.Up()
            If depth = 0 AndAlso IsO(k, ";") Then
                If cur.Toks.Count > 0 Then res.Add(cur)
                cur = New Stmt : head = "" : prev = "" : absorbed = False
                Continue For
            End If
            If IsO(k, "(") Then depth += 1
            If IsO(k, ")") Then depth -= 1
            If depth = 0 AndAlso k.Kind = "w"c AndAlso StmtKw.Contains(u) Then
                If cur.Toks.Count = 0 Then
                    head = u
                ElseIf head = "IF" AndAlso cur.Body < 0 Then
                    cur.Body = cur.Toks.Count : head = u
                Else
                    Dim brk = True
                    If u = "SELECT" Then brk = Not {"UNION", "ALL", "EXCEPT", "INTERSECT", "AS"}.Contains(prev) AndAlso Not (head = "INSERT" AndAlso Not absorbed)
                    If u = "SET" Then brk = head <> "UPDATE"
                    If brk Then
                        res.Add(cur) : cur = New Stmt : head = u : absorbed = False
                    ElseIf u = "SELECT" Then
                        absorbed = True
                    End If
                End If
            End If
            If depth = 0 AndAlso u = "VALUES" Then absorbed = True
            cur.Toks.Add(k) : prev = u
        Next
        If cur.Toks.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Public Shared Function Close(t As List(Of Tok), i As Integer) As Integer
        Dim d = 0
        For j = i To t.Count - 1
            If IsO(t(j), "(") Then d += 1
            If IsO(t(j), ")") Then d -= 1 : If d = 0 Then Return j
        Next
        Throw New TSqlError(102, "Incorrect syntax: missing ')'.")
    End Function

    ''' <summary>Splits a token list on commas outside parentheses.</summary>
    Public Shared Function Args(t As List(Of Tok)) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}, d = 0
        For Each k In t
            If IsO(k, "(") Then d += 1
            If IsO(k, ")") Then d -= 1
            If d = 0 AndAlso IsO(k, ",") Then r.Add(New List(Of Tok)) Else r(r.Count - 1).Add(k)
        Next
        Return r
    End Function

    ''' <summary>Length of a type like nvarchar(50): -1 for MAX and text types, dflt when none is given.</summary>
    Public Shared Function TypeLen(ty As List(Of Tok), dflt As Integer) As Integer
        If ty.Count > 2 AndAlso IsO(ty(1), "(") Then Return If(ty(2).Up() = "MAX", -1, CInt(ty(2).Text))
        Return If(ty(0).Text.ToLowerInvariant().EndsWith("text"), -1, dflt)
    End Function

    ''' <summary>Gives the unnamed expressions in the outer SELECT lists AS "", since SQL Server
    ''' returns no name for them (SQLite would name them after the rewritten text).</summary>
    Public Shared Function NameColumns(t As List(Of Tok)) As List(Of Tok)
        Dim r As New List(Of Tok), d = 0, inList = False, item As New List(Of Tok)
        Dim ends = {"FROM", "INTO", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT"}
        Dim done = Sub()
                       Dim n = item.Count, last = If(n > 0, item(n - 1), Nothing), bef = If(n > 1, item(n - 2), Nothing)
                       Dim named = n = 0 OrElse IsO(last, "*") OrElse (n > 1 AndAlso bef.Up() = "AS") OrElse ((last.Kind = "q"c OrElse (last.Kind = "w"c AndAlso last.Up() <> "END" AndAlso last.Up() <> "NULL")) AndAlso
                                   (n = 1 OrElse IsO(bef, ".") OrElse IsO(bef, ")") OrElse "wqsn".Contains(bef.Kind)))
                       r.AddRange(item)
                       If Not named Then r.Add(New Tok("w"c, "AS")) : r.Add(New Tok("q"c, ""))
                       item.Clear()
                   End Sub
        For i = 0 To t.Count - 1
            Dim k = t(i)
            If d = 0 AndAlso inList AndAlso IsO(k, ",") Then done() : r.Add(k) : Continue For
            If d = 0 AndAlso inList AndAlso k.Kind = "w"c AndAlso ends.Contains(k.Up()) Then done() : inList = False
            If IsO(k, "(") Then d += 1
            If IsO(k, ")") Then d -= 1
            If inList Then item.Add(k) Else r.Add(k)
            If d = 0 AndAlso IsW(k, "SELECT") Then
                inList = True
                While i + 1 < t.Count AndAlso (IsW(t(i + 1), "DISTINCT") OrElse IsW(t(i + 1), "ALL") OrElse IsW(t(i + 1), "TOP"))
                    i += 1 : r.Add(t(i))
                    If IsW(t(i), "TOP") AndAlso i + 1 < t.Count Then
                        Dim e = If(IsO(t(i + 1), "("), Close(t, i + 1), i + 1)
                        r.AddRange(t.GetRange(i + 1, e - i)) : i = e
                    End If
                End While
            End If
        Next
        If inList Then done()
        Return r
    End Function

    ''' <summary>Rewrites a statement or any part of one (a parenthesised group, a CASE body).</summary>
    Public Function Rw(src As List(Of Tok)) As String
        ' TOP n / TOP (n) of a SELECT on this level becomes LIMIT n at the end of the level.
        Dim t As New List(Of Tok), limit As String = Nothing, depth = 0, i = 0
        While i < src.Count
            Dim k = src(i)
            ' Only a TOP right after SELECT, DISTINCT or ALL becomes LIMIT. TOP in UPDATE, INSERT
            ' or DELETE, and the PERCENT and WITH TIES options, are accepted by SQL Server but
            ' pass through here as plain words.
            If depth = 0 AndAlso IsW(k, "TOP") AndAlso limit Is Nothing AndAlso i > 0 AndAlso {"SELECT", "DISTINCT", "ALL"}.Contains(src(i - 1).Up()) Then
                If i + 1 < src.Count AndAlso IsO(src(i + 1), "(") Then
                    Dim c = Close(src, i + 1)
                    limit = Rw(src.GetRange(i + 2, c - i - 2)) : i = c + 1
                Else
                    limit = Rw(src.GetRange(i + 1, 1)) : i += 2
                End If
                Continue While
            End If
            If IsO(k, "(") Then depth += 1
            If IsO(k, ")") Then depth -= 1
            t.Add(k) : i += 1
        End While
        Dim sb As New StringBuilder, seg As New List(Of String)
        i = 0
        While i < t.Count
            Dim k = t(i)
            If (k.Kind = "w"c OrElse k.Kind = "o"c) AndAlso Bound.Contains(k.Up()) Then
                Flush(seg, sb) : sb.Append(" "c).Append(k.Text) : i += 1
            ElseIf k.Kind = "o"c AndAlso IsOp(k.Text) Then
                seg.Add(k.Text) : i += 1
            Else
                Dim a As String
                If k.Kind = "s"c AndAlso i > 0 AndAlso IsW(t(i - 1), "AS") Then
                    a = New Tok("q"c, k.Text).Sql() : i += 1          ' AS 'alias' -> AS "alias"
                Else
                    a = Atom(t, i)
                End If
                If seg.Count > 0 AndAlso Not IsOp(seg(seg.Count - 1)) Then Flush(seg, sb)
                seg.Add(a)
            End If
        End While
        Flush(seg, sb)
        If limit IsNot Nothing Then sb.Append(" LIMIT ").Append(limit)
        Return sb.ToString()
    End Function

    Private Shared Sub Flush(seg As List(Of String), sb As StringBuilder)
        If seg.Count = 0 Then Return
        sb.Append(" "c).Append(Expr(seg))
        seg.Clear()
    End Sub

    ''' <summary>Builds operands joined by + - * / % with T-SQL precedence.</summary>
    Private Shared Function Expr(seg As List(Of String)) As String
        Dim vals As New List(Of String), ops As New List(Of String), sign = "", want = True
        For Each s In seg
            If IsOp(s) AndAlso want Then
                If s <> "+" AndAlso s <> "-" Then Return String.Join(" ", seg)   ' e.g. SELECT *
                sign &= s & " "
            ElseIf IsOp(s) Then
                ops.Add(s) : want = True
            Else
                vals.Add(If(sign = "", s, "(" & sign & s & ")")) : sign = "" : want = False
            End If
        Next
        If want Then Return String.Join(" ", seg)
        For Each lvl In {"*/%", "+-"}
            Dim j = 0
            While j < ops.Count
                If lvl.Contains(ops(j)) Then
                    Dim a = vals(j), b = vals(j + 1)
                    vals(j) = If(ops(j) = "+", "tsql_add(" & a & ", " & b & ")", If(ops(j) = "/", "tsql_div(" & a & ", " & b & ")", "(" & a & " " & ops(j) & " " & b & ")"))
                    vals.RemoveAt(j + 1) : ops.RemoveAt(j)
                Else
                    j += 1
                End If
            End While
        Next
        Return vals(0)
    End Function

    Private Function Atom(t As List(Of Tok), ByRef i As Integer) As String
        Dim k = t(i)
        If IsO(k, "(") Then
            Dim c = Close(t, i), s = "(" & Rw(t.GetRange(i + 1, c - i - 1)) & " )"
            i = c + 1 : Return s
        End If
        If IsW(k, "CASE") Then
            Dim c = i + 1, d = 1
            While c < t.Count
                If IsW(t(c), "CASE") Then d += 1
                If IsW(t(c), "END") Then d -= 1 : If d = 0 Then Exit While
                c += 1
            End While
            If c >= t.Count Then Throw New TSqlError(102, "Incorrect syntax: CASE without END.")
            Dim s = "CASE " & Rw(t.GetRange(i + 1, c - i - 1)) & " END"
            i = c + 1 : Return s
        End If
        ' @@IDENTITY and SCOPE_IDENTITY() give the same value here, the batch's last insert. In
        ' SQL Server, @@IDENTITY also sees rows that triggers insert in other scopes.
        If IsW(k, "@@IDENTITY") OrElse (IsW(k, "SCOPE_IDENTITY") AndAlso i + 2 < t.Count AndAlso IsO(t(i + 1), "(")) Then
            i += If(k.Up() = "@@IDENTITY", 1, 3)
            Return If(ScopeIdentity Is Nothing, "NULL", "CAST(" & ScopeIdentity.ToString() & " AS REAL)")
        End If
        If k.Kind = "w"c OrElse k.Kind = "q"c Then
            ' a name chain a.b.c; a leading dbo. is dropped
            Dim parts As New List(Of Tok) From {k}
            i += 1
            While i + 1 < t.Count AndAlso IsO(t(i), ".") AndAlso (t(i + 1).Kind = "w"c OrElse t(i + 1).Kind = "q"c OrElse IsO(t(i + 1), "*"))
                parts.Add(t(i + 1)) : i += 2
            End While
            Dim dbo = parts.Count > 1 AndAlso parts(0).Text.ToUpperInvariant() = "DBO"
            If dbo Then parts.RemoveAt(0)
            If parts.Count = 1 AndAlso i < t.Count AndAlso IsO(t(i), "(") AndAlso (k.Kind = "w"c OrElse dbo) Then Return Fn(parts(0).Text, t, i)
            ' The type column here holds sqlite_master values such as 'table' and 'index', not SQL
            ' Server's codes such as 'U' for a user table.
            If parts.Count = 1 AndAlso parts(0).Text.ToUpperInvariant() = "SYSOBJECTS" Then Return "(SELECT name, type FROM sqlite_master)"
            Return String.Join(".", parts.Select(Function(p) p.Sql()))
        End If
        i += 1
        Return k.Sql()
    End Function

    Private Function Fn(name As String, t As List(Of Tok), ByRef i As Integer) As String
        Dim c = Close(t, i), inner = t.GetRange(i + 1, c - i - 1)
        i = c + 1
        Dim a = Args(inner)
        Dim R = Function(n As Integer) Rw(a(n))
        Select Case name.ToUpperInvariant()
            Case "CAST"
                Dim at = inner.FindLastIndex(Function(x) IsW(x, "AS"))
                Return Conv(Rw(inner.GetRange(0, at)), inner.GetRange(at + 1, inner.Count - at - 1), Nothing)
            Case "CONVERT" : Return Conv(R(1), a(0), If(a.Count > 2, R(2), Nothing))
            Case "SUBSTRING" : Return "tsql_substring(" & R(0) & ", " & R(1) & ", " & R(2) & ")"
            Case "LEN" : Return "tsql_len(" & R(0) & ")"
            Case "REPLACE" : Return "tsql_replace(" & R(0) & ", " & R(1) & ", " & R(2) & ")"
            Case "CHARINDEX" : Return "tsql_charindex(" & R(0) & ", " & R(1) & ", " & If(a.Count > 2, R(2), "1") & ")"
            Case "FN_FIND" : Return "fn_find(" & R(0) & ", " & R(1) & ", " & R(2) & ")"
            ' SYSDATETIME gets only millisecond precision here, where SQL Server returns datetime2
            ' with seven fractional digits.
            Case "GETDATE", "SYSDATETIME" : Return "strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime')"
            ' SQLite's ifnull keeps the replacement's own type and length, whereas SQL Server's
            ' ISNULL converts it to the type of the first argument.
            Case "ISNULL" : Return "ifnull(" & R(0) & ", " & R(1) & ")"
            Case "JSON_VALUE"   ' scalar as text; NULL for objects, arrays, missing keys and bad JSON
                Dim x = R(0), p = R(1)
                Return "(CASE WHEN json_valid(" & x & ") THEN CASE json_type(" & x & ", " & p & ") WHEN 'text' THEN json_extract(" & x & ", " & p & ") " &
                       "WHEN 'integer' THEN (" & x & " -> " & p & ") WHEN 'real' THEN (" & x & " -> " & p & ") WHEN 'true' THEN 'true' WHEN 'false' THEN 'false' END END)"
            Case "ISJSON"
                Dim x = R(0)
                Return "(CASE WHEN " & x & " IS NULL THEN NULL WHEN json_valid(" & x & ") THEN json_type(" & x & ") IN ('object', 'array') ELSE 0 END)"
            Case "FN_SPLIT"     ' table of the pieces between separators, column tid
                Dim x = R(0), s = R(1)
                Return "(WITH RECURSIVE fs_(tid, rest) AS (SELECT NULL, tsql_add(" & x & ", " & s & ") WHERE length(" & s & ") > 0 " &
                       "UNION ALL SELECT substr(rest, 1, tsql_charindex(" & s & ", rest, 1) - 1), substr(rest, tsql_charindex(" & s & ", rest, 1) + length(" & s & ")) " &
                       "FROM fs_ WHERE rest <> '') SELECT tid FROM fs_ WHERE tid IS NOT NULL)"
            Case Else
                Return name & "(" & Rw(inner) & " )"
        End Select
    End Function

    ''' <summary>CAST/CONVERT: character targets go through tsql_conv (styles, length), numbers through SQLite CAST.</summary>
    Private Function Conv(x As String, ty As List(Of Tok), style As String) As String
        Dim name = ty(0).Text.ToLowerInvariant()
        If name.Contains("char") OrElse name.Contains("text") OrElse name = "sysname" Then
            Return "tsql_conv(" & x & ", " & If(style, "NULL") & ", " & TypeLen(ty, 30) & ")"
        ElseIf name.Contains("int") Then
            ' SQLite's CAST turns '1.5' into 1 and 'abc' into 0, where SQL Server's conversion to
            ' int fails with error 245.
            Return "CAST(" & x & " AS INTEGER)"
        ElseIf {"float", "real", "money", "smallmoney", "decimal", "numeric"}.Contains(name) Then
            ' Exact types become floating point here and a decimal(p,s) scale is not applied, so
            ' CAST(1.255 AS decimal(10,2)) stays 1.255 where SQL Server rounds it to 1.26.
            Return "CAST(" & x & " AS REAL)"
        ElseIf name = "bit" Then
            ' Text that is neither TRUE, FALSE nor a number becomes 0 here, because CAST('abc' AS
            ' REAL) is 0, where SQL Server fails the conversion.
            Return "(CASE WHEN upper(" & x & ") = 'TRUE' THEN 1 WHEN upper(" & x & ") = 'FALSE' THEN 0 ELSE CAST(" & x & " AS REAL) <> 0 END)"
        ElseIf name.Contains("binary") Then
            Return "CAST(" & x & " AS BLOB)"
        End If
        ' The style of a CONVERT to datetime or another unlisted type is dropped, so
        ' CONVERT(datetime, '02/01/2020', 103) keeps that text instead of being read as a date as
        ' SQL Server does.
        Return x      ' datetime and others: the value is kept as it is stored
    End Function

    ''' <summary>CREATE TABLE: T-SQL types are kept as ts_&lt;type&gt; (same SQLite affinity, and the engine
    ''' reads the declared type back); IDENTITY becomes INTEGER PRIMARY KEY AUTOINCREMENT; ON [PRIMARY] goes.</summary>
    Public Function RwCreateTable(t As List(Of Tok)) As String
        Dim o = t.FindIndex(Function(x) IsO(x, "(")), c = Close(t, o)
        Dim sb As New StringBuilder("CREATE TABLE " & Rw(t.GetRange(2, o - 2)) & " (")
        Dim first = True
        For Each d In Args(t.GetRange(o + 1, c - o - 1))
            Dim rest = d.Where(Function(x) x.Up() <> "CLUSTERED" AndAlso x.Up() <> "NONCLUSTERED").ToList()
            sb.Append(If(first, "", ", ")) : first = False
            If {"CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK"}.Contains(d(0).Up()) Then sb.Append(Rw(rest)) : Continue For
            Dim ty = d(1).Text.ToLowerInvariant(), j = 2
            If rest.Count > 2 AndAlso IsO(rest(2), "(") Then j = Close(rest, 2) + 1
            rest = rest.Skip(j).ToList()
            Dim idx = rest.FindIndex(Function(x) IsW(x, "IDENTITY"))
            If idx >= 0 Then
                ' IDENTITY(seed, increment) is removed with its arguments, so numbering starts at
                ' 1 and steps by 1 whatever seed and increment SQL Server was given.
                rest.RemoveRange(idx, If(idx + 1 < rest.Count AndAlso IsO(rest(idx + 1), "("), Close(rest, idx + 1) - idx + 1, 1))
                Dim pk = rest.FindIndex(Function(x) IsW(x, "PRIMARY"))
                If pk >= 0 Then rest.RemoveRange(pk, 2)
            End If
            Dim col = rest.FindIndex(Function(x) IsW(x, "COLLATE"))
            If col >= 0 Then rest.RemoveRange(col, 2)
            sb.Append(d(0).Sql()).Append(If(idx >= 0, " INTEGER PRIMARY KEY AUTOINCREMENT", " ts_" & ty))
            ' text compares without case, as under the usual *_CI_AS collations
            If idx < 0 AndAlso (ty.Contains("char") OrElse ty.Contains("text")) Then sb.Append(" COLLATE NOCASE")
            If rest.Count > 0 Then sb.Append(" ").Append(Rw(rest))
        Next
        Return sb.Append(")").ToString()
    End Function
End Class
