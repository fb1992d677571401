''' <summary>
''' Wraps the Security_ApiKey SQL Server table. Each method builds one SQL batch from the private
''' templates and runs it either on its own connection or on the command and transaction of a shared
''' SqlTrans, then loads any returned rows into Rows through AssignResult. The constructor decides
''' which path runs, because only the SqlTrans overload sets SqlTransObj. Every database method
''' stores its outcome in LastExecutionResult as well as returning it, and most replace Rows, so
''' Row, RowCount and Security_ApiKeyDataTable reflect the latest call. Editing one record takes
''' calls in order: BeginUpdate loads it into UpdateRow and remembers its key, the caller changes
''' UpdateRow, and Update writes it back.
''' </summary>
Public Class Security_ApiKey
Public ConnectionString As String = ""
''' <summary>
''' CloseConnection makes closing the reader also close the connection on the standalone path. The
''' transaction path ignores this field and calls ExecuteReader with no behaviour, so the shared
''' connection stays open.
''' </summary>
Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
''' <summary>
''' Replaced by each database method, so it describes only the most recent call.
''' </summary>
Public LastExecutionResult As New ExecutionResult
''' <summary>
''' Filled by AssignResult and cleared at the start of every read, so a later call discards an
''' earlier call's rows even when it returns nothing.
''' </summary>
Public Rows As New System.Collections.Generic.List(Of Security_ApiKeyRow)
''' <summary>
''' Working copy of one record between BeginUpdate and Update; Update sends the fields of this
''' object, not those in Rows.
''' </summary>
Public UpdateRow As New Security_ApiKeyRow
''' <summary>
''' Rows queued by the caller for BulkInsert; nothing here clears the list after they are sent.
''' </summary>
Public InsertRow As New System.Collections.Generic.List(Of Security_ApiKeyRow)
''' <summary>
''' Column renames used by Security_ApiKeyDataTable, rebuilt by PrepareNewColName before each use.
''' </summary>
Private SubColNameList As New System.Collections.Generic.List(Of SubsColName)
''' <summary>
''' Set only by the SqlTrans constructor; when it is Nothing, every method opens and closes its own
''' connection.
''' </summary>
Private SqlTransObj As SqlTrans
''' <summary>
''' Key recorded by BeginUpdate; 0 means no record was chosen and makes Update return without
''' touching the database.
''' </summary>
Private pkId As Integer = 0
''' <summary>
''' Every SELECT below lists Id, ApiKey, Note, CB, CO, RouteId in this order, which is the ordinal
''' order AssignResult and BeginUpdate read, so reordering breaks the mapping.
''' </summary>
Private FSecurity_ApiKeySA As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey];"
''' <summary>
''' {0} is replaced verbatim by the caller's filter text, so the filter must be a complete SQL
''' condition, e.g. "[RouteId] = 'A'".
''' </summary>
Private FSecurity_ApiKeySAF As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE {0};"
Private FSecurity_ApiKeySAFTOPN As String = "SELECT TOP {1} [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE {0};"
Private FSecurity_ApiKeySK As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE [Id] = @pId;"
''' <summary>
''' The trailing SELECT with SCOPE_IDENTITY returns the row just inserted, including its
''' server-assigned Id, so Insert leaves that one row in Rows.
''' </summary>
Private FSecurity_ApiKeyI As String = "INSERT INTO [Security_ApiKey] ([ApiKey], [Note], [CB], [CO], [RouteId]) VALUES (@pApiKey, @pNote, @pCB, @pCO, @pRouteId); SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE [Id] = SCOPE_IDENTITY();"
''' <summary>
''' The SELECT runs before the DELETE, so the reader returns the row as it was and Rows keeps what
''' was removed.
''' </summary>
Private FSecurity_ApiKeyD As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE [Id] = @pId; DELETE FROM [Security_ApiKey] WHERE [Id] = @pId;"
''' <summary>
''' Both statements use the same {0} condition, so the returned rows are exactly those the DELETE
''' then removes.
''' </summary>
Private FSecurity_ApiKeyDF As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE {0}; DELETE FROM [Security_ApiKey] WHERE {0};"
''' <summary>
''' Returns no result set, so Truncate leaves Rows empty.
''' </summary>
Private FSecurity_ApiKeyT As String = "TRUNCATE TABLE [Security_ApiKey];"
''' <summary>
''' The UPDATE runs first and the SELECT second, so Rows receives the values after the change.
''' </summary>
Private FSecurity_ApiKeyU As String = "UPDATE [Security_ApiKey] SET [ApiKey] = @pApiKey, [Note] = @pNote, [CB] = @pCB, [CO] = @pCO, [RouteId] = @pRouteId WHERE [Id] = @pkId; SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE [Id] = @pkId;"
''' <summary>
''' Here the SELECT precedes the UPDATE, so Rows shows values from before the change; {1} is a raw
''' SET list such as "[Note] = NULL".
''' </summary>
Private FSecurity_ApiKeyUF As String = "SELECT [Id], [ApiKey], [Note], [CB], [CO], [RouteId] FROM [Security_ApiKey] WHERE {0}; UPDATE [Security_ApiKey] SET {1} WHERE {0};"

Public ReadOnly Property Row() As Security_ApiKeyRow
Get
' Rows(0) throws when Rows is empty, so check RowCount or the last result first.
Return Rows(0)
End Get
End Property

Public ReadOnly Property RowCount() As Integer
Get
Return Rows.Count
End Get
End Property

''' <summary>
''' Built fresh on each read from the current Rows with typed columns. The returned table carries
''' display names, so "ApiKey" becomes "Api Key" and "RouteId" becomes "Route Id".
''' </summary>
Public ReadOnly Property Security_ApiKeyDataTable As DataTable
Get
Dim ResultTable As New DataTable("Security_ApiKey")
ResultTable.Columns.Add("Id", GetType(Integer))
ResultTable.Columns.Add("ApiKey", GetType(String))
ResultTable.Columns.Add("Note", GetType(String))
ResultTable.Columns.Add("CB", GetType(String))
ResultTable.Columns.Add("CO", GetType(Date))
ResultTable.Columns.Add("RouteId", GetType(String))
For Each R As Security_ApiKeyRow In Rows
' Positional: the array order must match the order in which the columns were added above.
Dim RowArray() As Object = {R.Id, R.ApiKey, R.Note, R.CB, R.CO, R.RouteId}
ResultTable.Rows.Add(RowArray)
Next
' Refills the list before renaming, so it never carries duplicate entries from earlier reads.
PrepareNewColName()
Return Common.ReplaceColumnName(ResultTable, SubColNameList)
End Get
End Property

''' <summary>
''' Clears first, so repeated calls keep one entry per column.
''' </summary>
Public Sub PrepareNewColName()
SubColNameList.Clear()
SubColNameList.Add(New SubsColName("Id", "Id"))
SubColNameList.Add(New SubsColName("ApiKey", "Api Key"))
SubColNameList.Add(New SubsColName("Note", "Note"))
SubColNameList.Add(New SubsColName("CB", "C B"))
SubColNameList.Add(New SubsColName("CO", "C O"))
SubColNameList.Add(New SubsColName("RouteId", "Route Id"))
End Sub

''' <summary>
''' Standalone mode: each call opens and closes its own connection from this string.
''' </summary>
Public Sub New(ByVal pConnectionString As String)
ConnectionString = pConnectionString
End Sub

''' <summary>
''' Transaction mode: every command runs on SqlTransObj.SqlCmd, so statements join the caller's
''' transaction, and the caller handles commit, rollback and closing.
''' </summary>
Public Sub New(ByRef pSqlTransaction As SqlTrans)
SqlTransObj = pSqlTransaction
End Sub

''' <summary>
''' Reads the whole table into Rows. Result is EMPTY when no row comes back, SUCCESS otherwise, and
''' FAILED with the message when executing or reading throws.
''' </summary>
Public Function GetData() As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeySA
' Opening the connection happens outside the Try, so a connection failure reaches the caller as an
' exception instead of a FAILED result.
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
' The shared command is reconfigured on each call because every method of this class reuses it
' with different text.
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
' The shared command still holds the previous call's parameters; clearing them keeps them from
' being sent with this text.
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
' AssignResult replaces Rows and reports whether any row was read.
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
If Rows.Count = 0 Then
Result.Result = RESULTTYPE.EMPTY
Else
Result.Result = RESULTTYPE.SUCCESS
End If
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
' Reached with an open reader only when an exception skipped the Close above.
If Dr IsNot Nothing Then Dr.Close()
' Only the standalone path owns its connection; the shared connection is left open for the caller.
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Loads the single row whose Id equals pId into Rows, or returns EMPTY when no row has that key.
''' </summary>
Public Function GetDataByKey(ByVal pId As Integer) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeySK
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
' The key is sent as a typed parameter, unlike the filter methods, which splice text into the SQL.
Cmd.Parameters.Add("@pId", SqlDbType.Int)
Cmd.Parameters(0).Value = pId
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
SqlTransObj.SqlCmd.Parameters.Add("@pId", SqlDbType.Int)
SqlTransObj.SqlCmd.Parameters(0).Value = pId
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
If Rows.Count = 0 Then
Result.Result = RESULTTYPE.EMPTY
Else
Result.Result = RESULTTYPE.SUCCESS
End If
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Filter goes straight into the WHERE clause; an empty string yields "WHERE ;", which SQL Server
''' rejects, so the result is FAILED.
''' </summary>
Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = String.Format(FSecurity_ApiKeySAF, Filter)
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_ApiKeySAF, Filter)
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
If Rows.Count = 0 Then
Result.Result = RESULTTYPE.EMPTY
Else
Result.Result = RESULTTYPE.SUCCESS
End If
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' e.g. Filter "[Note] IS NULL" and NumberOfRows 5 give "SELECT TOP 5 ... WHERE [Note] IS NULL;".
''' With no ORDER BY, the server picks which rows make up the top N.
''' </summary>
Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = String.Format(FSecurity_ApiKeySAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_ApiKeySAFTOPN, Filter, NumberOfRows)
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
If Rows.Count = 0 Then
Result.Result = RESULTTYPE.EMPTY
Else
Result.Result = RESULTTYPE.SUCCESS
End If
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Arguments are Object so callers can pass Nothing, which is sent as DBNull to store NULL. On
''' success Rows holds the inserted row with its new Id.
''' </summary>
Public Function Insert(ByVal pApiKey As Object, ByVal pNote As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pRouteId As Object) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeyI
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
Cmd.Parameters.Add("@pApiKey", SqlDbType.VarChar)
' Nothing becomes DBNull.Value because SqlClient does not send a parameter whose Value is Nothing,
' and the statement would then fail for a missing parameter.
Cmd.Parameters(0).Value = IIf(pApiKey Is Nothing, DBNull.Value, pApiKey)
Cmd.Parameters.Add("@pNote", SqlDbType.VarChar)
Cmd.Parameters(1).Value = IIf(pNote Is Nothing, DBNull.Value, pNote)
Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
Cmd.Parameters(2).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
' CO is typed DateTime, so a non-null value must convert to a date, or execution fails and the
' result is FAILED.
Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
Cmd.Parameters(3).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
Cmd.Parameters.Add("@pRouteId", SqlDbType.VarChar)
Cmd.Parameters(4).Value = IIf(pRouteId Is Nothing, DBNull.Value, pRouteId)
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
SqlTransObj.SqlCmd.Parameters.Add("@pApiKey", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pApiKey Is Nothing, DBNull.Value, pApiKey)
SqlTransObj.SqlCmd.Parameters.Add("@pNote", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pNote Is Nothing, DBNull.Value, pNote)
SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
SqlTransObj.SqlCmd.Parameters.Add("@pRouteId", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pRouteId Is Nothing, DBNull.Value, pRouteId)
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
' SUCCESS is set once the batch runs, without checking that a row came back.
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' On success Rows holds the deleted row, read before removal. A missing key still gives SUCCESS,
''' with Rows empty and IsHasResult False.
''' </summary>
Public Function DeleteByKey(ByVal pId As Integer) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeyD
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
Cmd.Parameters.Add("@pId", SqlDbType.Int)
Cmd.Parameters(0).Value = pId
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
SqlTransObj.SqlCmd.Parameters.Add("@pId", SqlDbType.Int)
SqlTransObj.SqlCmd.Parameters(0).Value = pId
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Deletes every row matching Filter and first returns those rows in Rows; the same text drives
''' both statements.
''' </summary>
Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = String.Format(FSecurity_ApiKeyDF, Filter)
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_ApiKeyDF, Filter)
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Removes all rows. The batch returns no rows, so AssignResult just clears Rows and IsHasResult is
''' False.
''' </summary>
Public Function Truncate() As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeyT
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' First step of an edit: pId goes into pkId before any query, so even a key that is not found
''' leaves pkId set.
''' </summary>
Public Function BeginUpdate(ByVal pId As Integer) As ExecutionResult
pkId = pId
Dim Result As New ExecutionResult
Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeySK
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
Cmd.Parameters.Add("@pId", SqlDbType.Int)
Cmd.Parameters(0).Value = pId
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
SqlTransObj.SqlCmd.Parameters.Add("@pId", SqlDbType.Int)
SqlTransObj.SqlCmd.Parameters(0).Value = pId
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
' Rows is cleared but not refilled here; the fetched values go into UpdateRow instead.
Rows.Clear()
' Id is the key, so at most one row is expected; UpdateRow keeps the last one read.
While Dr.Read
Result.IsHasResult = True
If Dr.IsDBNull(0) Then
UpdateRow.Id = Nothing
Else
UpdateRow.Id = Dr(0)
End If
UpdateRow.ApiKey = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
UpdateRow.Note = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
UpdateRow.CB = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
UpdateRow.CO = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
UpdateRow.RouteId = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
End While
Dr.Close()
Dr = Nothing
' EMPTY when the key matched nothing; UpdateRow then keeps whatever it held before.
Result.Result = If(Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Second step of an edit: writes UpdateRow back to the row keyed by pkId and returns the updated
''' row in Rows.
''' </summary>
Public Function Update() As ExecutionResult
' Covers the case where BeginUpdate was never called or was given 0. The fresh result returned
' here is not stored in LastExecutionResult.
If pkId = 0 Then
Return New ExecutionResult
End If
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
Dim SqlScript As String = FSecurity_ApiKeyU
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = SqlScript
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = SqlScript
End If
Try
If SqlTransObj Is Nothing Then
' Reloads Rows and LastExecutionResult for pkId; this method's own result below overwrites both
' again.
GetDataByKey(pkId)
' @pkId selects the row in both WHERE clauses, while the column values come from UpdateRow.
Cmd.Parameters.Add("@pkId", SqlDbType.Int)
Cmd.Parameters(0).Value = pkId
Cmd.Parameters.Add("@ppkId", SqlDbType.Int)
Cmd.Parameters(1).Value = UpdateRow.Id
Cmd.Parameters.Add("@pApiKey", SqlDbType.VarChar)
Cmd.Parameters(2).Value = IIf(UpdateRow.ApiKey Is Nothing, DBNull.Value, UpdateRow.ApiKey)
Cmd.Parameters.Add("@pNote", SqlDbType.VarChar)
Cmd.Parameters(3).Value = IIf(UpdateRow.Note Is Nothing, DBNull.Value, UpdateRow.Note)
Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
Cmd.Parameters(4).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
Cmd.Parameters(5).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
Cmd.Parameters.Add("@pRouteId", SqlDbType.VarChar)
Cmd.Parameters(6).Value = IIf(UpdateRow.RouteId Is Nothing, DBNull.Value, UpdateRow.RouteId)
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
SqlTransObj.SqlCmd.Parameters.Add("@pkId", SqlDbType.Int)
SqlTransObj.SqlCmd.Parameters(0).Value = pkId
SqlTransObj.SqlCmd.Parameters.Add("@ppkId", SqlDbType.Int)
SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.Id
SqlTransObj.SqlCmd.Parameters.Add("@pApiKey", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(2).Value = IIf(UpdateRow.ApiKey Is Nothing, DBNull.Value, UpdateRow.ApiKey)
SqlTransObj.SqlCmd.Parameters.Add("@pNote", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(3).Value = IIf(UpdateRow.Note Is Nothing, DBNull.Value, UpdateRow.Note)
SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
SqlTransObj.SqlCmd.Parameters.Add("@pRouteId", SqlDbType.VarChar)
SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.RouteId Is Nothing, DBNull.Value, UpdateRow.RouteId)
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
' SUCCESS even when no row has Id pkId; in that case Rows is empty and IsHasResult is False.
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Filter and SetValues are spliced into the SQL as text, e.g. Filter "[RouteId] = 'R1'" and
''' SetValues "[Note] = 'moved'". Rows then holds the matching rows as they were before the update.
''' </summary>
Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
Dim Result As New ExecutionResult
        Dim Cmd As System.Data.SqlClient.SqlCommand = Nothing
        Dim Dr As System.Data.SqlClient.SqlDataReader = Nothing
If SqlTransObj Is Nothing Then
            Cmd = New System.Data.SqlClient.SqlCommand
            Cmd.Connection = New System.Data.SqlClient.SqlConnection(ConnectionString)
Cmd.CommandType = CommandType.Text
Cmd.CommandTimeout = Common.CommandTimeout
Cmd.CommandText = String.Format(FSecurity_ApiKeyUF, Filter, SetValues)
            Cmd.Connection.Open()
Else
SqlTransObj.SqlCmd.CommandType = CommandType.Text
SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_ApiKeyUF, Filter, SetValues)
End If
Try
If SqlTransObj Is Nothing Then
Dr = Cmd.ExecuteReader(CommandBehaviour)
Else
SqlTransObj.SqlCmd.Parameters.Clear()
Dr = SqlTransObj.SqlCmd.ExecuteReader
End If
Result.IsHasResult = AssignResult(Dr)
Dr.Close()
Dr = Nothing
Result.Result = RESULTTYPE.SUCCESS
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
If Dr IsNot Nothing Then Dr.Close()
If SqlTransObj Is Nothing Then
Cmd.Connection.Close()
Cmd.Dispose()
End If
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Sends the rows queued in InsertRow in one SqlBulkCopy operation into the fixed table name; Rows
''' is not changed.
''' </summary>
Public Function BulkInsert() As ExecutionResult
Dim Result As New ExecutionResult
Try
Dim BulkTable As New DataTable("Security_ApiKey")
' Untyped columns in the table's order. With no column mappings SqlBulkCopy matches columns by
' position, so R.RowArray must give its values in this same order.
BulkTable.Columns.Add("Id")
BulkTable.Columns.Add("ApiKey")
BulkTable.Columns.Add("Note")
BulkTable.Columns.Add("CB")
BulkTable.Columns.Add("CO")
BulkTable.Columns.Add("RouteId")
' An empty InsertRow still runs and writes nothing.
For Each R As Security_ApiKeyRow In InsertRow
BulkTable.Rows.Add(R.RowArray)
Next
If SqlTransObj Is Nothing Then
' Using closes the connection even when WriteToServer throws; the Catch below then turns the
' exception into FAILED.
Using SqlConn As New SqlClient.SqlConnection(ConnectionString)
SqlConn.Open()
Using SqlBulkCopy1 As New SqlClient.SqlBulkCopy(SqlConn)
' Default options do not keep source identity values, so the server assigns Id, as it does for
' Insert through SCOPE_IDENTITY.
SqlBulkCopy1.DestinationTableName = "Security_ApiKey"
SqlBulkCopy1.WriteToServer(BulkTable)
End Using
BulkTable.Dispose()
Result.Result = RESULTTYPE.SUCCESS
End Using
Else
' Passing the transaction makes the copy part of the caller's pending work, so it is committed or
' rolled back with it.
Using SqlBulkCopy1 As New SqlClient.SqlBulkCopy(SqlTransObj.SqlCon, SqlClient.SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
SqlBulkCopy1.DestinationTableName = "Security_ApiKey"
SqlBulkCopy1.WriteToServer(BulkTable)
End Using
BulkTable.Dispose()
Result.Result = RESULTTYPE.SUCCESS
End If
Catch ex As Exception
Result.MessageException = ex.Message
Result.Result = RESULTTYPE.FAILED
End Try
LastExecutionResult = Result
Return Result
End Function

''' <summary>
''' Runs GetDataByKey, so it also replaces Rows and LastExecutionResult. A FAILED lookup returns
''' False, the same as a missing key.
''' </summary>
Public Function IsKeyAvailable(ByVal pId As Integer) As Boolean
Try
Dim R = GetDataByKey(pId)
If R.IsHasResult Then
Return True
End If
Return False
Catch ex As Exception
Return False
End Try
End Function

''' <summary>
''' Loader for every read except BeginUpdate. It reads columns by ordinal 0 to 5, turns each DBNull
''' into Nothing, and returns True when at least one row was read.
''' </summary>
Public Function AssignResult(ByVal Dr As Data.SqlClient.SqlDataReader) As Boolean
' Cleared even when the reader has no rows, so an empty result never leaves stale rows behind.
Rows.Clear()
While Dr.Read
Dim R As New Security_ApiKeyRow
If Dr.IsDBNull(0) Then
R.Id = Nothing
Else
R.Id = Dr(0)
End If
' IIf evaluates Dr(1) even for NULL; that only yields DBNull, which is then discarded.
R.ApiKey = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
R.Note = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
R.CB = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
R.CO = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
R.RouteId = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
Rows.Add(R)
End While
If Rows.Count > 0 Then
AssignResult = True
Else
AssignResult = False
End If
End Function

End Class
