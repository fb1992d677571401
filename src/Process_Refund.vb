Imports System.Data.SqlClient

''' <summary>
''' Data-access wrapper for the Process_Refund table that runs in one of two modes chosen by the
''' constructor: standalone, where each call opens and closes its own connection, or shared, where
''' every call reuses the command of a SqlTrans object. Read and write methods alike load whatever
''' rows the statement returns into Rows through AssignResult. Each method stores its outcome in
''' LastExecutionResult before returning it, so a caller can check the outcome of the latest call
''' without keeping the return value.
''' </summary>
Public Class Process_Refund
	''' <summary>
	''' Read only in standalone mode, where every call builds a new SqlConnection from it; in shared
	''' mode it stays unused.
	''' </summary>
	Public ConnectionString As String = ""
	''' <summary>
	''' Passed to ExecuteReader only in standalone mode; with CloseConnection, closing the reader
	''' also closes its connection, so the explicit Close in each method's cleanup finds it already
	''' closed and does no harm.
	''' </summary>
	Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
	''' <summary>
	''' Overwritten at the end of every database method, including the early GetDataByKey call
	''' inside Update, so it always reflects the most recent call made through this instance.
	''' </summary>
	Public LastExecutionResult As New ExecutionResult
	''' <summary>
	''' Result buffer shared by every read and write; AssignResult clears it before filling it, so
	''' it never mixes rows from two calls.
	''' </summary>
	Public Rows As New List(Of Process_RefundRow)
	''' <summary>
	''' Working copy of one record: BeginUpdate loads it, the caller edits its fields, and Update or
	''' UpdateNoSelect writes every field back to the row found by the key that BeginUpdate saved.
	''' </summary>
	Public UpdateRow As New Process_RefundRow
	''' <summary>
	''' Staging list for BulkInsert, appended to by AddToInsertRow; no shown method clears it, so
	''' rows stay queued after a bulk insert.
	''' </summary>
	Public InsertRow As New List(Of Process_RefundRow)
	''' <summary>
	''' Parameters queued through AddParam; only GetDataByQuery and GetDataByParam read this list,
	''' and they replace it with an empty list after a successful read.
	''' </summary>
	Public SqlCmdParamList As New List(Of SqlCmdParam)
	''' <summary>
	''' Pairs of column name and display name that PrepareNewColName builds for
	''' Process_RefundDataTable.
	''' </summary>
	Private SubColNameList As New List(Of SubsColName)
	''' <summary>
	''' Set only by the SqlTrans constructor; when it is not Nothing, every method takes the
	''' shared-command path and leaves the connection open for the transaction's owner.
	''' </summary>
	Private SqlTransObj As SqlTrans
	''' <summary>
	''' Original key saved by BeginUpdate and used in the WHERE clause of Update and UpdateNoSelect;
	''' while it is Nothing, both update methods return at once without touching the database.
	''' </summary>
	Private pkKodeRefund As String = Nothing

	''' <summary>
	''' Unfiltered read used by GetData; the 17 columns come in the fixed order that AssignResult
	''' reads by ordinal 0 to 16, so reordering this list would put values into the wrong fields.
	''' </summary>
	Private FProcess_RefundSA As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund];"
	''' <summary>
	''' Same column list followed by a WHERE slot {0} that String.Format fills with a raw condition.
	''' </summary>
	Private FProcess_RefundSAP As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE {0};"
	''' <summary>
	''' Template used by GetDataFilter and GetDataByParam; the filter is inserted as raw SQL text,
	''' so it must be a complete boolean condition, and an empty filter leaves "WHERE ;", which the
	''' server rejects and the method then reports as FAILED.
	''' </summary>
	Private FProcess_RefundSAF As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE {0};"
	''' <summary>
	''' {1} takes the row count and {0} the filter; for example, filter "[KodeAgen] = 'A1'" with 5
	''' rows becomes "SELECT TOP 5 ... WHERE [KodeAgen] = 'A1';". Without an ORDER BY, the server
	''' chooses which matching rows come back.
	''' </summary>
	Private FProcess_RefundSAFTOPN As String = "SELECT TOP {1} [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE {0};"
	Private FProcess_RefundSK As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE [KodeRefund] = @pKodeRefund;"
	''' <summary>
	''' The INSERT has no result set, so the reader's first result set is the trailing SELECT, which
	''' reads the new row back by the same key; that is how Insert fills Rows with the stored
	''' record.
	''' </summary>
	Private FProcess_RefundI As String = "INSERT INTO [Process_Refund] ([KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO]) VALUES (@pKodeRefund, @pKodePerjalanan, @pNomorBangku, @pNamaPenumpang, @pNoHP, @pHarga, @pKodePickup, @pKodeDestinasi, @pKodeAgen, @pRefundValue, @pConfirmed, @pConfirmedBy, @pConfirmedOn, @pCB, @pCO, @pMB, @pMO); SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE [KodeRefund] = @pKodeRefund;"
	''' <summary>
	''' Same INSERT without the read-back; with no result set, AssignResult finds no rows and leaves
	''' Rows empty.
	''' </summary>
	Private FProcess_RefundI_NS As String = "INSERT INTO [Process_Refund] ([KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO]) VALUES (@pKodeRefund, @pKodePerjalanan, @pNomorBangku, @pNamaPenumpang, @pNoHP, @pHarga, @pKodePickup, @pKodeDestinasi, @pKodeAgen, @pRefundValue, @pConfirmed, @pConfirmedBy, @pConfirmedOn, @pCB, @pCO, @pMB, @pMO);"
	''' <summary>
	''' The SELECT runs before the DELETE in the same batch, so the reader sees the rows as they
	''' were, and Rows ends up holding the records that the DELETE then removes.
	''' </summary>
	Private FProcess_RefundD As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE [KodeRefund] = @pKodeRefund; DELETE FROM [Process_Refund] WHERE [KodeRefund] = @pKodeRefund;"
	''' <summary>
	''' {0} appears twice, so one filter string drives both the SELECT of the doomed rows and the
	''' DELETE itself.
	''' </summary>
	Private FProcess_RefundDF As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE {0}; DELETE FROM [Process_Refund] WHERE {0};"
	''' <summary>
	''' Removes every row; the statement returns no result set, so Rows ends up empty.
	''' </summary>
	Private FProcess_RefundT As String = "TRUNCATE TABLE [Process_Refund];"
	Private FProcess_RefundU As String = "UPDATE [Process_Refund] SET [KodeRefund] = @ppkKodeRefund, [KodePerjalanan] = @pKodePerjalanan, [NomorBangku] = @pNomorBangku, [NamaPenumpang] = @pNamaPenumpang, [NoHP] = @pNoHP, [Harga] = @pHarga, [KodePickup] = @pKodePickup, [KodeDestinasi] = @pKodeDestinasi, [KodeAgen] = @pKodeAgen, [RefundValue] = @pRefundValue, [Confirmed] = @pConfirmed, [ConfirmedBy] = @pConfirmedBy, [ConfirmedOn] = @pConfirmedOn, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodeRefund] = @pkKodeRefund; SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE [KodeRefund] = @ppkKodeRefund;"
	''' <summary>
	''' Same UPDATE without the read-back, so Rows ends up empty after UpdateNoSelect.
	''' </summary>
	Private FProcess_RefundU_NS As String = "UPDATE [Process_Refund] SET [KodeRefund] = @ppkKodeRefund, [KodePerjalanan] = @pKodePerjalanan, [NomorBangku] = @pNomorBangku, [NamaPenumpang] = @pNamaPenumpang, [NoHP] = @pNoHP, [Harga] = @pHarga, [KodePickup] = @pKodePickup, [KodeDestinasi] = @pKodeDestinasi, [KodeAgen] = @pKodeAgen, [RefundValue] = @pRefundValue, [Confirmed] = @pConfirmed, [ConfirmedBy] = @pConfirmedBy, [ConfirmedOn] = @pConfirmedOn, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodeRefund] = @pkKodeRefund;"
	''' <summary>
	''' {0} is the filter used twice and {1} a raw SET clause; the SELECT runs first, so Rows holds
	''' the pre-update values. For example, filter "[KodeAgen] = 'A1'" and SetValues "[Confirmed] =
	''' 'Y'" yield "... WHERE [KodeAgen] = 'A1'; UPDATE [Process_Refund] SET [Confirmed] = 'Y' WHERE
	''' [KodeAgen] = 'A1';".
	''' </summary>
	Private FProcess_RefundUF As String = "SELECT [KodeRefund], [KodePerjalanan], [NomorBangku], [NamaPenumpang], [NoHP], [Harga], [KodePickup], [KodeDestinasi], [KodeAgen], [RefundValue], [Confirmed], [ConfirmedBy], [ConfirmedOn], [CB], [CO], [MB], [MO] FROM [Process_Refund] WHERE {0}; UPDATE [Process_Refund] SET {1} WHERE {0};"

	''' <summary>
	''' Returns the first buffered row; when the last call returned nothing, the List indexer throws
	''' ArgumentOutOfRangeException, so check RowCount or the result first.
	''' </summary>
	Public ReadOnly Property Row() As Process_RefundRow
		Get
			Return Rows(0)
		End Get
	End Property

	Public ReadOnly Property RowCount As Integer
		Get
			Return Rows.Count
		End Get
	End Property

	''' <summary>
	''' Builds a new typed DataTable from Rows on every get, so edits to the returned table never
	''' flow back into Rows or the database.
	''' </summary>
	Public ReadOnly Property Process_RefundDataTable As DataTable
		Get
			Dim dt As New DataTable("Process_Refund")
			dt.Columns.Add("KodeRefund", GetType(String))
			dt.Columns.Add("KodePerjalanan", GetType(String))
			dt.Columns.Add("NomorBangku", GetType(String))
			dt.Columns.Add("NamaPenumpang", GetType(String))
			dt.Columns.Add("NoHP", GetType(String))
			dt.Columns.Add("Harga", GetType(Decimal))
			dt.Columns.Add("KodePickup", GetType(String))
			dt.Columns.Add("KodeDestinasi", GetType(String))
			dt.Columns.Add("KodeAgen", GetType(String))
			dt.Columns.Add("RefundValue", GetType(Decimal))
			dt.Columns.Add("Confirmed", GetType(String))
			dt.Columns.Add("ConfirmedBy", GetType(String))
			dt.Columns.Add("ConfirmedOn", GetType(Date))
			dt.Columns.Add("CB", GetType(String))
			dt.Columns.Add("CO", GetType(Date))
			dt.Columns.Add("MB", GetType(String))
			dt.Columns.Add("MO", GetType(Date))
			For Each Dr As Process_RefundRow In Rows
				' The array order must match the column order added above, because
				' DataRowCollection.Add assigns the values by position.
				Dim NewRow() As Object = {Dr.KodeRefund, Dr.KodePerjalanan, Dr.NomorBangku, Dr.NamaPenumpang, Dr.NoHP, Dr.Harga, Dr.KodePickup, Dr.KodeDestinasi, Dr.KodeAgen, Dr.RefundValue, Dr.Confirmed, Dr.ConfirmedBy, Dr.ConfirmedOn, Dr.CB, Dr.CO, Dr.MB, Dr.MO}
				dt.Rows.Add(NewRow)
			Next
			' Rebuilds the rename list right before it is used, so the mapping is ready even if
			' PrepareNewColName was never called directly.
			PrepareNewColName()
			' The table the caller receives is whatever Common.ReplaceColumnName returns for this
			' table and the 17 name pairs.
			Return Common.ReplaceColumnName(dt, SubColNameList)
		End Get
	End Property

	Public Sub AddParam(ByVal Name As String, ByVal DbType As SqlDbType, ByVal Value As Object)
		SqlCmdParamList.Add(New SqlCmdParam(Name, DbType, Value))
	End Sub

	''' <summary>
	''' Clearing first means repeated calls leave exactly 17 pairs rather than appending duplicates.
	''' </summary>
	Public Sub PrepareNewColName()
		'Prepare new column name for DataTable
		SubColNameList.Clear()
		SubColNameList.Add(New SubsColName("KodeRefund", "Kode Refund"))
		SubColNameList.Add(New SubsColName("KodePerjalanan", "Kode Perjalanan"))
		SubColNameList.Add(New SubsColName("NomorBangku", "Nomor Bangku"))
		SubColNameList.Add(New SubsColName("NamaPenumpang", "Nama Penumpang"))
		SubColNameList.Add(New SubsColName("NoHP", "No H P"))
		SubColNameList.Add(New SubsColName("Harga", "Harga"))
		SubColNameList.Add(New SubsColName("KodePickup", "Kode Pickup"))
		SubColNameList.Add(New SubsColName("KodeDestinasi", "Kode Destinasi"))
		SubColNameList.Add(New SubsColName("KodeAgen", "Kode Agen"))
		SubColNameList.Add(New SubsColName("RefundValue", "Refund Value"))
		SubColNameList.Add(New SubsColName("Confirmed", "Confirmed"))
		SubColNameList.Add(New SubsColName("ConfirmedBy", "Confirmed By"))
		SubColNameList.Add(New SubsColName("ConfirmedOn", "Confirmed On"))
		SubColNameList.Add(New SubsColName("CB", "C B"))
		SubColNameList.Add(New SubsColName("CO", "C O"))
		SubColNameList.Add(New SubsColName("MB", "M B"))
		SubColNameList.Add(New SubsColName("MO", "M O"))
	End Sub

	''' <summary>
	''' Standalone mode: SqlTransObj stays Nothing, so every call opens and closes its own
	''' connection.
	''' </summary>
	Public Sub New(ByVal pConnectionString As String)
		ConnectionString = pConnectionString
	End Sub

	''' <summary>
	''' Shared mode: only the reference is stored, and no shown code commits, rolls back or closes
	''' the transaction's connection, so that stays with the caller.
	''' </summary>
	Public Sub New(ByRef pSqlTransaction As SqlTrans)
		SqlTransObj = pSqlTransaction
	End Sub

	''' <summary>
	''' Reads the whole table into Rows and reports EMPTY or SUCCESS according to the row count.
	''' </summary>
	Public Function GetData() As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		' Standalone path: a new command and connection are built on every call, so calls share no
		' command state.
		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundSA

			' Open runs before the Try block, so a failure to connect is not turned into a FAILED
			' result but reaches the caller as an exception.
			cmd.Connection.Open()
		Else
			' Shared path: the one command of the SqlTrans object is reconfigured, replacing the
			' text and timeout left by the previous call.
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundSA
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				' With no CommandBehavior given, closing this reader leaves the transaction's
				' connection open.
				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' AssignResult replaces the contents of Rows and returns True when at least one row
			' was read.
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
			' A query that runs but matches nothing gives EMPTY rather than FAILED, so callers can
			' tell "no data" from "error".
			If Rows.Count = 0 Then
				Result.Result = RESULTTYPE.EMPTY
			Else
				Result.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			' On failure, Rows may still hold the rows that AssignResult read before the
			' exception, because it clears the list before it starts reading.
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		' Dr is still set here only when an exception struck after the reader opened, since the
		' success path sets it to Nothing.
		If Dr IsNot Nothing Then Dr.Close()
		' Only the standalone path closes and disposes; the shared command and its connection must
		' survive for later calls in the same transaction.
		If SqlTransObj Is Nothing Then
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	''' <summary>
	''' Runs caller-supplied SQL with the queued parameters; the result must return the 17 columns
	''' in table order, because AssignResult reads them by ordinal.
	''' </summary>
	Public Function GetDataByQuery(ByVal Query As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlCommand = Nothing
		Dim Dr As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = Query

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = Query
			'Clean Parameters
			SqlTransObj.SqlCmd.Parameters.Clear()
			' Pointing cmd at the shared command lets the parameter loop below work the same way
			' in both modes.
			cmd = SqlTransObj.SqlCmd
		End If

		Try
			' Each queued parameter is added and then given its value through the last index,
			' which is the parameter just added.
			For Each CmdParam As SqlCmdParam In SqlCmdParamList
				cmd.Parameters.Add(CmdParam.Name, CmdParam.DbType)
				cmd.Parameters(cmd.Parameters.Count - 1).Value = CmdParam.Value
			Next
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
			' The queue is reset only after a successful read; if the query throws, the parameters
			' stay queued and will be added again on the next call.
			SqlCmdParamList = New List(Of SqlCmdParam)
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	''' <summary>
	''' Loads the row or rows whose KodeRefund equals the given value; Update and IsKeyAvailable
	''' also call it, and each call replaces Rows.
	''' </summary>
	Public Function GetDataByKey(ByVal pKodeRefund As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundSK

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundSK
		End If

		Try
			If SqlTransObj Is Nothing Then
				' Index 0 is safe because the command is new and this is its only parameter.
				cmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = pKodeRefund
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				' The shared command was cleared just above, so this parameter is again at index
				' 0.
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRefund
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	Public Function GetDataByParam(ByVal Filter As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = String.Format(FProcess_RefundSAF, Filter)

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_RefundSAF, Filter)
			'Clean Parameters
			SqlTransObj.SqlCmd.Parameters.Clear()
			' In shared mode, parameters are cleared and the command is aliased before the loop,
			' so only this call's queued parameters are sent.
			cmd = SqlTransObj.SqlCmd
		End If

		Try
			'Manually Add Parameter
			For Each CmdParam As SqlCmdParam In SqlCmdParamList
				cmd.Parameters.Add(CmdParam.Name, CmdParam.DbType)
				cmd.Parameters(cmd.Parameters.Count - 1).Value = CmdParam.Value
			Next
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
			SqlCmdParamList = New List(Of SqlCmdParam)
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	''' <summary>
	''' Filtered read with a raw condition and no parameters; the AddParam queue is neither read nor
	''' reset here.
	''' </summary>
	Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = String.Format(FProcess_RefundSAF, Filter)

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_RefundSAF, Filter)
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	''' <summary>
	''' Returns at most NumberOfRows matches; 0 gives TOP 0 and therefore EMPTY, while a negative
	''' count makes the server reject the SQL, which is reported as FAILED.
	''' </summary>
	Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = String.Format(FProcess_RefundSAFTOPN, Filter, NumberOfRows)

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_RefundSAFTOPN, Filter, NumberOfRows)
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result

		Return Result
	End Function

	''' <summary>
	''' Inserts one record; each argument is an Object so that Nothing can mean SQL NULL, and the
	''' row read back afterwards lands in Rows.
	''' </summary>
	Public Function Insert(ByVal pKodeRefund As Object, ByVal pKodePerjalanan As Object, ByVal pNomorBangku As Object, ByVal pNamaPenumpang As Object, ByVal pNoHP As Object, ByVal pHarga As Object, ByVal pKodePickup As Object, ByVal pKodeDestinasi As Object, ByVal pKodeAgen As Object, ByVal pRefundValue As Object, ByVal pConfirmed As Object, ByVal pConfirmedBy As Object, ByVal pConfirmedOn As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundI

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundI
		End If

		Try
			If SqlTransObj Is Nothing Then
				' Parameters are added in the same order as they are indexed from 0 to 16; adding
				' or moving one without renumbering the indexes would assign values to the wrong
				' parameter.
				cmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				' Nothing becomes DBNull.Value, so for example an omitted passenger name is stored
				' as NULL instead of leaving the parameter without a value.
				cmd.Parameters(0).Value = IIf(pKodeRefund Is Nothing, System.DBNull.Value, pKodeRefund)
				cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				cmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, System.DBNull.Value, pKodePerjalanan)
				cmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				cmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, System.DBNull.Value, pNomorBangku)
				cmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				cmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, System.DBNull.Value, pNamaPenumpang)
				cmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				cmd.Parameters(4).Value = IIf(pNoHP Is Nothing, System.DBNull.Value, pNoHP)
				cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				' Decimal parameter: the Object passed in must convert to a number, otherwise
				' ExecuteReader throws and the call returns FAILED.
				cmd.Parameters(5).Value = IIf(pHarga Is Nothing, System.DBNull.Value, pHarga)
				cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				cmd.Parameters(6).Value = IIf(pKodePickup Is Nothing, System.DBNull.Value, pKodePickup)
				cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				cmd.Parameters(7).Value = IIf(pKodeDestinasi Is Nothing, System.DBNull.Value, pKodeDestinasi)
				cmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				cmd.Parameters(8).Value = IIf(pKodeAgen Is Nothing, System.DBNull.Value, pKodeAgen)
				cmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				cmd.Parameters(9).Value = IIf(pRefundValue Is Nothing, System.DBNull.Value, pRefundValue)
				cmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				cmd.Parameters(10).Value = IIf(pConfirmed Is Nothing, System.DBNull.Value, pConfirmed)
				cmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				cmd.Parameters(11).Value = IIf(pConfirmedBy Is Nothing, System.DBNull.Value, pConfirmedBy)
				cmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				' DateTime parameter: a Nothing value is stored as NULL; any other value must
				' convert to a date.
				cmd.Parameters(12).Value = IIf(pConfirmedOn Is Nothing, System.DBNull.Value, pConfirmedOn)
				cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				cmd.Parameters(13).Value = IIf(pCB Is Nothing, System.DBNull.Value, pCB)
				cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				cmd.Parameters(14).Value = IIf(pCO Is Nothing, System.DBNull.Value, pCO)
				cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				cmd.Parameters(15).Value = IIf(pMB Is Nothing, System.DBNull.Value, pMB)
				cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				cmd.Parameters(16).Value = IIf(pMO Is Nothing, System.DBNull.Value, pMO)

				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeRefund Is Nothing, System.DBNull.Value, pKodeRefund)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, System.DBNull.Value, pKodePerjalanan)
				SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, System.DBNull.Value, pNomorBangku)
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, System.DBNull.Value, pNamaPenumpang)
				SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pNoHP Is Nothing, System.DBNull.Value, pNoHP)
				SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pHarga Is Nothing, System.DBNull.Value, pHarga)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pKodePickup Is Nothing, System.DBNull.Value, pKodePickup)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pKodeDestinasi Is Nothing, System.DBNull.Value, pKodeDestinasi)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pKodeAgen Is Nothing, System.DBNull.Value, pKodeAgen)
				SqlTransObj.SqlCmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(9).Value = IIf(pRefundValue Is Nothing, System.DBNull.Value, pRefundValue)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(10).Value = IIf(pConfirmed Is Nothing, System.DBNull.Value, pConfirmed)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(11).Value = IIf(pConfirmedBy Is Nothing, System.DBNull.Value, pConfirmedBy)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(12).Value = IIf(pConfirmedOn Is Nothing, System.DBNull.Value, pConfirmedOn)
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(13).Value = IIf(pCB Is Nothing, System.DBNull.Value, pCB)
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(14).Value = IIf(pCO Is Nothing, System.DBNull.Value, pCO)
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(15).Value = IIf(pMB Is Nothing, System.DBNull.Value, pMB)
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(16).Value = IIf(pMO Is Nothing, System.DBNull.Value, pMO)

				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' AssignResult sees the trailing SELECT, so Rows holds the inserted record and
			' IsHasResult is True on success.
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
			' SUCCESS is set whenever no exception occurred; unlike the read methods, there is no
			' EMPTY outcome here.
			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing Then
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Same insert and parameter mapping as Insert, but nothing is read back: after success, Rows
	''' is empty and IsHasResult is False.
	''' </summary>
	Public Function InsertNoSelect(ByVal pKodeRefund As Object, ByVal pKodePerjalanan As Object, ByVal pNomorBangku As Object, ByVal pNamaPenumpang As Object, ByVal pNoHP As Object, ByVal pHarga As Object, ByVal pKodePickup As Object, ByVal pKodeDestinasi As Object, ByVal pKodeAgen As Object, ByVal pRefundValue As Object, ByVal pConfirmed As Object, ByVal pConfirmedBy As Object, ByVal pConfirmedOn As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundI_NS

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundI_NS
		End If

		Try
			If SqlTransObj Is Nothing Then
				cmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = IIf(pKodeRefund Is Nothing, System.DBNull.Value, pKodeRefund)
				cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				cmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, System.DBNull.Value, pKodePerjalanan)
				cmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				cmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, System.DBNull.Value, pNomorBangku)
				cmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				cmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, System.DBNull.Value, pNamaPenumpang)
				cmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				cmd.Parameters(4).Value = IIf(pNoHP Is Nothing, System.DBNull.Value, pNoHP)
				cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				cmd.Parameters(5).Value = IIf(pHarga Is Nothing, System.DBNull.Value, pHarga)
				cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				cmd.Parameters(6).Value = IIf(pKodePickup Is Nothing, System.DBNull.Value, pKodePickup)
				cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				cmd.Parameters(7).Value = IIf(pKodeDestinasi Is Nothing, System.DBNull.Value, pKodeDestinasi)
				cmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				cmd.Parameters(8).Value = IIf(pKodeAgen Is Nothing, System.DBNull.Value, pKodeAgen)
				cmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				cmd.Parameters(9).Value = IIf(pRefundValue Is Nothing, System.DBNull.Value, pRefundValue)
				cmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				cmd.Parameters(10).Value = IIf(pConfirmed Is Nothing, System.DBNull.Value, pConfirmed)
				cmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				cmd.Parameters(11).Value = IIf(pConfirmedBy Is Nothing, System.DBNull.Value, pConfirmedBy)
				cmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				cmd.Parameters(12).Value = IIf(pConfirmedOn Is Nothing, System.DBNull.Value, pConfirmedOn)
				cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				cmd.Parameters(13).Value = IIf(pCB Is Nothing, System.DBNull.Value, pCB)
				cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				cmd.Parameters(14).Value = IIf(pCO Is Nothing, System.DBNull.Value, pCO)
				cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				cmd.Parameters(15).Value = IIf(pMB Is Nothing, System.DBNull.Value, pMB)
				cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				cmd.Parameters(16).Value = IIf(pMO Is Nothing, System.DBNull.Value, pMO)

				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeRefund Is Nothing, System.DBNull.Value, pKodeRefund)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, System.DBNull.Value, pKodePerjalanan)
				SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, System.DBNull.Value, pNomorBangku)
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, System.DBNull.Value, pNamaPenumpang)
				SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pNoHP Is Nothing, System.DBNull.Value, pNoHP)
				SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pHarga Is Nothing, System.DBNull.Value, pHarga)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pKodePickup Is Nothing, System.DBNull.Value, pKodePickup)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pKodeDestinasi Is Nothing, System.DBNull.Value, pKodeDestinasi)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pKodeAgen Is Nothing, System.DBNull.Value, pKodeAgen)
				SqlTransObj.SqlCmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(9).Value = IIf(pRefundValue Is Nothing, System.DBNull.Value, pRefundValue)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(10).Value = IIf(pConfirmed Is Nothing, System.DBNull.Value, pConfirmed)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(11).Value = IIf(pConfirmedBy Is Nothing, System.DBNull.Value, pConfirmedBy)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(12).Value = IIf(pConfirmedOn Is Nothing, System.DBNull.Value, pConfirmedOn)
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(13).Value = IIf(pCB Is Nothing, System.DBNull.Value, pCB)
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(14).Value = IIf(pCO Is Nothing, System.DBNull.Value, pCO)
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(15).Value = IIf(pMB Is Nothing, System.DBNull.Value, pMB)
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(16).Value = IIf(pMO Is Nothing, System.DBNull.Value, pMO)

				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' AssignResult still runs, mainly to clear Rows, because the statement produces no
			' result set.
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Deletes by exact key and returns the deleted record in Rows; a key with no match still gives
	''' SUCCESS, with IsHasResult False.
	''' </summary>
	Public Function DeleteByKey(ByVal pKodeRefund As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundD

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundD
		End If

		Try
			If SqlTransObj Is Nothing Then
				cmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = pKodeRefund

				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRefund

				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' Rows is filled from the SELECT that runs before the DELETE, which is how the caller
			' gets the removed values back.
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Deletes every row matching a raw condition; Rows receives those rows as they were just
	''' before removal.
	''' </summary>
	Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = String.Format(FProcess_RefundDF, Filter)

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_RefundDF, Filter)
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Empties the table; TRUNCATE returns no rows, so Rows is cleared and IsHasResult is False on
	''' success.
	''' </summary>
	Public Function Truncate() As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundT

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundT
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' First step of the edit cycle: it saves the key and copies the stored record into UpdateRow,
	''' so the caller can change fields and then call Update.
	''' </summary>
	Public Function BeginUpdate(ByVal pKodeRefund As String) As ExecutionResult
		' The key is saved before the query runs, so it stays set even when the lookup fails or
		' finds nothing, and a later Update will still target it.
		pkKodeRefund = pKodeRefund
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundSK

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundSK
		End If

		Try
			If SqlTransObj Is Nothing Then
				cmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = pKodeRefund
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRefund
				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' Rows is emptied and never refilled here, so after BeginUpdate the record is
			' available only through UpdateRow.
			Rows.Clear()
			' Each row read overwrites UpdateRow, so if more than one row matched, the last one
			' read remains.
			While Dr.Read
				Result.IsHasResult = True
				' The first three columns are assigned without a DBNull check, unlike the rest.
				UpdateRow.KodeRefund = Dr(0)
				UpdateRow.KodePerjalanan = Dr(1)
				UpdateRow.NomorBangku = Dr(2)
				UpdateRow.NamaPenumpang = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
				UpdateRow.NoHP = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
				' The value goes through Double before becoming Decimal?; NULL becomes Nothing.
				UpdateRow.Harga = If(Dr.IsDBNull(5), CType(Nothing, Decimal?), CDec(CDbl(Dr(5))))
				UpdateRow.KodePickup = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
				UpdateRow.KodeDestinasi = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
				UpdateRow.KodeAgen = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
				UpdateRow.RefundValue = If(Dr.IsDBNull(9), CType(Nothing, Decimal?), CDec(CDbl(Dr(9))))
				UpdateRow.Confirmed = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
				UpdateRow.ConfirmedBy = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
				UpdateRow.ConfirmedOn = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
				UpdateRow.CB = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
				UpdateRow.CO = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
				UpdateRow.MB = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
				UpdateRow.MO = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
			End While
			Dr.Close()
			Dr = Nothing
			' EMPTY means no row matched; UpdateRow then keeps whatever values it held before this
			' call.
			Result.Result = If(Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing Then
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Writes every field of UpdateRow back to the row found by the key saved in BeginUpdate, then
	''' reads the row back into Rows.
	''' </summary>
	Public Function Update() As ExecutionResult
		' For a String, VB's = Nothing is also True for "", so an empty saved key returns early as
		' well; the fresh result is returned without being stored in LastExecutionResult.
		If pkKodeRefund = Nothing Then
			Return New ExecutionResult
		End If
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundU

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundU
		End If

		Try
			If SqlTransObj Is Nothing Then
				' Standalone only: GetDataByKey runs on its own connection, reloads Rows with the
				' currently stored row and overwrites LastExecutionResult; it does not change
				' UpdateRow.
				GetDataByKey(pkKodeRefund)
				' Eighteen parameters are sent: index 0 is the original key for the WHERE clause
				' and index 1 the new key value.
				cmd.Parameters.Add("@pkKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = pkKodeRefund
				cmd.Parameters.Add("@ppkKodeRefund", SqlDbType.VarChar)
				' Trace: BeginUpdate("R1"), then UpdateRow.KodeRefund = "R2", then Update gives
				' WHERE [KodeRefund] = 'R1', SET [KodeRefund] = 'R2', and the read-back uses 'R2'.
				cmd.Parameters(1).Value = UpdateRow.KodeRefund
				cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				' KodePerjalanan and NomorBangku are passed as they are, without the
				' Nothing-to-DBNull mapping used for the later fields.
				cmd.Parameters(2).Value = UpdateRow.KodePerjalanan
				cmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				cmd.Parameters(3).Value = UpdateRow.NomorBangku
				cmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				cmd.Parameters(4).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, System.DBNull.Value, UpdateRow.NamaPenumpang)
				cmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				cmd.Parameters(5).Value = IIf(UpdateRow.NoHP Is Nothing, System.DBNull.Value, UpdateRow.NoHP)
				cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				' UpdateRow.Harga is a nullable Decimal, so Is Nothing is True when it holds no
				' value and the column is set to NULL.
				cmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, System.DBNull.Value, UpdateRow.Harga)
				cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				cmd.Parameters(7).Value = IIf(UpdateRow.KodePickup Is Nothing, System.DBNull.Value, UpdateRow.KodePickup)
				cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				cmd.Parameters(8).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, System.DBNull.Value, UpdateRow.KodeDestinasi)
				cmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				cmd.Parameters(9).Value = IIf(UpdateRow.KodeAgen Is Nothing, System.DBNull.Value, UpdateRow.KodeAgen)
				cmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				cmd.Parameters(10).Value = IIf(UpdateRow.RefundValue Is Nothing, System.DBNull.Value, UpdateRow.RefundValue)
				cmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				cmd.Parameters(11).Value = IIf(UpdateRow.Confirmed Is Nothing, System.DBNull.Value, UpdateRow.Confirmed)
				cmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				cmd.Parameters(12).Value = IIf(UpdateRow.ConfirmedBy Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedBy)
				cmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				cmd.Parameters(13).Value = IIf(UpdateRow.ConfirmedOn Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedOn)
				cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				cmd.Parameters(14).Value = IIf(UpdateRow.CB Is Nothing, System.DBNull.Value, UpdateRow.CB)
				cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				cmd.Parameters(15).Value = IIf(UpdateRow.CO Is Nothing, System.DBNull.Value, UpdateRow.CO)
				cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				cmd.Parameters(16).Value = IIf(UpdateRow.MB Is Nothing, System.DBNull.Value, UpdateRow.MB)
				cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				cmd.Parameters(17).Value = IIf(UpdateRow.MO Is Nothing, System.DBNull.Value, UpdateRow.MO)

				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pkKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeRefund
				SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeRefund
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodePerjalanan
				SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.NomorBangku
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, System.DBNull.Value, UpdateRow.NamaPenumpang)
				SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.NoHP Is Nothing, System.DBNull.Value, UpdateRow.NoHP)
				SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, System.DBNull.Value, UpdateRow.Harga)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.KodePickup Is Nothing, System.DBNull.Value, UpdateRow.KodePickup)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, System.DBNull.Value, UpdateRow.KodeDestinasi)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.KodeAgen Is Nothing, System.DBNull.Value, UpdateRow.KodeAgen)
				SqlTransObj.SqlCmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.RefundValue Is Nothing, System.DBNull.Value, UpdateRow.RefundValue)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.Confirmed Is Nothing, System.DBNull.Value, UpdateRow.Confirmed)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.ConfirmedBy Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedBy)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.ConfirmedOn Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedOn)
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.CB Is Nothing, System.DBNull.Value, UpdateRow.CB)
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.CO Is Nothing, System.DBNull.Value, UpdateRow.CO)
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.MB Is Nothing, System.DBNull.Value, UpdateRow.MB)
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.MO Is Nothing, System.DBNull.Value, UpdateRow.MO)

				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' The reader's first result set is the read-back SELECT, so Rows ends up holding the
			' row under its new key.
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Same UPDATE and parameter mapping as Update, without the read-back; in standalone mode, the
	''' preceding GetDataByKey fills Rows, but AssignResult then clears it, so Rows ends up empty.
	''' </summary>
	Public Function UpdateNoSelect() As ExecutionResult
		If pkKodeRefund = Nothing Then
			Return New ExecutionResult
		End If
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = FProcess_RefundU_NS

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_RefundU_NS
		End If

		Try
			If SqlTransObj Is Nothing Then
				GetDataByKey(pkKodeRefund)
				cmd.Parameters.Add("@pkKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(0).Value = pkKodeRefund
				cmd.Parameters.Add("@ppkKodeRefund", SqlDbType.VarChar)
				cmd.Parameters(1).Value = UpdateRow.KodeRefund
				cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				cmd.Parameters(2).Value = UpdateRow.KodePerjalanan
				cmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				cmd.Parameters(3).Value = UpdateRow.NomorBangku
				cmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				cmd.Parameters(4).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, System.DBNull.Value, UpdateRow.NamaPenumpang)
				cmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				cmd.Parameters(5).Value = IIf(UpdateRow.NoHP Is Nothing, System.DBNull.Value, UpdateRow.NoHP)
				cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				cmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, System.DBNull.Value, UpdateRow.Harga)
				cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				cmd.Parameters(7).Value = IIf(UpdateRow.KodePickup Is Nothing, System.DBNull.Value, UpdateRow.KodePickup)
				cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				cmd.Parameters(8).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, System.DBNull.Value, UpdateRow.KodeDestinasi)
				cmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				cmd.Parameters(9).Value = IIf(UpdateRow.KodeAgen Is Nothing, System.DBNull.Value, UpdateRow.KodeAgen)
				cmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				cmd.Parameters(10).Value = IIf(UpdateRow.RefundValue Is Nothing, System.DBNull.Value, UpdateRow.RefundValue)
				cmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				cmd.Parameters(11).Value = IIf(UpdateRow.Confirmed Is Nothing, System.DBNull.Value, UpdateRow.Confirmed)
				cmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				cmd.Parameters(12).Value = IIf(UpdateRow.ConfirmedBy Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedBy)
				cmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				cmd.Parameters(13).Value = IIf(UpdateRow.ConfirmedOn Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedOn)
				cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				cmd.Parameters(14).Value = IIf(UpdateRow.CB Is Nothing, System.DBNull.Value, UpdateRow.CB)
				cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				cmd.Parameters(15).Value = IIf(UpdateRow.CO Is Nothing, System.DBNull.Value, UpdateRow.CO)
				cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				cmd.Parameters(16).Value = IIf(UpdateRow.MB Is Nothing, System.DBNull.Value, UpdateRow.MB)
				cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				cmd.Parameters(17).Value = IIf(UpdateRow.MO Is Nothing, System.DBNull.Value, UpdateRow.MO)

				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pkKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeRefund
				SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeRefund", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeRefund
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodePerjalanan
				SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.NomorBangku
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, System.DBNull.Value, UpdateRow.NamaPenumpang)
				SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.NoHP Is Nothing, System.DBNull.Value, UpdateRow.NoHP)
				SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, System.DBNull.Value, UpdateRow.Harga)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.KodePickup Is Nothing, System.DBNull.Value, UpdateRow.KodePickup)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, System.DBNull.Value, UpdateRow.KodeDestinasi)
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.KodeAgen Is Nothing, System.DBNull.Value, UpdateRow.KodeAgen)
				SqlTransObj.SqlCmd.Parameters.Add("@pRefundValue", SqlDbType.Decimal)
				SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.RefundValue Is Nothing, System.DBNull.Value, UpdateRow.RefundValue)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmed", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.Confirmed Is Nothing, System.DBNull.Value, UpdateRow.Confirmed)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedBy", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.ConfirmedBy Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedBy)
				SqlTransObj.SqlCmd.Parameters.Add("@pConfirmedOn", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.ConfirmedOn Is Nothing, System.DBNull.Value, UpdateRow.ConfirmedOn)
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.CB Is Nothing, System.DBNull.Value, UpdateRow.CB)
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.CO Is Nothing, System.DBNull.Value, UpdateRow.CO)
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.MB Is Nothing, System.DBNull.Value, UpdateRow.MB)
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.MO Is Nothing, System.DBNull.Value, UpdateRow.MO)

				Dr = SqlTransObj.SqlCmd.ExecuteReader
			End If

			' There is no result set to read, so this call only empties Rows and sets IsHasResult
			' to False.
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Applies a raw SET clause to every row matching a raw filter; Rows gets those rows' values
	''' from before the update, because the SELECT runs first.
	''' </summary>
	Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
		Dim Result As New ExecutionResult
		Dim cmd As SqlClient.SqlCommand = Nothing
		Dim Dr As SqlClient.SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			cmd = New SqlCommand
			cmd.Connection = New SqlConnection(ConnectionString)
			cmd.CommandType = CommandType.Text
			cmd.CommandTimeout = Common.CommandTimeout
			cmd.CommandText = String.Format(FProcess_RefundUF, Filter, SetValues)

			cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_RefundUF, Filter, SetValues)
		End If

		Try
			If SqlTransObj Is Nothing Then
				Dr = cmd.ExecuteReader(CommandBehaviour)
			Else
				'Clean Parameters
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
			cmd.Connection.Close()
			cmd.Dispose()
		End If

		LastExecutionResult = Result
		Return Result
	End Function

	''' <summary>
	''' Converts one positional value array into a row and queues it for BulkInsert; it returns that
	''' row, or Nothing if the array is rejected.
	''' </summary>
	Public Function AddToInsertRow(ByVal Items() As Object) As Process_RefundRow
		Try
			' Exactly 17 items are required, one per column in table order; any other length
			' throws, and the catch below turns that into a Nothing result.
			If Items.Length <> 17 Then
				Throw New Exception("Length not matched")
			End If

			Dim Row As New Process_RefundRow
			' The first three items are copied without checking for the null marker.
			Row.KodeRefund = Items(0)
			Row.KodePerjalanan = Items(1)
			Row.NomorBangku = Items(2)
			' vbNullChar serves as the "no value" marker; for example, Items(3) = vbNullChar
			' leaves NamaPenumpang as Nothing, while any other value is stored.
			Row.NamaPenumpang = IIf(Items(3) = vbNullChar, Nothing, Items(3))
			Row.NoHP = IIf(Items(4) = vbNullChar, Nothing, Items(4))
			' The nullable fields use If, so the marker gives an empty Decimal?; for example,
			' "150000" becomes 150000D through CDec, which follows the current culture.
			Row.Harga = If(Items(5) = vbNullChar, CType(Nothing, Decimal?), CDec(Items(5)))
			Row.KodePickup = IIf(Items(6) = vbNullChar, Nothing, Items(6))
			Row.KodeDestinasi = IIf(Items(7) = vbNullChar, Nothing, Items(7))
			Row.KodeAgen = IIf(Items(8) = vbNullChar, Nothing, Items(8))
			Row.RefundValue = If(Items(9) = vbNullChar, CType(Nothing, Decimal?), CDec(Items(9)))
			Row.Confirmed = IIf(Items(10) = vbNullChar, Nothing, Items(10))
			Row.ConfirmedBy = IIf(Items(11) = vbNullChar, Nothing, Items(11))
			' CDate parses by the current culture, so a date string that fails to parse throws,
			' and the whole item is rejected.
			Row.ConfirmedOn = If(Items(12) = vbNullChar, CType(Nothing, Date?), CDate(Items(12)))
			Row.CB = IIf(Items(13) = vbNullChar, Nothing, Items(13))
			Row.CO = If(Items(14) = vbNullChar, CType(Nothing, Date?), CDate(Items(14)))
			Row.MB = IIf(Items(15) = vbNullChar, Nothing, Items(15))
			Row.MO = If(Items(16) = vbNullChar, CType(Nothing, Date?), CDate(Items(16)))
			' The row is queued only after every conversion has succeeded, so a rejected array
			' leaves InsertRow unchanged.
			InsertRow.Add(Row)
			Return Row

		Catch ex As Exception
			' Every exception, including the length check, ends here, so Nothing is the only sign
			' of failure and no message is kept.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Sends every row queued in InsertRow to the table in one SqlBulkCopy pass, in either mode.
	''' </summary>
	Public Function BulkInsert() As ExecutionResult
		Dim Result As New ExecutionResult
		Try
			Dim Dt As New DataTable("Process_Refund")
			' Columns are added without types, so they hold strings, and SqlBulkCopy must convert
			' them to the table's decimal and date columns on write.
			Dt.Columns.Add("KodeRefund")
			Dt.Columns.Add("KodePerjalanan")
			Dt.Columns.Add("NomorBangku")
			Dt.Columns.Add("NamaPenumpang")
			Dt.Columns.Add("NoHP")
			Dt.Columns.Add("Harga")
			Dt.Columns.Add("KodePickup")
			Dt.Columns.Add("KodeDestinasi")
			Dt.Columns.Add("KodeAgen")
			Dt.Columns.Add("RefundValue")
			Dt.Columns.Add("Confirmed")
			Dt.Columns.Add("ConfirmedBy")
			Dt.Columns.Add("ConfirmedOn")
			Dt.Columns.Add("CB")
			Dt.Columns.Add("CO")
			Dt.Columns.Add("MB")
			Dt.Columns.Add("MO")
			For Each Dr As Process_RefundRow In InsertRow
				' RowArray must give the 17 values in this column order, because rows are added by
				' position.
				Dt.Rows.Add(Dr.RowArray)
			Next

			' No column mappings are set, so SqlBulkCopy matches by position, and this column
			' order must match the destination table's.
			If SqlTransObj Is Nothing Then
				' The Using block closes the connection even if WriteToServer throws; the
				' exception then goes to the catch below.
				Using conn As New SqlClient.SqlConnection(ConnectionString)
					conn.Open()
					Using BulkIns As New SqlClient.SqlBulkCopy(conn)
						BulkIns.DestinationTableName = "Process_Refund"
						BulkIns.WriteToServer(Dt)
					End Using
					Dt.Dispose()
					Result.Result = RESULTTYPE.SUCCESS
				End Using
			Else
				' Passing the transaction's connection and SqlTransaction makes the copied rows
				' part of that transaction.
				Using BulkIns As New SqlBulkCopy(SqlTransObj.SqlCon,
					SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)

					BulkIns.DestinationTableName = "Process_Refund"
					BulkIns.WriteToServer(Dt)
				End Using
				Dt.Dispose()

				' InsertRow is not cleared on success, so calling BulkInsert again sends the same
				' rows again.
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
	''' Returns True when a row with this key already exists; as a side effect, it replaces Rows and
	''' LastExecutionResult through GetDataByKey.
	''' </summary>
	Public Function IsKeyAvailable(ByVal pKodeRefund As String) As Boolean
		Try
			Dim Dr As ExecutionResult = GetDataByKey(pKodeRefund)
			If Dr.IsHasResult Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' The single mapper from reader to Rows, shared by all the methods above; it reads only the
	''' first result set and maps columns by ordinal in the template order.
	''' </summary>
	Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
		' Clearing first makes Rows reflect only this reader, even when it yields no rows.
		Rows.Clear()

		While Dr.Read
			Dim Row As New Process_RefundRow
			' The first three columns are assigned directly, without the DBNull check applied to
			' the remaining ones.
			Row.KodeRefund = Dr(0)
			Row.KodePerjalanan = Dr(1)
			Row.NomorBangku = Dr(2)
			Row.NamaPenumpang = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
			Row.NoHP = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
			' Numeric columns pass through Double on the way to Decimal?, and NULL becomes
			' Nothing.
			Row.Harga = If(Dr.IsDBNull(5), CType(Nothing, Decimal?), CDec(CDbl(Dr(5))))
			Row.KodePickup = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
			Row.KodeDestinasi = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
			Row.KodeAgen = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
			Row.RefundValue = If(Dr.IsDBNull(9), CType(Nothing, Decimal?), CDec(CDbl(Dr(9))))
			Row.Confirmed = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
			Row.ConfirmedBy = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
			' Date columns become Nothing when NULL and otherwise take the reader's value.
			Row.ConfirmedOn = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
			Row.CB = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
			Row.CO = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
			Row.MB = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
			Row.MO = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
			Rows.Add(Row)
		End While

		' The Boolean is what callers store as IsHasResult: True when at least one row was read.
		If Rows.Count > 0 Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' One queued parameter; GetDataByQuery and GetDataByParam turn each instance into a
	''' SqlParameter with this name, type and value.
	''' </summary>
	Public Class SqlCmdParam
		Public Name As String = ""
		Public DbType As SqlDbType
		Public Value As Object

		Public Sub New(ByVal Name As String, ByVal DbType As SqlDbType, ByVal Value As Object)
			Me.Name = Name
			Me.DbType = DbType
			Me.Value = Value
		End Sub

	End Class

End Class
