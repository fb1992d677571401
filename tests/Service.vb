Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Text.Json.Nodes
Imports System.Threading
Imports Xunit

''' <summary>
''' Starts the SQL Server stand-in on db/schema.sql and tests/data.sql, the DIPASS gate stand-in and
''' the service (under Mono), as the README does, and stops them after the tests.
''' </summary>
Public Class Service
    Implements IDisposable

    ''' <summary>
    ''' Passed to the gate process on its command line each time the gate starts.
    ''' </summary>
    Public Const GateKey As String = "YOUR-DIPASS-KEY"
    ''' <summary>
    ''' The folder holding db/schema.sql. Every process starts there, so their relative paths
    ''' resolve from it.
    ''' </summary>
    Public ReadOnly Root As String
    ''' <summary>
    ''' Every stdout line of every gate started, kept across restarts. It is appended from the
    ''' output-reading thread and read by GateRefund under a lock on the list itself.
    ''' </summary>
    Public ReadOnly GateLines As New List(Of String)
    ''' <summary>
    ''' The build configuration folder name, used to find the other programs' build outputs.
    ''' </summary>
    Private ReadOnly Configuration As String
    ''' <summary>
    ''' Each process started, including gates since stopped, so Dispose can kill whatever is still
    ''' running.
    ''' </summary>
    Private ReadOnly Started As New List(Of Process)
    Private Gate As Process
    ''' <summary>
    ''' Requests use relative paths such as "search", resolved against the service's port 8090.
    ''' </summary>
    Private ReadOnly Http As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8090/")}

    Public Sub New()
        Dim Folder As New IO.DirectoryInfo(AppContext.BaseDirectory)
        ' With a base directory like bin/Release/net10.0, the parent's name is Release.
        Configuration = Folder.Parent.Name
        ' Walks up from the test binaries until it reaches the folder containing db/schema.sql.
        Do Until IO.File.Exists(IO.Path.Combine(Folder.FullName, "db", "schema.sql"))
            Folder = Folder.Parent
        Loop
        Root = Folder.FullName
        ' The database listens on 14330, the port Sql connects to, and is loaded from the schema
        ' and then the seed data.
        Start("dotnet", $"stubs/SqlServer/bin/{Configuration}/net10.0/SqlServerStandIn.dll 14330 db/schema.sql tests/data.sql", Nothing)
        StartGate()
        ' Started last, after the database and gate are already listening.
        Start("mono", $"src/bin/{Configuration}/net48/FenleRen.exe", Nothing)
    End Sub

    ''' <summary>
    ''' Starts a process in Root and copies its stdout and stderr into Output. Stdout lines also go
    ''' to Lines when that list is given. It returns once a stdout line contains "listening"; if
    ''' none arrives within 60 seconds, it kills everything started so far and throws with the
    ''' captured output.
    ''' </summary>
    Private Function Start(FileName As String, Arguments As String, Lines As List(Of String)) As Process
        Dim Info As New ProcessStartInfo(FileName, Arguments) With {.WorkingDirectory = Root, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' Set for every process, not only the one run under mono.
        Info.Environment("MONO_IOMAP") = "all"
        Dim Listening As New ManualResetEventSlim
        Dim Output As New StringBuilder
        Dim Started_ = Process.Start(Info)
        AddHandler Started_.OutputDataReceived, Sub(sender, e)
                                                    ' A Nothing line marks the end of the stream and is
                                                    ' not recorded.
                                                    If e.Data Is Nothing Then Return
                                                    SyncLock Output
                                                        Output.AppendLine(e.Data)
                                                    End SyncLock
                                                    If Lines IsNot Nothing Then
                                                        SyncLock Lines
                                                            Lines.Add(e.Data)
                                                        End SyncLock
                                                    End If
                                                    ' Set from the reading thread; this releases the
                                                    ' Wait below on the calling thread.
                                                    If e.Data.Contains("listening") Then Listening.Set()
                                                End Sub
        AddHandler Started_.ErrorDataReceived, Sub(sender, e)
                                                   SyncLock Output
                                                       Output.AppendLine(e.Data)
                                                   End SyncLock
                                               End Sub
        ' The handlers are attached before reading begins, so no line is missed.
        Started_.BeginOutputReadLine()
        Started_.BeginErrorReadLine()
        ' Recorded before the wait, so the Dispose on timeout also kills this process.
        Started.Add(Started_)
        If Not Listening.Wait(TimeSpan.FromSeconds(60)) Then
            Dispose()
            Throw New InvalidOperationException($"{FileName} {Arguments} did not start:{Environment.NewLine}{Output}")
        End If
        Return Started_
    End Function

    Public Sub StartGate()
        ' Listens on 8091. Each call replaces Gate, so StopGate acts only on the latest gate.
        Gate = Start("dotnet", $"stubs/DipassGate/bin/{Configuration}/net10.0/DipassGateStandIn.dll 8091 {GateKey}", GateLines)
    End Sub

    Public Sub StopGate()
        Gate.Kill()
        ' Waits for the exit, so the next request runs with no gate process left.
        Gate.WaitForExit()
    End Sub

    ''' <summary>
    ''' The line the gate printed for the refund of a ticket, waited for up to Seconds (its output
    ''' reaches the tests a moment after it answers), or Nothing.
    ''' </summary>
    Public Function GateRefund(Pnr As String, Seconds As Integer) As String
        ' The list is checked once before the deadline test, so even a zero wait looks at least
        ' once. It is then rechecked every 50 ms.
        Dim Until = Date.Now.AddSeconds(Seconds)
        Do
            SyncLock GateLines
                ' The space after the PNR avoids prefix matches: a line for KT-RB-50H does not
                ' satisfy a search for KT-RB-5.
                Dim Line = GateLines.FirstOrDefault(Function(l) l.StartsWith("refund ") AndAlso l.Contains($"Pnr={Pnr} "))
                If Line IsNot Nothing Then Return Line
            End SyncLock
            If Date.Now > Until Then Return Nothing
            Thread.Sleep(50)
        Loop
    End Function

    Public Function GetJson(ApiKey As String, Path As String) As JsonNode
        Return Send(ApiKey, New HttpRequestMessage(HttpMethod.Get, Path))
    End Function

    Public Function PostJson(ApiKey As String, Path As String, Body As Object) As JsonNode
        Return Send(ApiKey, New HttpRequestMessage(HttpMethod.Post, Path) With {.Content = New StringContent(JsonSerializer.Serialize(Body), Encoding.UTF8, "application/json")})
    End Function

    Private Function Send(ApiKey As String, Request As HttpRequestMessage) As JsonNode
        ' The key travels in the X-API-Key header, and the service answers according to it.
        Request.Headers.Add("X-API-Key", ApiKey)
        Dim Response = Http.Send(Request)
        Dim Text = Response.Content.ReadAsStringAsync().Result
        ' Any non-success HTTP status fails the test, with the body as the message. Refusals are
        ' therefore expected as HTTP successes with status fields in the body.
        Assert.True(Response.IsSuccessStatusCode, Text)
        Return JsonNode.Parse(Text)
    End Function

    ''' <summary>Runs SQL on the database the service uses, for what no endpoint shows or sets.</summary>
    Public Function Sql(Query As String, ParamArray Values As String()) As DataTable
        ' Opens a new connection for each call, on the database port the constructor started.
        Using Connection As New SqlConnection("Data Source=127.0.0.1,14330;Initial Catalog=POJALDEBEX;User ID=test;Password=test;Encrypt=false")
            Connection.Open()
            Dim Table As New DataTable
            Using Command As New SqlCommand(Query, Connection)
                For i = 0 To Values.Length - 1
                    ' Values bind in order as @p0, @p1 and so on, all as VarChar.
                    Command.Parameters.Add("@p" & i, SqlDbType.VarChar).Value = Values(i)
                Next
                ' UPDATE and CREATE statements return no rows, which leaves an empty table.
                Table.Load(Command.ExecuteReader())
            End Using
            Return Table
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Started_ In Started
            ' Kill(True) also ends child processes. Processes already exited, such as a stopped
            ' gate, are skipped.
            If Not Started_.HasExited Then Started_.Kill(True)
        Next
    End Sub
End Class

''' <summary>
''' xUnit creates one Service for every class marked with this collection, passes it to their
''' constructors and disposes it after the last test. Tests in one collection do not run in
''' parallel, so the shared database and gate are never used at the same time.
''' </summary>
<CollectionDefinition("Service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of Service)
End Class
