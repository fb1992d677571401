''' <summary>
''' Class definition for table: Helper_NoBangkuBus
''' </summary>
Public Class Helper_NoBangkuBus
	''' <summary>
	''' Connection string for this instance
	''' </summary>
	Public ConnectionString As String = ""

	''' <summary>
	''' Default behaviour is ' CloseConnection '
	''' </summary>
	Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection

	''' <summary>
	''' The last execution result kept in. 
	''' Check the Result property for current value
	''' </summary>
	Public LastExecutionResult As New ExecutionResult() 

	''' <summary>
	''' List of table: Helper_NoBangkuBus fields
	''' </summary>
	Public Rows As New List(Of Helper_NoBangkuBusRow) 

	''' <summary>
	''' An instance of Helper_NoBangkuBusRow that can be used to delete or update a row
	''' </summary>
	Public UpdateRow As New Helper_NoBangkuBusRow() 

	''' <summary>
	''' A list of Helper_NoBangkuBusRow that can be used to perform BulkInsert
	''' </summary>
	''' <remarks>This list should NOT contain more than 1000 rows, it may cause high memory load on the server.
	''' To populate this list, use a loop to perform AddNew method
	''' </remarks>
	Public InsertRow As New List(Of Helper_NoBangkuBusRow) 

	''' <summary>
	''' Holds pairs of raw column name and spaced display label; PrepareNewColName refills it, and
	''' Helper_NoBangkuBusDataTable passes it on to Common.ReplaceColumnName.
	''' </summary>
	Private SubColNameList As New List(Of SubsColName)
	
	''' <summary>
	''' When set by the transaction constructor, every method reuses SqlTransObj.SqlCmd and never
	''' opens, closes or disposes a connection. When Nothing, each call builds, opens and closes its
	''' own connection from ConnectionString.
	''' </summary>
	Private SqlTransObj As SqlTrans
	
	''' <summary>
	''' Returns the first loaded row. On an empty Rows list, such as after an EMPTY or FAILED
	''' result, the List indexer throws ArgumentOutOfRangeException, so check RowCount or the last
	''' Result first.
	''' </summary>
	Public ReadOnly Property Row() As Helper_NoBangkuBusRow
		Get
			Return Rows(0)
		End Get
	End Property

	''' <summary>
	''' Reflects only the rows loaded by the most recent call that went through AssignResult;
	''' BeginUpdate clears Rows and leaves the list empty.
	''' </summary>
	Public ReadOnly Property RowCount() As Integer
		Get
			Return Rows.Count
		End Get
	End Property
	
	''' <summary>
	''' Builds a new typed table from Rows on each access, so later changes to Rows show up on the
	''' next read and not in tables already returned.
	''' </summary>
	Public ReadOnly Property Helper_NoBangkuBusDataTable() As DataTable
		Get
			' Columns are added in the same order as the values passed to dt.Rows.Add below; the
			' two lists must stay aligned.
			Dim dt As New DataTable("Helper_NoBangkuBus")
			dt.Columns.Add("NoUrut", GetType(Integer))
			dt.Columns.Add("KodeTipeBus", GetType(System.String))
			dt.Columns.Add("NoBangku", GetType(System.String))
			For Each r As Helper_NoBangkuBusRow In Rows
				dt.Rows.Add(r.NoUrut, r.KodeTipeBus, r.NoBangku)
			Next
			' Rebuilding the list on each access, after the Clear inside PrepareNewColName, keeps
			' repeated reads from piling up duplicate pairs.
			PrepareNewColName()
			Return Common.ReplaceColumnName(dt, SubColNameList)
		End Get
	End Property
	
	''' <summary>
	''' Fills SubColNameList with one pair per table column; it can also be called directly before
	''' reusing the list elsewhere.
	''' </summary>
	Public Sub PrepareNewColName()
		' Without this Clear, each call would append another set of three pairs.
		SubColNameList.Clear
        SubColNameList.Add(New SubsColName("NoUrut", "No Urut"))
        SubColNameList.Add(New SubsColName("KodeTipeBus", "Kode Tipe Bus"))
        SubColNameList.Add(New SubsColName("NoBangku", "No Bangku"))
	End Sub 
	
	''' <summary>
	''' Class constructor
	''' </summary>
	''' <param name="pConnectionString">Connection string used to instantiate this class</param>
	Public Sub New(ByVal pConnectionString As String)
		' Only this constructor sets ConnectionString; SqlTransObj stays Nothing, so every method
		' runs on its own short-lived connection.
		ConnectionString = pConnectionString
	End Sub

	''' <summary>
	''' In this mode ConnectionString stays empty and all commands run on the SqlCmd, connection and
	''' transaction held by pSqlTransaction, so committing or rolling back is left to the caller.
	''' </summary>
	Public Sub New(ByRef pSqlTransaction As SqlTrans)
		' Every later call checks this field to choose between the per-call connection path and
		' the shared-command path.
		SqlTransObj = pSqlTransaction
	End Sub

	''' <summary>
	''' Retrieve entire records from table Helper_NoBangkuBus
	''' </summary>
	Public Function GetData() As ExecutionResult 
		' The same pattern repeats in each data method: prepare a command, execute it as a reader,
		' load Rows through AssignResult, then record the outcome in both the return value and
		' LastExecutionResult.
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		' Connection.Open runs before the Try, so a failure to connect reaches the caller as an
		' exception and does not become a FAILED result.
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			sqlComm.CommandText = FHelper_NoBangkuBusSA
			' The non-transaction path opens a new connection on every call. Nothing is kept open
			' between calls.
			sqlComm.Connection.Open()
		Else
			' The shared command is reconfigured on every call because earlier calls on the same
			' SqlTrans may have left a different text or timeout on it.
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusSA
		End If
		Try
			If SqlTransObj Is Nothing Then
				' With the default CloseConnection behaviour, closing the reader also closes the
				' connection; the explicit Close after the Try is then a no-op.
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				' The shared command can still carry parameters from an earlier Insert or Update;
				' clearing them keeps stale values off this parameterless query.
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' AssignResult empties Rows before reading, so a call always replaces, never appends
			' to, what earlier calls loaded.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' EMPTY and SUCCESS are chosen only by whether any row came back.
			If Rows.Count = 0 Then
				methodResult.Result = RESULTTYPE.EMPTY
			Else
				methodResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			' Only the message text is kept; the exception itself is not rethrown, so callers must
			' inspect Result.
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		' sqlDr is still set here only when an exception struck after ExecuteReader, because the
		' success path sets it to Nothing.
		If sqlDr IsNot Nothing Then sqlDr.Close()
		' Cleanup runs only for the self-owned command; in transaction mode the shared command and
		' its connection belong to SqlTrans.
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		' Stored on both success and failure, so LastExecutionResult always mirrors the return
		' value of the latest call that reached this point.
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Retrieve row from table Helper_NoBangkuBus by it's primary key(s)
	''' </summary>
	Public Function GetDataByKey() As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			sqlComm.CommandText = FHelper_NoBangkuBusSK
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusSK
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' Rows and IsHasResult come from whatever FHelper_NoBangkuBusSK returns; no key
			' parameters are added, and the shared command's parameters are cleared first.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			If Rows.Count = 0 Then
				methodResult.Result = RESULTTYPE.EMPTY
			Else
				methodResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Retrieve rows from table Helper_NoBangkuBus by filtering using a WHERE CLAUSE
	''' </summary>
	''' <param name="Filter">WHERE CLAUSE filter, do not incluse the WHERE keyword</param>
	Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' Filter is placed verbatim after WHERE. For example, Filter "[NoBangku] = '1A'"
			' yields "... FROM [Helper_NoBangkuBus] WHERE [NoBangku] = '1A';".
			sqlComm.CommandText = String.Format(FHelper_NoBangkuBusSAF, Filter)
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_NoBangkuBusSAF, Filter)
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' A filter that matches nothing still runs without error and reports EMPTY, not
			' FAILED.
			If Rows.Count = 0 Then
				methodResult.Result = RESULTTYPE.EMPTY
			Else
				methodResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Retrieve Top N rows from table Helper_NoBangkuBus by filtering using a WHERE CLAUSE
	''' </summary>
	''' <param name="Filter">WHERE CLAUSE filter, do not incluse the WHERE keyword</param>
	''' <param name="NumberOfRows">Total of top rows to retrieve</param>
	Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' Filter fills {0} and NumberOfRows fills {1}. For example, ("[KodeTipeBus] = 'B'", 5)
			' produces "SELECT TOP 5 ... WHERE [KodeTipeBus] = 'B';", and NumberOfRows 0 gives an
			' EMPTY result.
			sqlComm.CommandText = String.Format(FHelper_NoBangkuBusSAFTOPN, Filter, NumberOfRows)
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_NoBangkuBusSAFTOPN, Filter, NumberOfRows)
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			If Rows.Count = 0 Then
				methodResult.Result = RESULTTYPE.EMPTY
			Else
				methodResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Inserts a new row in table Helper_NoBangkuBus
	''' </summary>
	Public Function Insert(ByVal pNoUrut as Object, ByVal pKodeTipeBus as Object, ByVal pNoBangku as Object) As ExecutionResult
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' This script inserts the row and then selects it back by KodeTipeBus and NoUrut, so
			' Rows ends up holding the stored row.
			sqlComm.CommandText = FHelper_NoBangkuBusI
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusI
		End If

		Try
			If SqlTransObj Is Nothing Then
				' Parameters are added in a fixed order, and the indexes 0, 1 and 2 used on the
				' next lines depend on that order.
				sqlComm.Parameters.Add("@pNoUrut", SqlDbType.Int)
				' Nothing becomes DBNull.Value so the column receives SQL NULL; a parameter whose
				' Value is Nothing would count as not supplied.
				sqlComm.Parameters(0).Value = IIf( pNoUrut Is Nothing , System.DBNull.Value, pNoUrut )
				sqlComm.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				sqlComm.Parameters(1).Value = IIf( pKodeTipeBus Is Nothing , System.DBNull.Value, pKodeTipeBus )
				sqlComm.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				sqlComm.Parameters(2).Value = IIf( pNoBangku Is Nothing , System.DBNull.Value, pNoBangku )
				' ExecuteReader is used even for data changes so that the trailing SELECT of the
				' script can be read by AssignResult.
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				' Clearing first matters on the shared command, since adding a second "@pNoUrut"
				' next to a leftover one would break the command.
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add("@pNoUrut", SqlDbType.Int)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf( pNoUrut Is Nothing , System.DBNull.Value, pNoUrut )
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = IIf( pKodeTipeBus Is Nothing , System.DBNull.Value, pKodeTipeBus )
				SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf( pNoBangku Is Nothing , System.DBNull.Value, pNoBangku )

				'with transaction, execute here
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' After a successful insert, IsHasResult is True when the read-back SELECT found the
			' row and Rows then holds that one row.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' Result is SUCCESS whenever no exception occurred; unlike the reads, inserts never
			' report EMPTY.
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try

		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Inserts a new row in table Helper_NoBangkuBus without triggering any select statement
	''' </summary>
	Public Function InsertNoSelect(ByVal pNoUrut as Object, ByVal pKodeTipeBus as Object, ByVal pNoBangku as Object) As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' This script has no SELECT, so the reader returns no rows.
			sqlComm.CommandText = FHelper_NoBangkuBusI_NS
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusI_NS
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlComm.Parameters.Add("@pNoUrut", SqlDbType.Int)
				sqlComm.Parameters(0).Value = IIf( pNoUrut Is Nothing , System.DBNull.Value, pNoUrut )
				sqlComm.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				sqlComm.Parameters(1).Value = IIf( pKodeTipeBus Is Nothing , System.DBNull.Value, pKodeTipeBus )
				sqlComm.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				sqlComm.Parameters(2).Value = IIf( pNoBangku Is Nothing , System.DBNull.Value, pNoBangku )
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add("@pNoUrut", SqlDbType.Int)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf( pNoUrut Is Nothing , System.DBNull.Value, pNoUrut )
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = IIf( pKodeTipeBus Is Nothing , System.DBNull.Value, pKodeTipeBus )
				SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf( pNoBangku Is Nothing , System.DBNull.Value, pNoBangku )

				'with transaction, execute here
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' Because the reader is empty, this clears Rows and leaves IsHasResult False even when
			' the insert succeeded; only Result tells success apart.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' SUCCESS here means only that the statement ran without an exception.
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try

		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Deletes an existing row in table Helper_NoBangkuBus by it's primary key
	''' </summary>
	Public Function DeleteByKey() As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			sqlComm.CommandText = FHelper_NoBangkuBusD
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusD
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' Rows holds whatever the script's SELECT part returns before its DELETE part runs.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Deletes rows in table Helper_NoBangkuBus by filtering using a WHERE CLAUSE
	''' </summary>
	''' <param name="Filter">WHERE CLAUSE filter, do not incluse the WHERE keyword</param>
	Public Function DeleteFilter(Byval Filter As String) As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' Filter fills both {0} slots of the script. For example, "[KodeTipeBus] = 'A'" makes
			' it select and then delete exactly the rows matching that condition.
			sqlComm.CommandText = String.Format(FHelper_NoBangkuBusDF, filter)
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_NoBangkuBusDF, filter)
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' The SELECT runs before the DELETE in the same batch, so Rows holds a snapshot of the
			' rows about to be deleted.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Truncates all row in table Helper_NoBangkuBus
	''' </summary>
	Public Function Truncate() As ExecutionResult 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' TRUNCATE removes every row and returns no result set.
			sqlComm.CommandText = FHelper_NoBangkuBusT
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusT
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' With no result set, Rows is cleared and IsHasResult is False.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' Reported as SUCCESS whenever the statement runs, even on an already empty table.
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Initiate an update operation in table Helper_NoBangkuBus. Property UpdateRow must be set prior calling this method
	''' </summary>
	Public Function BeginUpdate() As ExecutionResult 'Apabila tabel tidak mempunyai primary key maka update, delete dan getdatabykey dilarang 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' Uses the same key query as GetDataByKey, but the rows read go into UpdateRow instead
			' of Rows.
			sqlComm.CommandText = FHelper_NoBangkuBusSK
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusSK
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' Rows is emptied and not refilled, so after BeginUpdate RowCount is 0 and the Row
			' property throws.
			Rows.Clear()
			' Each row read overwrites the same UpdateRow fields, so if several rows come back the
			' last one read wins.
			While sqlDr.Read()
				methodResult.IsHasResult = True
				' A NULL NoUrut is read as 0, matching how AssignResult handles it.
				If sqlDr.IsDBNull(0) Then
					UpdateRow.NoUrut = 0
				Else
					UpdateRow.NoUrut = CInt(sqlDr(0))
				End If
				' KodeTipeBus is read without a null check, unlike the other two columns; CStr on
				' a DBNull value throws and makes the result FAILED.
				UpdateRow.KodeTipeBus = CStr(sqlDr(1))
				' A NULL NoBangku becomes Nothing, which Update later maps back to DBNull.
				UpdateRow.NoBangku = CStr(IIf(sqlDr.IsDBNull(2), Nothing, sqlDr(2)))
			End While
			sqlDr.Close()
			sqlDr = Nothing
			' With no rows, UpdateRow keeps its previous values and the result is EMPTY.
			methodResult.Result = If(methodResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Update row in table Helper_NoBangkuBus.
	''' </summary>
	''' <remarks>Update row values can be set from UpdateRow property row: Helper_NoBangkuBus</remarks>
	Public Function Update() As ExecutionResult 'Apabila tabel tidak mempunyai primary key maka update, delete dan getdatabykey dilarang 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' The SET and WHERE clauses use the same @pKodeTipeBus and @pNoUrut values, so only a
			' row whose key already equals UpdateRow's key is touched, and in effect only NoBangku
			' changes.
			sqlComm.CommandText = FHelper_NoBangkuBusU
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusU
		End If
		Try
			' Without a transaction, GetDataByKey runs first on its own separate connection; it
			' replaces Rows and LastExecutionResult, and its result is not checked before the
			' update proceeds.
			If SqlTransObj Is Nothing Then
				'without transaction, we will need to get the original row first
				GetDataByKey()
				sqlComm.Parameters.Add("@pNoUrut", SqlDbType.Int)
				sqlComm.Parameters(0).Value = IIf( CObj(UpdateRow.NoUrut) Is Nothing , System.DBNull.Value, UpdateRow.NoUrut )
				sqlComm.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				' KodeTipeBus is assigned as it is, with no Nothing-to-DBNull mapping like the
				' other two parameters.
				sqlComm.Parameters(1).Value = UpdateRow.KodeTipeBus 
				sqlComm.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				sqlComm.Parameters(2).Value = IIf( UpdateRow.NoBangku Is Nothing , System.DBNull.Value, UpdateRow.NoBangku )
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add("@pNoUrut", SqlDbType.Int)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf( CObj(UpdateRow.NoUrut) Is Nothing , System.DBNull.Value, UpdateRow.NoUrut )
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeTipeBus 
				SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf( UpdateRow.NoBangku Is Nothing , System.DBNull.Value, UpdateRow.NoBangku )
				
				'with transaction, execute here
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' The script's trailing SELECT re-reads the row by key, so on success Rows holds the
			' row as stored after the update.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			' SUCCESS does not mean a row matched; if none did, the SELECT returns nothing and
			' IsHasResult is False.
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Update row data in table Helper_NoBangkuBus without triggering any resulting select statement
	''' </summary>
	''' <remarks>Update row values can be set from UpdateRow property row: Helper_NoBangkuBus</remarks>
	Public Function UpdateNoSelect() As ExecutionResult 'Apabila tabel tidak mempunyai primary key maka update, delete dan getdatabykey dilarang 
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' This is the same update as Update but without the trailing SELECT.
			sqlComm.CommandText = FHelper_NoBangkuBusU_NS
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FHelper_NoBangkuBusU_NS
		End If
		Try
			If SqlTransObj Is Nothing Then
				' This pre-read on a separate connection fills Rows through GetDataByKey, but
				' AssignResult below clears Rows again because this script returns no result set.
				GetDataByKey()
				sqlComm.Parameters.Add("@pNoUrut", SqlDbType.Int)
				sqlComm.Parameters(0).Value = IIf( CObj(UpdateRow.NoUrut) Is Nothing , System.DBNull.Value, UpdateRow.NoUrut )
				sqlComm.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				sqlComm.Parameters(1).Value = UpdateRow.KodeTipeBus 
				sqlComm.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				sqlComm.Parameters(2).Value = IIf( UpdateRow.NoBangku Is Nothing , System.DBNull.Value, UpdateRow.NoBangku )
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add("@pNoUrut", SqlDbType.Int)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf( CObj(UpdateRow.NoUrut) Is Nothing , System.DBNull.Value, UpdateRow.NoUrut )
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeTipeBus 
				SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf( UpdateRow.NoBangku Is Nothing , System.DBNull.Value, UpdateRow.NoBangku )
				
				'with transaction, execute here
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' Always leaves Rows empty and IsHasResult False; only Result shows whether the
			' statement ran.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Updates multiple rows in table Helper_NoBangkuBus filtered using WHERE CLAUSE
	''' </summary>
	''' <param name="Filter">WHERE CLAUSE filter, do not incluse the WHERE keyword</param>
	''' <param name="SetValues">The name-value pairs of fields-values that will replace the current field value.
	''' For Example: SetValues = "[Amount] = 5"
	''' SetValues = "[Name] = 'xyz', [City] = 'Jakarta'"
	''' </param>
	Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
		Dim methodResult As New ExecutionResult()
		Dim sqlComm As SqlClient.SqlCommand = Nothing
		Dim sqlDr As SqlClient.SqlDataReader = Nothing
		If SqlTransObj Is Nothing Then
			sqlComm = New SqlClient.SqlCommand
			sqlComm.Connection = New SqlClient.SqlConnection(ConnectionString)
			sqlComm.CommandType = CommandType.Text
			sqlComm.CommandTimeout = CommandTimeout
			' Filter fills {0} and SetValues fills {1}. For example, ("[NoUrut] = 3", "[NoBangku]
			' = '2B'") produces "SELECT ... WHERE [NoUrut] = 3; UPDATE ... SET [NoBangku] = '2B'
			' WHERE [NoUrut] = 3;".
			sqlComm.CommandText = String.Format(FHelper_NoBangkuBusUF, filter, setvalues)
			sqlComm.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
			SqlTransObj.SqlCmd.CommandText =  String.Format(FHelper_NoBangkuBusUF, filter, setvalues)
		End If
		Try
			If SqlTransObj Is Nothing Then
				sqlDr = sqlComm.ExecuteReader(CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				sqlDr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			' The SELECT runs before the UPDATE, so Rows holds the matched rows with their values
			' from before the change.
			methodResult.IsHasResult = AssignResult(sqlDr)
			sqlDr.Close()
			sqlDr = Nothing
			methodResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try
		If sqlDr IsNot Nothing Then sqlDr.Close()
		If SqlTransObj Is Nothing Then
			sqlComm.Connection.Close()
			sqlComm.Dispose()
		End If
		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Performs an SQL Bulk insert to table Helper_NoBangkuBus.
	''' </summary>
	''' <remarks>Insert row values must be set from InsertRow property
	''' </remarks>
	Public Function BulkInsert() As ExecutionResult 
		' This method does not use a reader; it sends the whole of InsertRow in a single
		' SqlBulkCopy operation.
		Dim methodResult As New ExecutionResult()

		Try
			' These columns are untyped, so they default to String; SqlBulkCopy converts the
			' values to the destination column types on write.
			Dim dt As New DataTable("Helper_NoBangkuBus")
			dt.Columns.Add("NoUrut")
			dt.Columns.Add("KodeTipeBus")
			dt.Columns.Add("NoBangku")
			' Each RowArray must supply values in NoUrut, KodeTipeBus, NoBangku order. An empty
			' InsertRow writes nothing and still reports SUCCESS.
			For Each r As Helper_NoBangkuBusRow In InsertRow
				dt.Rows.Add(r.RowArray)
			Next

			' InsertRow is not cleared afterwards, so calling BulkInsert again sends the same rows
			' again.
			If SqlTransObj Is Nothing Then
				' The Using blocks close the connection and the bulk copy even when WriteToServer
				' throws.
				Using oConn As New SqlClient.SqlConnection(ConnectionString)
					oConn.Open()
					Using bulkCopy As New SqlClient.SqlBulkCopy(oConn)
						' No column mappings are set, so SqlBulkCopy matches columns by position;
						' the DataTable column order must follow the destination table's column
						' order.
						bulkCopy.DestinationTableName = "Helper_NoBangkuBus"
						bulkCopy.WriteToServer(dt)
					End Using
					' The local table is disposed only on the success path.
					dt.Dispose()
					methodResult.Result = RESULTTYPE.SUCCESS
				End Using
			Else
				'with transaction
				Using bulkCopy As New SqlClient.SqlBulkCopy(SqlTransObj.SqlCon, SqlClient.SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
					' Passing the SqlTrans connection and transaction makes the copied rows commit
					' or roll back together with the caller's other work.
					bulkCopy.DestinationTableName = "Helper_NoBangkuBus"
					bulkCopy.WriteToServer(dt)
				End Using
				dt.Dispose()
				methodResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			methodResult.MessageException = ex.Message
			methodResult.Result = RESULTTYPE.FAILED
		End Try

		LastExecutionResult = methodResult
		Return methodResult
	End Function

	''' <summary>
	''' Check if the primary key(s) value of the current row property values already exist in table Helper_NoBangkuBus
	''' </summary>
	''' <returns>True if the primary key(s) value are already exist</returns>
	Public Function IsKeyAvailable() As Boolean
		' GetDataByKey already turns execution errors into a FAILED result, so this Catch sees
		' only errors thrown outside its Try, such as a failed Connection.Open.
		Try
			' This is True only when at least one row came back. As a side effect, it replaces
			' Rows and LastExecutionResult.
			If (GetDataByKey().IsHasResult = True) Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			' A connection failure is reported as "key not present" instead of being raised.
			Return False
		End Try
	End Function

	''' <summary>
	''' This is the shared loader behind all reader-based methods: it turns each result row into a
	''' Helper_NoBangkuBusRow, reading columns by position 0, 1 and 2, so every script's SELECT must
	''' list NoUrut, KodeTipeBus and NoBangku in that order.
	''' </summary>
	Public Function AssignResult(ByVal Dr As SqlClient.SqlDataReader) As Boolean
		' Clearing happens before reading, so a script with no result set, such as TRUNCATE or a
		' plain INSERT, leaves Rows empty.
		Rows.Clear()
		While Dr.Read()
			Dim r As Helper_NoBangkuBusRow = New Helper_NoBangkuBusRow()
			' A NULL NoUrut becomes 0, so a stored 0 and a NULL look the same once loaded.
			If Dr.IsDBNull(0) Then
				r.NoUrut = 0
			Else
				r.NoUrut = CInt(Dr(0))
			End If
			' There is no DBNull check here; a NULL KodeTipeBus makes CStr throw, and the calling
			' method records FAILED.
			r.KodeTipeBus = CStr(Dr(1))
			' IIf evaluates both branches, which is harmless here because Dr(2) on a NULL column
			' just returns DBNull.Value.
			r.NoBangku = CStr(IIf(Dr.IsDBNull(2), Nothing, Dr(2)))
			Rows.Add(r)
		End While
		' Only the first result set of the reader is read; in multi-statement scripts that means
		' the first SELECT.
		If (Rows.Count > 0) Then Return True Else Return False
	End Function

	'To store all script to avoid repetitive server hit every time the scripts run
	Private FHelper_NoBangkuBusSA As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus];"
	''' <summary>
	''' {0} is filled by String.Format with the caller's filter text, placed directly after WHERE.
	''' </summary>
	Private FHelper_NoBangkuBusSAF As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE {0};"
	''' <summary>
	''' {1} takes the TOP count and {0} the filter, matching the argument order in
	''' GetDataFilterTopN.
	''' </summary>
	Private FHelper_NoBangkuBusSAFTOPN As String = "SELECT TOP {1} [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE {0};"
	Private FHelper_NoBangkuBusSK As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE ;"
	''' <summary>
	''' The parameter names must match the names added in Insert; the trailing SELECT finds the new
	''' row by the KodeTipeBus and NoUrut just written.
	''' </summary>
	Private FHelper_NoBangkuBusI As String = "INSERT INTO [Helper_NoBangkuBus] ([NoUrut], [KodeTipeBus], [NoBangku]) VALUES (@pNoUrut, @pKodeTipeBus, @pNoBangku); SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus AND [NoUrut] = @pNoUrut;"
	''' <summary>
	''' This is the same INSERT as above without the read-back, which is why InsertNoSelect always
	''' ends with Rows empty.
	''' </summary>
	Private FHelper_NoBangkuBusI_NS As String = "INSERT INTO [Helper_NoBangkuBus] ([NoUrut], [KodeTipeBus], [NoBangku]) VALUES (@pNoUrut, @pKodeTipeBus, @pNoBangku);"
	Private FHelper_NoBangkuBusD As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE ; DELETE FROM [Helper_NoBangkuBus] WHERE ;"
	''' <summary>
	''' {0} appears twice, so one Filter argument drives both the preview SELECT and the DELETE.
	''' </summary>
	Private FHelper_NoBangkuBusDF As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE {0}; DELETE FROM [Helper_NoBangkuBus] WHERE {0};"
	''' <summary>
	''' TRUNCATE cannot take a WHERE clause, so Truncate has no filter variant.
	''' </summary>
	Private FHelper_NoBangkuBusT As String = "TRUNCATE TABLE [Helper_NoBangkuBus];"
	''' <summary>
	''' The SET values double as the WHERE key, so this statement can change NoBangku but cannot
	''' move a row to a different KodeTipeBus or NoUrut.
	''' </summary>
	Private FHelper_NoBangkuBusU As String = "UPDATE [Helper_NoBangkuBus] SET [NoUrut] = @pNoUrut, [KodeTipeBus] = @pKodeTipeBus, [NoBangku] = @pNoBangku WHERE [KodeTipeBus] = @pKodeTipeBus AND [NoUrut] = @pNoUrut; SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus AND [NoUrut] = @pNoUrut;"
	Private FHelper_NoBangkuBusU_NS As String = "UPDATE [Helper_NoBangkuBus] SET [NoUrut] = @pNoUrut, [KodeTipeBus] = @pKodeTipeBus, [NoBangku] = @pNoBangku WHERE [KodeTipeBus] = @pKodeTipeBus AND [NoUrut] = @pNoUrut;"
	''' <summary>
	''' {1} is inserted raw after SET and {0} is used for both the SELECT and the UPDATE, so Rows
	''' reflects the values from before the update.
	''' </summary>
	Private FHelper_NoBangkuBusUF As String = "SELECT [NoUrut], [KodeTipeBus], [NoBangku] FROM [Helper_NoBangkuBus] WHERE {0}; UPDATE [Helper_NoBangkuBus] SET {1} WHERE {0};"

End Class
