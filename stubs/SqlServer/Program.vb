' Stand-in for SQL Server, for running and testing the service where SQL Server can't be had.
' It speaks the part of TDS that the service's SqlClient uses (see Tds.vb), hands every statement
' it receives to SQLite through Microsoft.Data.Sqlite, after turning the T-SQL that SQLite does not
' speak into SQLite's own, and answers with SQLite's real results. One in-memory database, shared
' by all connections; statements run one at a time.
' Usage: SqlServerStandIn PORT [FILE.sql ...]  - the files run in order at start, split at GO lines.
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Public Class StatementResult
    Public Columns As List(Of String)
    Public DeclaredTypes As List(Of String)
    Public Rows As New List(Of Object())
    Public RecordsAffected As Integer
    Public Command As String
End Class

Public Module Program
    Private Db As SqliteConnection
    Private ReadOnly DbLock As New Object
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    Sub Main(args As String())
        Db = New SqliteConnection("Data Source=:memory:")
        Db.Open()
        RegisterFunctions()
        For Each File In args.Skip(1)
            For Each Batch In Regex.Split(IO.File.ReadAllText(File), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    Execute(Batch, New Dictionary(Of String, Object))
                Catch ex As SqliteException
                    Console.Error.WriteLine("{0}: {1}{2}{3}", File, ex.Message, Environment.NewLine, Batch)
                    Environment.Exit(1)
                End Try
            Next
        Next
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        Listener.Start()
        Console.WriteLine("SQL Server stand-in listening at 127.0.0.1,{0}", args(0))
        Do
            Dim Client = Listener.AcceptTcpClient()
            Dim Session As New TdsSession(Client)
            Dim Worker As New Threading.Thread(AddressOf Session.Run) With {.IsBackground = True}
            Worker.Start()
        Loop
    End Sub

    ''' <summary>Runs a batch of one or more statements and returns each statement's result.</summary>
    Public Function Execute(Batch As String, Parameters As Dictionary(Of String, Object)) As List(Of StatementResult)
        Dim Results As New List(Of StatementResult)
        SyncLock DbLock
            ' Only a CREATE FUNCTION whose body is a single BEGIN RETURN ... END is taken here.
            ' SQL Server also accepts scalar functions with declarations, control flow and several
            ' statements, but those reach SQLite here as plain statements.
            Dim FunctionMatch = Regex.Match(Batch, "^(?:\s|--[^\n]*)*CREATE\s+FUNCTION\s+(?:dbo\.)?(\w+)\s*\((.*?)\)\s*RETURNS\s+\w+(?:\s*\([\d,\s]*\))?\s+AS\s+BEGIN\s+RETURN\s*(.*)\s+END\s*;?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If FunctionMatch.Success Then
                DefineFunction(FunctionMatch.Groups(1).Value, Regex.Matches(FunctionMatch.Groups(2).Value, "@\w+").Select(Function(m) m.Value).ToArray(), Regex.Replace(FunctionMatch.Groups(3).Value.Trim(), "^\((.*)\)$", "$1", RegexOptions.Singleline))
                Return Results
            End If
            For Each Statement In SplitStatements(Batch)
                Dim Result As New StatementResult With {.Command = Regex.Match(Statement, "^\s*(\w+)").Groups(1).Value.ToUpperInvariant()}
                Results.Add(Result)
                Using Cmd = Db.CreateCommand()
                    Cmd.CommandText = Translate(Statement)
                    For Each Parameter In Parameters
                        If Regex.IsMatch(Cmd.CommandText, Regex.Escape(Parameter.Key) & "\b") Then Cmd.Parameters.AddWithValue(Parameter.Key, ToSqlite(Parameter.Value))
                    Next
                    Using Reader = Cmd.ExecuteReader()
                        If Reader.FieldCount = 0 Then
                            Result.RecordsAffected = Reader.RecordsAffected
                            Continue For
                        End If
                        Result.Columns = Enumerable.Range(0, Reader.FieldCount).Select(Function(i) Reader.GetName(i)).ToList()
                        While Reader.Read()
                            If Result.DeclaredTypes Is Nothing Then Result.DeclaredTypes = Enumerable.Range(0, Reader.FieldCount).Select(Function(i) Reader.GetDataTypeName(i).ToLowerInvariant()).ToList()
                            Dim Values(Reader.FieldCount - 1) As Object
                            Reader.GetValues(Values)
                            Result.Rows.Add(Values)
                        End While
                        If Result.DeclaredTypes Is Nothing Then Result.DeclaredTypes = Result.Columns.Select(Function(c) "").ToList()
                    End Using
                End Using
            Next
        End SyncLock
        Return Results
    End Function

    Private Function ToSqlite(Value As Object) As Object
        If Value Is Nothing Then Return DBNull.Value
        If TypeOf Value Is Date Then Return CDate(Value).ToString(DateFormat, CultureInfo.InvariantCulture)
        ' Decimal parameters reach SQLite as Double here, so they lose the exact decimal precision
        ' that SQL Server keeps for decimal and money values.
        If TypeOf Value Is Decimal Then Return CDbl(Value)
        Return Value
    End Function

    ''' <summary>Splits a batch at the semicolons that stand outside quotes, brackets and comments.</summary>
    Private Function SplitStatements(Batch As String) As List(Of String)
        Dim Statements As New List(Of String)
        Dim Current As New Text.StringBuilder
        Dim i = 0
        While i < Batch.Length
            Dim c = Batch(i)
            If c = "'"c OrElse c = "["c Then
                Dim j = i + 1
                Do While j < Batch.Length
                    If c = "'"c AndAlso Batch(j) = "'"c AndAlso j + 1 < Batch.Length AndAlso Batch(j + 1) = "'"c Then
                        j += 2
                    ElseIf Batch(j) = If(c = "'"c, "'"c, "]"c) Then
                        Exit Do
                    Else
                        j += 1
                    End If
                Loop
                Current.Append(Batch, i, Math.Min(j + 1, Batch.Length) - i)
                i = j + 1
            ElseIf c = "-"c AndAlso i + 1 < Batch.Length AndAlso Batch(i + 1) = "-"c Then
                While i < Batch.Length AndAlso Batch(i) <> vbLf
                    i += 1
                End While
            ElseIf c = ";"c Then
                Statements.Add(Current.ToString())
                Current.Clear()
                i += 1
            Else
                Current.Append(c)
                i += 1
            End If
        End While
        Statements.Add(Current.ToString())
        Return Statements.Where(Function(s) s.Trim() <> "").ToList()
    End Function

    ''' <summary>Turns the T-SQL the service sends into SQLite's dialect, outside string literals.</summary>
    Public Function Translate(Statement As String) As String
        Dim IsCreateTable = Regex.IsMatch(Statement, "^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase)
        Dim Limit As String = Nothing
        Dim Parts = Regex.Split(Statement, "('(?:[^']|'')*')")
        For p = 0 To Parts.Length - 1 Step 2
            Dim s = Parts(p)
            If p = 0 Then
                ' TOP becomes LIMIT only when it opens the statement's first SELECT. SQL Server
                ' also takes TOP in subqueries and in UPDATE and DELETE, which pass through here
                ' untranslated.
                Dim TopMatch = Regex.Match(s, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
                If TopMatch.Success Then
                    Limit = TopMatch.Groups(2).Value
                    s = TopMatch.Groups(1).Value & s.Substring(TopMatch.Length)
                End If
            End If
            s = Regex.Replace(s, "\bdbo\.", "", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bN$", "")
            s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\b(RIGHT|LEFT|FORMAT)\s*\(", "TSQL_$1(", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bDATEADD\s*\(\s*(\w+)\s*,", "DATEADD('$1',", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bn?(?:var)?char\s*\(\s*(?:\d+|max)\s*\)", If(IsCreateTable, "TEXT COLLATE NOCASE", "TEXT"), RegexOptions.IgnoreCase)
            Parts(p) = s
        Next
        Return String.Concat(Parts).TrimEnd() & If(Limit Is Nothing, "", " LIMIT " & Limit)
    End Function

    ''' <summary>
    ''' A T-SQL scalar function of the form RETURN (SELECT ...) becomes a SQLite function that runs
    ''' the SELECT with its arguments bound to the function's parameters.
    ''' </summary>
    Private Sub DefineFunction(Name As String, ParameterNames As String(), Body As String)
        Db.CreateFunction(Of Object)(Name,
            Function(Arguments As Object())
                Dim Bound As New Dictionary(Of String, Object)
                For i = 0 To ParameterNames.Length - 1
                    Bound(ParameterNames(i)) = If(i < Arguments.Length AndAlso Not IsNull(Arguments(i)), Arguments(i), Nothing)
                Next
                Dim Rows = Execute(Body, Bound)(0).Rows
                Return If(Rows.Count = 0, Nothing, Rows(0)(0))
            End Function, False)
    End Sub

    ' SQLite hands a NULL argument to a function as Nothing.
    Private Function IsNull(Value As Object) As Boolean
        Return Value Is Nothing OrElse IsDBNull(Value)
    End Function

    Private Function ParseDate(Value As Object) As Date?
        Dim Result As Date
        If IsNull(Value) Then Return Nothing
        If Date.TryParse(Convert.ToString(Value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, Result) Then Return Result
        Return Nothing
    End Function

    Private Sub RegisterFunctions()
        ' GETDATE gives the local time as text in DateFormat here, whereas SQL Server returns a
        ' datetime value.
        Db.CreateFunction(Of String)("GETDATE", Function() Date.Now.ToString(DateFormat, CultureInfo.InvariantCulture), False)
        Db.CreateFunction(Of Object)("DATEADD",
            Function(a As Object())
                Dim Value = ParseDate(a(2))
                If Not Value.HasValue OrElse IsNull(a(1)) Then Return Nothing
                Dim n = Convert.ToInt32(a(1))
                Select Case a(0).ToString().ToLowerInvariant()
                    Case "year", "yy", "yyyy" : Value = Value.Value.AddYears(n)
                    Case "month", "mm", "m" : Value = Value.Value.AddMonths(n)
                    Case "day", "dd", "d" : Value = Value.Value.AddDays(n)
                    Case "hour", "hh" : Value = Value.Value.AddHours(n)
                    Case "minute", "mi", "n" : Value = Value.Value.AddMinutes(n)
                    Case "second", "ss", "s" : Value = Value.Value.AddSeconds(n)
                    ' Only these date parts are known here. SQL Server's DATEADD also takes parts
                    ' such as quarter, week and millisecond, which raise an error here.
                    Case Else : Throw New ArgumentException("DATEADD: unknown part " & a(0).ToString())
                End Select
                Return Value.Value.ToString(DateFormat, CultureInfo.InvariantCulture)
            End Function, False)
        Db.CreateFunction(Of Object)("TSQL_FORMAT",
            Function(a As Object())
                If IsNull(a(0)) Then Return Nothing
                If TypeOf a(0) Is String Then
                    Dim Value = ParseDate(a(0))
                    Return If(Value.HasValue, Value.Value.ToString(a(1).ToString(), CultureInfo.InvariantCulture), Nothing)
                End If
                ' A third culture argument is ignored and the invariant culture is always used.
                ' SQL Server's FORMAT takes an optional culture and otherwise follows the session
                ' language.
                Return Convert.ToDouble(a(0)).ToString(a(1).ToString(), CultureInfo.InvariantCulture)
            End Function, True)
        Db.CreateFunction(Of Object)("TSQL_RIGHT",
            Function(a As Object())
                If IsNull(a(0)) Then Return Nothing
                Dim s = Convert.ToString(a(0), CultureInfo.InvariantCulture)
                Return s.Substring(Math.Max(0, s.Length - Convert.ToInt32(a(1))))
            End Function, True)
        Db.CreateFunction(Of Object)("TSQL_LEFT",
            Function(a As Object())
                If IsNull(a(0)) Then Return Nothing
                Dim s = Convert.ToString(a(0), CultureInfo.InvariantCulture)
                Return s.Substring(0, Math.Min(s.Length, Convert.ToInt32(a(1))))
            End Function, True)
    End Sub
End Module
