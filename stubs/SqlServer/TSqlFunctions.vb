' Part of a stand-in for SQL Server used for development and tests: the T-SQL built-ins that
' SQLite lacks or runs differently (+ and / with SQL Server's typing, CONVERT styles, SUBSTRING,
' LEN, case-insensitive REPLACE and CHARINDEX, dbo.fn_find), registered as SQLite functions.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>A T-SQL error with the number SQL Server would report.</summary>
Public Class TSqlError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Public NotInheritable Class TSql
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared registered As Boolean
    ''' <summary>An exception cannot travel back through SQLite, so a function parks its error
    ''' here and returns NULL; the engine raises it when the statement is done.</summary>
    <ThreadStatic> Public Shared PendingError As TSqlError

    Public Shared Sub Register()
        If registered Then Return
        registered = True
        For Each t In {GetType(FnAdd), GetType(FnDiv), GetType(FnConv), GetType(FnSubstring), GetType(FnLen),
                       GetType(FnReplace), GetType(FnCharIndex), GetType(FnFind)}
            SqliteFunction.RegisterFunction(t)
        Next
    End Sub

    Friend Shared Function Fail(number As Integer, message As String) As Object
        If PendingError Is Nothing Then PendingError = New TSqlError(number, message)
        Return DBNull.Value
    End Function

    Friend Shared Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ''' <summary>Text form of a value as CONVERT(nvarchar, x) gives it (float: 6 significant digits).</summary>
    Public Shared Function Str(v As Object) As String
        If TypeOf v Is Double Then
            Return Regex.Replace(CDbl(v).ToString("G6", Inv), "E([+-])(\d+)", Function(m) "e" & m.Groups(1).Value & m.Groups(2).Value.PadLeft(3, "0"c))
        End If
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    ' With a number on the other side SQL Server turns the text operand into a number.
    Private Shared Function Num(v As Object, ByRef r As Object) As Boolean
        If TypeOf v Is Long OrElse TypeOf v Is Double Then r = v : Return True
        Dim s = Str(v).Trim(), l As Long, d As Double
        If Long.TryParse(s, NumberStyles.AllowLeadingSign, Inv, l) Then r = l : Return True
        ' Text such as '1.5' or '1e3' becomes a Double here, while SQL Server converts text beside
        ' an int to int and fails with error 245.
        If Double.TryParse(s, NumberStyles.Float, Inv, d) Then r = d : Return True
        Fail(245, "Conversion failed when converting the nvarchar value '" & s & "' to data type int.")
        Return False
    End Function

    ''' <summary>T-SQL +: concatenates two strings, otherwise adds; NULL when either side is NULL.</summary>
    Public Shared Function Add(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        If TypeOf a Is String AndAlso TypeOf b Is String Then Return CStr(a) & CStr(b)
        Dim x As Object = Nothing, y As Object = Nothing
        If Not Num(a, x) OrElse Not Num(b, y) Then Return DBNull.Value
        ' Two Longs add exactly up to the bigint range, so two int values whose sum passes
        ' 2147483647 give a larger number here, where SQL Server raises arithmetic overflow error
        ' 8115.
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) + CLng(y)
        Return CDbl(x) + CDbl(y)
    End Function

    ''' <summary>T-SQL /: integer division for two integers, error 8134 for a zero divisor.</summary>
    Public Shared Function Div(a As Object, b As Object) As Object
        If IsNull(a) OrElse IsNull(b) Then Return DBNull.Value
        Dim x As Object = Nothing, y As Object = Nothing
        If Not Num(a, x) OrElse Not Num(b, y) Then Return DBNull.Value
        If CDbl(y) = 0 Then Return Fail(8134, "Divide by zero error encountered.")
        If TypeOf x Is Long AndAlso TypeOf y Is Long Then Return CLng(x) \ CLng(y)
        Return CDbl(x) / CDbl(y)
    End Function

    Private Shared ReadOnly DateRx As New Regex("^(\d{4})-(\d{1,2})-(\d{1,2})(?:[ T](\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d{1,7}))?)?)?$")

    ''' <summary>Reads the date texts this stand-in keeps in datetime columns: yyyy-M-d [H:mm[:ss[.fff]]].</summary>
    Public Shared Function ParseDate(s As String, ByRef d As DateTime) As Boolean
        Dim m = DateRx.Match(s.Trim())
        If Not m.Success Then Return False
        Dim g = Function(i As Integer) If(m.Groups(i).Success, Integer.Parse(m.Groups(i).Value, Inv), 0)
        Try
            d = New DateTime(g(1), g(2), g(3), g(4), g(5), g(6))
            If m.Groups(7).Success Then d = d.AddMilliseconds(Integer.Parse((m.Groups(7).Value & "00").Substring(0, 3), Inv))
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>CONVERT/CAST to a character type: a date text with a style is formatted by that
    ''' style, anything else keeps its text form; n &gt;= 0 truncates like varchar(n).</summary>
    Public Shared Function Conv(v As Object, style As Object, n As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim s = Str(v), d As DateTime
        If Not IsNull(style) AndAlso TypeOf v Is String AndAlso ParseDate(s, d) Then
            Dim f As String = Nothing
            ' Only these styles are formatted. Other date styles such as 100 or 106, and a date
            ' converted with no style, keep the stored yyyy-M-d text here. SQL Server formats
            ' those too, and with no style gives the mon dd yyyy hh:miAM form.
            Select Case CLng(style)
                Case 101 : f = "MM/dd/yyyy"
                Case 103 : f = "dd/MM/yyyy"
                Case 104 : f = "dd.MM.yyyy"
                Case 105 : f = "dd-MM-yyyy"
                Case 108 : f = "HH:mm:ss"
                Case 111 : f = "yyyy/MM/dd"
                Case 112 : f = "yyyyMMdd"
                Case 23 : f = "yyyy-MM-dd"
                Case 20, 120 : f = "yyyy-MM-dd HH:mm:ss"
                Case 21, 121 : f = "yyyy-MM-dd HH:mm:ss.fff"
                Case 126 : f = "yyyy-MM-ddTHH:mm:ss.fff"
            End Select
            If f IsNot Nothing Then s = d.ToString(f, Inv)
        End If
        Dim len = If(IsNull(n), -1L, CLng(n))
        Return If(len >= 0 AndAlso s.Length > len, s.Substring(0, CInt(len)), s)
    End Function

    Public Shared Function Substring(v As Object, st As Object, l As Object) As Object
        If IsNull(v) OrElse IsNull(st) OrElse IsNull(l) Then Return DBNull.Value
        If CLng(l) < 0 Then Return Fail(537, "Invalid length parameter passed to the substring function.")
        Dim t = Str(v), a = Math.Max(CLng(st), 1L), e = Math.Min(CLng(st) + CLng(l), t.Length + 1L)
        Return If(e <= a, "", t.Substring(CInt(a) - 1, CInt(e - a)))
    End Function

    Public Shared Function Len(v As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        Return CLng(Str(v).TrimEnd(" "c).Length)
    End Function

    Public Shared Function Replace(v As Object, f As Object, r As Object) As Object
        If IsNull(v) OrElse IsNull(f) OrElse IsNull(r) Then Return DBNull.Value
        Dim fs = Str(f), rs = Str(r)
        If fs.Length = 0 Then Return Str(v)
        Return Regex.Replace(Str(v), Regex.Escape(fs), New MatchEvaluator(Function(m) rs), RegexOptions.IgnoreCase)
    End Function

    Public Shared Function CharIndex(f As Object, t As Object, st As Object) As Object
        If IsNull(f) OrElse IsNull(t) OrElse IsNull(st) Then Return DBNull.Value
        Dim fs = Str(f), ts = Str(t), s = Math.Max(1L, CLng(st))
        If fs.Length = 0 OrElse s > ts.Length Then Return 0L
        Return CLng(ts.IndexOf(fs, CInt(s) - 1, StringComparison.OrdinalIgnoreCase) + 1)
    End Function

    ''' <summary>dbo.fn_find: position of the n-th occurrence (1-based), 0 when there is none.</summary>
    Public Shared Function Find(f As Object, t As Object, n As Object) As Object
        If IsNull(f) OrElse IsNull(t) OrElse IsNull(n) Then Return DBNull.Value
        Dim pos = 0L
        For i = 1L To CLng(n)
            pos = CLng(CharIndex(f, t, pos + 1))
            If pos = 0 Then Exit For
        Next
        Return pos
    End Function
End Class

<SqliteFunction(Name:="tsql_add", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class FnAdd : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Add(a(0), a(1))
    End Function
End Class
<SqliteFunction(Name:="tsql_div", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class FnDiv : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Div(a(0), a(1))
    End Function
End Class
<SqliteFunction(Name:="tsql_conv", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class FnConv : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Conv(a(0), a(1), a(2))
    End Function
End Class
<SqliteFunction(Name:="tsql_substring", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class FnSubstring : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Substring(a(0), a(1), a(2))
    End Function
End Class
<SqliteFunction(Name:="tsql_len", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class FnLen : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Len(a(0))
    End Function
End Class
<SqliteFunction(Name:="tsql_replace", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class FnReplace : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Replace(a(0), a(1), a(2))
    End Function
End Class
<SqliteFunction(Name:="tsql_charindex", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class FnCharIndex : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.CharIndex(a(0), a(1), a(2))
    End Function
End Class
<SqliteFunction(Name:="fn_find", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class FnFind : Inherits SqliteFunction
    Public Overrides Function Invoke(a As Object()) As Object
        Return TSql.Find(a(0), a(1), a(2))
    End Function
End Class
