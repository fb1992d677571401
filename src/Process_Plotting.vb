Option Explicit On
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Collections.Generic

''' <summary>
''' Reads and writes rows of the Process_Plotting table, which has nine columns. It works either on
''' its own connection built from ConnectionString or on the command of a shared SqlTrans passed to
''' the second constructor. Query methods refill Rows through AssignResult, and each database method
''' stores its outcome in LastExecutionResult (Update's early exit does not). Updating a single row
''' takes three steps: BeginUpdate, then edits to UpdateRow, then Update.
''' </summary>
Public Class Process_Plotting
#Region "Class Property Declarations"
	Public ConnectionString As String = ""
	''' <summary>
	''' Passed only to ExecuteReader on a connection this class opened itself. With CloseConnection,
	''' closing the reader also closes that connection, before the explicit Close further down.
	''' Commands run through SqlTransObj ignore it.
	''' </summary>
	Public CommandBehaviour As CommandBehavior = Data.CommandBehavior.CloseConnection
	''' <summary>
	''' Overwritten at the end of each database method with the same object that method returns, so
	''' it reflects only the most recent call.
	''' </summary>
	Public LastExecutionResult As ExecutionResult = New ExecutionResult

	''' <summary>
	''' AssignResult clears this list before loading, so it holds only the last call's result set.
	''' BeginUpdate clears it and leaves it empty, and BulkInsert leaves it untouched.
	''' </summary>
	Public Rows As List(Of Process_PlottingRow) = New List(Of Process_PlottingRow)

	Public ReadOnly Property Row() As Process_PlottingRow
		Get
			' Assumes at least one row. On an empty Rows, for example after a GetDataByKey that
			' returned EMPTY, the List indexer throws ArgumentOutOfRangeException.
			Return Rows(index:=0)
		End Get
	End Property

	Public ReadOnly Property RowCount() As Integer
		Get
			Return Rows.Count
		End Get
	End Property

	''' <summary>
	''' Holds the row BeginUpdate read. The caller edits its fields and Update writes them all back,
	''' including KodePlotting as the possibly new key. It is never reset, so if BeginUpdate finds
	''' no row it keeps whatever values it had before.
	''' </summary>
	Public UpdateRow As New Process_PlottingRow
	''' <summary>
	''' Rows queued for BulkInsert. BulkInsert reads this list but does not clear it, so a second
	''' call sends the same rows again.
	''' </summary>
	Public InsertRow As New List(Of Process_PlottingRow)

	''' <summary>
	''' Builds a fresh table on each read: typed columns in the same order as the SELECT lists, and
	''' one DataRow per entry in Rows. The table is then handed to Common.ReplaceColumnName together
	''' with the name pairs from PrepareNewColName.
	''' </summary>
	Public ReadOnly Property Process_PlottingDataTable() As DataTable
		Get
			Dim dt As New DataTable(tableName:="Process_Plotting")
      dt.Columns.Add(columnName:="KodePlotting", type:=GetType(String))
      dt.Columns.Add(columnName:="KodeAgen", type:=GetType(String))
      dt.Columns.Add(columnName:="KodeJadwal", type:=GetType(String))
      dt.Columns.Add(columnName:="TanggalMulai", type:=GetType(DateTime))
      dt.Columns.Add(columnName:="TanggalBerakhir", type:=GetType(DateTime))
      dt.Columns.Add(columnName:="CB", type:=GetType(String))
      dt.Columns.Add(columnName:="CO", type:=GetType(DateTime))
      dt.Columns.Add(columnName:="MB", type:=GetType(String))
      dt.Columns.Add(columnName:="MO", type:=GetType(DateTime))

			For Each RowItem As Process_PlottingRow In Rows
				' The array order must match the column order added above, because
				' DataRowCollection.Add with an object array fills columns by position.
				dt.Rows.Add(New Object() {RowItem.KodePlotting, RowItem.KodeAgen, RowItem.KodeJadwal, RowItem.TanggalMulai, RowItem.TanggalBerakhir, RowItem.CB, RowItem.CO, RowItem.MB, RowItem.MO})
			Next
			' Rebuilt on every read. PrepareNewColName clears the list first, so repeated reads do
			' not pile up duplicate pairs.
			PrepareNewColName()
			Return Common.ReplaceColumnName(dt, SubColNameList)
		End Get
	End Property

	Private SubColNameList As New List(Of SubsColName)
	''' <summary>
	''' Pairs each column name with its spaced display form, for example KodePlotting with "Kode
	''' Plotting". There is one pair for each column of the table built above.
	''' </summary>
	Public Sub PrepareNewColName()
			SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodePlotting", "Kode Plotting"))
        SubColNameList.Add(New SubsColName("KodeAgen", "Kode Agen"))
        SubColNameList.Add(New SubsColName("KodeJadwal", "Kode Jadwal"))
        SubColNameList.Add(New SubsColName("TanggalMulai", "Tanggal Mulai"))
        SubColNameList.Add(New SubsColName("TanggalBerakhir", "Tanggal Berakhir"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
	End Sub
#End Region

#Region "Constructor"
	''' <summary>
	''' Standalone mode: each database method opens its own SqlConnection with this string and
	''' closes it before returning.
	''' </summary>
	Public Sub New(pConnectionString As String)
		ConnectionString = pConnectionString
	End Sub

	''' <summary>
	''' Nothing in standalone mode. Every database method branches on this field to choose between
	''' its own command and the shared one.
	''' </summary>
	Private SqlTransObj As SqlTrans
	''' <summary>
	''' Shared mode: methods reuse pSqlTransaction.SqlCmd (and BulkInsert also uses its SqlCon and
	''' SqlTrn). They never open, close or dispose these, so the caller keeps ownership of the
	''' connection and transaction. ConnectionString stays empty on this path.
	''' </summary>
	Public Sub New(ByRef pSqlTransaction As SqlTrans)
		SqlTransObj = pSqlTransaction
	End Sub
#End Region

#Region "Base Method"
	''' <summary>
	''' Loads every row of the table into Rows. Reports EMPTY when the table has no rows, SUCCESS
	''' otherwise, or FAILED with the exception message.
	''' </summary>
	Public Function GetData() As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		' Command setup runs before the Try. An exception from building the command or opening the
		' connection therefore leaves the method instead of becoming a FAILED result.
		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = FProcess_PlottingSA

			SqlCmdObj.Connection.Open()
		Else
			' Only type, timeout and text are set on the shared command. Its connection and
			' transaction are not touched here.
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSA
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				' The shared command keeps whatever parameters an earlier call left on it.
				' Clearing them stops leftover values from being sent with a query that declares
				' none.
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			' AssignResult replaces Rows and its True/False becomes IsHasResult. The reader is
			' closed right away so the connection can run the next statement.
			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
      ' EMPTY versus SUCCESS is judged from Rows, which AssignResult has just refilled, so the
      ' Result always agrees with IsHasResult.
      If Rows.Count = 0 Then
        ExecResult.Result = RESULTTYPE.EMPTY
      Else
        ExecResult.Result = RESULTTYPE.SUCCESS
      End If
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		' The reader is still set only when the Try failed after it opened, so this line closes it
		' on the error path.
		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		' Disposes only what this method created. The shared command stays usable for the caller's
		' next statement.
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	''' <summary>
	''' The column order here fixes the ordinals 0 to 8 that AssignResult reads.
	''' </summary>
	Private FProcess_PlottingSA As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting];"

	''' <summary>
	''' Same flow as GetData with one VarChar parameter. Rows ends up holding the matching rows, and
	''' the result is EMPTY when none match.
	''' </summary>
	Public Function GetDataByKey(pKodePlotting As String) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = FProcess_PlottingSK

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSK
		End If

		Try
			If SqlTransObj Is Nothing Then
				' pKodePlotting goes in as given, without the Nothing-to-DBNull mapping that
				' Insert applies.
				SqlCmdObj.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
				SqlCmdObj.Parameters(index:=0).Value = pKodePlotting

				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(index:=0).Value = pKodePlotting
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
      If Rows.Count = 0 Then
        ExecResult.Result = RESULTTYPE.EMPTY
      Else
        ExecResult.Result = RESULTTYPE.SUCCESS
      End If
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingSK As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE [KodePlotting] = @pKodePlotting;"

	''' <summary>
	''' Filter is pasted verbatim as the WHERE predicate, so it must be valid T-SQL with its own
	''' quoting. For example, Filter "[KodeAgen] = 'A1'" yields "... FROM [Process_Plotting] WHERE
	''' [KodeAgen] = 'A1';".
	''' </summary>
	Public Function GetDataFilter(Filter As String) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			' String.Format treats Filter as an argument, not as part of the format, so any braces
			' inside it are copied unchanged.
			SqlCmdObj.CommandText = String.Format(FProcess_PlottingSAF, Filter)

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSAF, Filter)
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
      If Rows.Count = 0 Then
        ExecResult.Result = RESULTTYPE.EMPTY
      Else
        ExecResult.Result = RESULTTYPE.SUCCESS
      End If
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingSAF As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE {0};"

	''' <summary>
	''' {0} takes Filter and {1} takes NumberOfRows. Filter "1=1" with NumberOfRows 5 gives "SELECT
	''' TOP 5 ... WHERE 1=1;". With no ORDER BY, SQL Server decides which rows come back.
	''' </summary>
	Public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = String.Format(FProcess_PlottingSAFTOPN, Filter, NumberOfRows)

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSAFTOPN, Filter, NumberOfRows)
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
      If Rows.Count = 0 Then
        ExecResult.Result = RESULTTYPE.EMPTY
      Else
        ExecResult.Result = RESULTTYPE.SUCCESS
      End If
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingSAFTOPN As String = "SELECT TOP {1} [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE {0};"

	''' <summary>
	''' Arguments are Object so callers can pass Nothing, which each IIf turns into DBNull.Value so
	''' that column is stored as NULL.
	''' </summary>
	Public Function Insert(pKodePlotting As Object, pKodeAgen As Object, pKodeJadwal As Object, pTanggalMulai As Object, pTanggalBerakhir As Object, pCB As Object, pCO As Object, pMB As Object, pMO As Object) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
		SqlCmdObj = New SqlCommand
		SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
		SqlCmdObj.CommandType = CommandType.Text
		SqlCmdObj.CommandTimeout = Common.CommandTimeout
		SqlCmdObj.CommandText = FProcess_PlottingI
		SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingI
		End If

		Try
		If SqlTransObj Is Nothing Then
			' Each parameter is added and then set by index, so every index must equal the number
			' of parameters added before it. Adding a column in the middle means shifting all
			' later indexes.
			SqlCmdObj.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=0).Value = IIf(pKodePlotting Is Nothing, DBNull.Value, pKodePlotting)

			SqlCmdObj.Parameters.Add(parameterName:="@pKodeAgen", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=1).Value = IIf(pKodeAgen Is Nothing, DBNull.Value, pKodeAgen)

			SqlCmdObj.Parameters.Add(parameterName:="@pKodeJadwal", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=2).Value = IIf(pKodeJadwal Is Nothing, DBNull.Value, pKodeJadwal)

			SqlCmdObj.Parameters.Add(parameterName:="@pTanggalMulai", sqlDbType:=SqlDbType.DateTime)
			SqlCmdObj.Parameters(index:=3).Value = IIf(pTanggalMulai Is Nothing, DBNull.Value, pTanggalMulai)

			SqlCmdObj.Parameters.Add(parameterName:="@pTanggalBerakhir", sqlDbType:=SqlDbType.DateTime)
			SqlCmdObj.Parameters(index:=4).Value = IIf(pTanggalBerakhir Is Nothing, DBNull.Value, pTanggalBerakhir)

			SqlCmdObj.Parameters.Add(parameterName:="@pCB", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=5).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)

			SqlCmdObj.Parameters.Add(parameterName:="@pCO", sqlDbType:=SqlDbType.DateTime)
			SqlCmdObj.Parameters(index:=6).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)

			SqlCmdObj.Parameters.Add(parameterName:="@pMB", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=7).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)

			SqlCmdObj.Parameters.Add(parameterName:="@pMO", sqlDbType:=SqlDbType.DateTime)
			SqlCmdObj.Parameters(index:=8).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)

			SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
		Else
			' The shared command gets the same nine parameters in the same order, after clearing
			' what an earlier call left.
			SqlTransObj.SqlCmd.Parameters.Clear()
			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=0).Value = IIf(pKodePlotting Is Nothing, DBNull.Value, pKodePlotting)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodeAgen", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=1).Value = IIf(pKodeAgen Is Nothing, DBNull.Value, pKodeAgen)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodeJadwal", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=2).Value = IIf(pKodeJadwal Is Nothing, DBNull.Value, pKodeJadwal)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pTanggalMulai", sqlDbType:=SqlDbType.DateTime)
			SqlTransObj.SqlCmd.Parameters(index:=3).Value = IIf(pTanggalMulai Is Nothing, DBNull.Value, pTanggalMulai)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pTanggalBerakhir", sqlDbType:=SqlDbType.DateTime)
			SqlTransObj.SqlCmd.Parameters(index:=4).Value = IIf(pTanggalBerakhir Is Nothing, DBNull.Value, pTanggalBerakhir)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pCB", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=5).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pCO", sqlDbType:=SqlDbType.DateTime)
			SqlTransObj.SqlCmd.Parameters(index:=6).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pMB", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=7).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)

			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pMO", sqlDbType:=SqlDbType.DateTime)
			SqlTransObj.SqlCmd.Parameters(index:=8).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)

			SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
		End If

      ' The batch ends with a SELECT on the inserted key, so Rows receives the row just written as
      ' the server stored it.
      ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
      SqlDrObj.Close()
      SqlDrObj = Nothing
      ' SUCCESS does not depend on Rows: any run without an exception counts, even if the trailing
      ' SELECT found nothing.
      ExecResult.Result = RESULTTYPE.SUCCESS
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingI As String = "INSERT INTO [Process_Plotting] ([KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO]) VALUES (@pKodePlotting, @pKodeAgen, @pKodeJadwal, @pTanggalMulai, @pTanggalBerakhir, @pCB, @pCO, @pMB, @pMO); SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE [KodePlotting] = @pKodePlotting;"

	''' <summary>
	''' Returns the deleted rows. The batch selects them before deleting, so Rows holds their last
	''' values. SUCCESS is reported whether or not a row matched, so check IsHasResult to tell the
	''' difference.
	''' </summary>
	Public Function DeleteByKey(pKodePlotting As String) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
		SqlCmdObj = New SqlCommand
		SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
		SqlCmdObj.CommandType = CommandType.Text
		SqlCmdObj.CommandTimeout = Common.CommandTimeout
		SqlCmdObj.CommandText = FProcess_PlottingD
		SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingD
		End If

		Try
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
			SqlCmdObj.Parameters(index:=0).Value = pKodePlotting

			SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
		Else
			SqlTransObj.SqlCmd.Parameters.Clear()
			SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
			SqlTransObj.SqlCmd.Parameters(index:=0).Value = pKodePlotting

			SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
		End If

      ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
      SqlDrObj.Close()
      SqlDrObj = Nothing
      ExecResult.Result = RESULTTYPE.SUCCESS
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingD As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE [KodePlotting] = @pKodePlotting; DELETE FROM [Process_Plotting] WHERE [KodePlotting] = @pKodePlotting;"

	''' <summary>
	''' Filter fills both {0} slots, so the SELECT and the DELETE use the same predicate. For
	''' example, Filter "[KodeAgen] = 'A1'" first lists and then removes every row whose KodeAgen is
	''' 'A1'.
	''' </summary>
	Public Function DeleteFilter(Filter As String) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = String.Format(FProcess_PlottingDF, Filter)

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingDF, Filter)
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
			ExecResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingDF As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE {0}; DELETE FROM [Process_Plotting] WHERE {0};"

	''' <summary>
	''' TRUNCATE returns no result set, so AssignResult only empties Rows: IsHasResult comes back
	''' False while Result is SUCCESS. TRUNCATE TABLE needs more permissions than DELETE and is
	''' refused on a table referenced by a foreign key.
	''' </summary>
	Public Function Truncate() As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = FProcess_PlottingT

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingT
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
			ExecResult.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingT As String = "TRUNCATE TABLE [Process_Plotting];"
	''' <summary>
	''' Key remembered by BeginUpdate for the WHERE clause of Update. It stays Nothing until
	''' BeginUpdate runs.
	''' </summary>
	Private pkKodePlotting As String = Nothing
	''' <summary>
	''' Stores the key before any query, so the key is kept even if the read fails. Reads the row
	''' with the same SELECT as GetDataByKey but copies it into UpdateRow instead of Rows.
	''' </summary>
	Public Function BeginUpdate(pKodePlotting As String) As ExecutionResult
		pkKodePlotting = pKodePlotting
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = FProcess_PlottingSK

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSK
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlCmdObj.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
				SqlCmdObj.Parameters(index:=0).Value = pKodePlotting

				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodePlotting", sqlDbType:=SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(index:=0).Value = pKodePlotting
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			' Rows is emptied and never refilled here, so after BeginUpdate Rows.Count is 0 and
			' the Row property cannot be used.
			Rows.Clear()

			' Each row read overwrites UpdateRow, so with several matches the last one wins. With
			' no match the loop body never runs and IsHasResult is not set here.
			Do While SqlDrObj.Read()
      ExecResult.IsHasResult = True
      ' Column 0 is copied without a DBNull check, as in AssignResult. The other eight columns map
      ' DBNull to Nothing.
      UpdateRow.KodePlotting = SqlDrObj(0)
      UpdateRow.KodeAgen = IIf(SqlDrObj.IsDBNull(1), Nothing, SqlDrObj(1))
      UpdateRow.KodeJadwal = IIf(SqlDrObj.IsDBNull(2), Nothing, SqlDrObj(2))
      UpdateRow.TanggalMulai = IIf(SqlDrObj.IsDBNull(3), Nothing, SqlDrObj(3))
      UpdateRow.TanggalBerakhir = IIf(SqlDrObj.IsDBNull(4), Nothing, SqlDrObj(4))
      UpdateRow.CB = IIf(SqlDrObj.IsDBNull(5), Nothing, SqlDrObj(5))
      UpdateRow.CO = IIf(SqlDrObj.IsDBNull(6), Nothing, SqlDrObj(6))
      UpdateRow.MB = IIf(SqlDrObj.IsDBNull(7), Nothing, SqlDrObj(7))
      UpdateRow.MO = IIf(SqlDrObj.IsDBNull(8), Nothing, SqlDrObj(8))
			Loop
			SqlDrObj.Close()
			SqlDrObj = Nothing
			ExecResult.Result = If(ExecResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
		Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function

	''' <summary>
	''' Writes UpdateRow back to the row whose key was passed to BeginUpdate. VB's = treats Nothing
	''' and "" as equal, so a missing key and an empty key both return a fresh ExecutionResult
	''' without touching the database or LastExecutionResult.
	''' </summary>
	Public Function Update() As ExecutionResult
		If pkKodePlotting = Nothing Then
			Return New ExecutionResult
		End If

		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = FProcess_PlottingU

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FProcess_PlottingU
		End If

		Try
			If SqlTransObj Is Nothing Then
				GetDataByKey(pKodePlotting:=pkKodePlotting)

				' @pkKodePlotting carries the old key for the WHERE clause and @ppkKodePlotting
				' the value from UpdateRow, which lets the key itself change. For example, after
				' BeginUpdate("P1") and UpdateRow.KodePlotting = "P2", the batch sets
				' [KodePlotting] = 'P2' WHERE [KodePlotting] = 'P1' and then reads back WHERE
				' [KodePlotting] = 'P2'.
				SqlCmdObj.Parameters.Add(parameterName:="@pkKodePlotting", sqlDbType:=SqlDbType.VarChar)
				SqlCmdObj.Parameters(index:=0).Value = pkKodePlotting

				SqlCmdObj.Parameters.Add(parameterName:="@ppkKodePlotting", sqlDbType:=SqlDbType.VarChar)
        ' KodePlotting is sent as it is, without the Nothing-to-DBNull mapping that the other
        ' fields get.
        SqlCmdObj.Parameters(index:=1).Value = UpdateRow.KodePlotting

        SqlCmdObj.Parameters.Add(parameterName:="@pKodeAgen", sqlDbType:=SqlDbType.VarChar)
        SqlCmdObj.Parameters(index:=2).Value = IIf(UpdateRow.KodeAgen Is Nothing, DBNull.Value, UpdateRow.KodeAgen)

        SqlCmdObj.Parameters.Add(parameterName:="@pKodeJadwal", sqlDbType:=SqlDbType.VarChar)
        SqlCmdObj.Parameters(index:=3).Value = IIf(UpdateRow.KodeJadwal Is Nothing, DBNull.Value, UpdateRow.KodeJadwal)

        SqlCmdObj.Parameters.Add(parameterName:="@pTanggalMulai", sqlDbType:=SqlDbType.DateTime)
        SqlCmdObj.Parameters(index:=4).Value = IIf(UpdateRow.TanggalMulai Is Nothing, DBNull.Value, UpdateRow.TanggalMulai)

        SqlCmdObj.Parameters.Add(parameterName:="@pTanggalBerakhir", sqlDbType:=SqlDbType.DateTime)
        SqlCmdObj.Parameters(index:=5).Value = IIf(UpdateRow.TanggalBerakhir Is Nothing, DBNull.Value, UpdateRow.TanggalBerakhir)

        SqlCmdObj.Parameters.Add(parameterName:="@pCB", sqlDbType:=SqlDbType.VarChar)
        SqlCmdObj.Parameters(index:=6).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)

        SqlCmdObj.Parameters.Add(parameterName:="@pCO", sqlDbType:=SqlDbType.DateTime)
        SqlCmdObj.Parameters(index:=7).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)

        SqlCmdObj.Parameters.Add(parameterName:="@pMB", sqlDbType:=SqlDbType.VarChar)
        SqlCmdObj.Parameters(index:=8).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)

        SqlCmdObj.Parameters.Add(parameterName:="@pMO", sqlDbType:=SqlDbType.DateTime)
        SqlCmdObj.Parameters(index:=9).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
        SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
      Else
        ' The shared command gets the same ten parameters in the same index order.
        SqlTransObj.SqlCmd.Parameters.Clear()

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pkKodePlotting", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=0).Value = pkKodePlotting

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@ppkKodePlotting", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=1).Value = UpdateRow.KodePlotting

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodeAgen", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=2).Value = IIf(UpdateRow.KodeAgen Is Nothing, DBNull.Value, UpdateRow.KodeAgen)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pKodeJadwal", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=3).Value = IIf(UpdateRow.KodeJadwal Is Nothing, DBNull.Value, UpdateRow.KodeJadwal)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pTanggalMulai", sqlDbType:=SqlDbType.DateTime)
        SqlTransObj.SqlCmd.Parameters(index:=4).Value = IIf(UpdateRow.TanggalMulai Is Nothing, DBNull.Value, UpdateRow.TanggalMulai)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pTanggalBerakhir", sqlDbType:=SqlDbType.DateTime)
        SqlTransObj.SqlCmd.Parameters(index:=5).Value = IIf(UpdateRow.TanggalBerakhir Is Nothing, DBNull.Value, UpdateRow.TanggalBerakhir)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pCB", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=6).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pCO", sqlDbType:=SqlDbType.DateTime)
        SqlTransObj.SqlCmd.Parameters(index:=7).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pMB", sqlDbType:=SqlDbType.VarChar)
        SqlTransObj.SqlCmd.Parameters(index:=8).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)

        SqlTransObj.SqlCmd.Parameters.Add(parameterName:="@pMO", sqlDbType:=SqlDbType.DateTime)
        SqlTransObj.SqlCmd.Parameters(index:=9).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
        SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
      End If

      ' Rows receives the row read back under the new key. pkKodePlotting still holds the old key,
      ' so after a key change BeginUpdate must run again with the new key before another Update.
      ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
      SqlDrObj.Close()
      SqlDrObj = Nothing
      ExecResult.Result = RESULTTYPE.SUCCESS
    Catch ex As Exception
      ExecResult.MessageException = ex.Message
      ExecResult.Result = RESULTTYPE.FAILED
    End Try

    If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
    If SqlTransObj Is Nothing Then
      SqlCmdObj.Connection.Close()
      SqlCmdObj.Dispose()
    End If

    LastExecutionResult = ExecResult
    Return ExecResult
  End Function
  Private FProcess_PlottingU As String = "UPDATE [Process_Plotting] SET [KodePlotting] = @ppkKodePlotting, [KodeAgen] = @pKodeAgen, [KodeJadwal] = @pKodeJadwal, [TanggalMulai] = @pTanggalMulai, [TanggalBerakhir] = @pTanggalBerakhir, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodePlotting] = @pkKodePlotting; SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE [KodePlotting] = @ppkKodePlotting;"

	''' <summary>
	''' {0} is the WHERE predicate used by both statements and {1} the raw SET list. For example,
	''' Filter "[KodeAgen] = 'A1'" with SetValues "[MB] = 'X'" gives "... WHERE [KodeAgen] = 'A1';
	''' UPDATE [Process_Plotting] SET [MB] = 'X' WHERE [KodeAgen] = 'A1';". The SELECT runs first,
	''' so Rows holds the values from before the update.
	''' </summary>
	Public Function UpdateFilter(Filter As String, SetValues As String) As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Dim SqlCmdObj As SqlCommand = Nothing
		Dim SqlDrObj As SqlDataReader = Nothing

		If SqlTransObj Is Nothing Then
			SqlCmdObj = New SqlCommand
			SqlCmdObj.Connection = New SqlConnection(connectionString:=ConnectionString)
			SqlCmdObj.CommandType = CommandType.Text
			SqlCmdObj.CommandTimeout = Common.CommandTimeout
			SqlCmdObj.CommandText = String.Format(FProcess_PlottingUF, Filter, SetValues)

			SqlCmdObj.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = Data.CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingUF, Filter, SetValues)
		End If

		Try
			If SqlTransObj Is Nothing Then
				SqlDrObj = SqlCmdObj.ExecuteReader(behavior:=CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlDrObj = SqlTransObj.SqlCmd.ExecuteReader()
			End If

			ExecResult.IsHasResult = AssignResult(Dr:=SqlDrObj)
			SqlDrObj.Close()
			SqlDrObj = Nothing
      ExecResult.Result = RESULTTYPE.SUCCESS
    Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		If SqlDrObj IsNot Nothing Then SqlDrObj.Close()
		If SqlTransObj Is Nothing Then
			SqlCmdObj.Connection.Close()
			SqlCmdObj.Dispose()
		End If

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
	Private FProcess_PlottingUF As String = "SELECT [KodePlotting], [KodeAgen], [KodeJadwal], [TanggalMulai], [TanggalBerakhir], [CB], [CO], [MB], [MO] FROM [Process_Plotting] WHERE {0}; UPDATE [Process_Plotting] SET {1} WHERE {0};"

	''' <summary>
	''' Copies InsertRow to the table in a single SqlBulkCopy instead of one INSERT per row. Nothing
	''' is read back, so Rows is unchanged.
	''' </summary>
	Public Function BulkInsert() As ExecutionResult
		Dim ExecResult As New ExecutionResult
		Try
			Dim dt As New DataTable(tableName:="Process_Plotting")
      ' Columns added without a type get DataType String. With no ColumnMappings, SqlBulkCopy
      ' matches columns by position, so this order must equal the column order of the
      ' Process_Plotting table.
      dt.Columns.Add(columnName:="KodePlotting")
      dt.Columns.Add(columnName:="KodeAgen")
      dt.Columns.Add(columnName:="KodeJadwal")
      dt.Columns.Add(columnName:="TanggalMulai")
      dt.Columns.Add(columnName:="TanggalBerakhir")
      dt.Columns.Add(columnName:="CB")
      dt.Columns.Add(columnName:="CO")
      dt.Columns.Add(columnName:="MB")
      dt.Columns.Add(columnName:="MO")
			For Each InsertItem As Process_PlottingRow In InsertRow
				' The array from RowArray fills the columns by position, so it must hold nine
				' values in the order of the columns above.
				dt.Rows.Add(InsertItem.RowArray)
			Next

			' Standalone mode opens a connection just for the copy. The Using blocks close the
			' connection and the bulk copier even if WriteToServer throws.
			If SqlTransObj Is Nothing Then
				Using cn As New SqlConnection(connectionString:=ConnectionString)
					cn.Open()
					Using bc As New SqlBulkCopy(connection:=cn)
						bc.DestinationTableName = "Process_Plotting"
						bc.WriteToServer(table:=dt)
					End Using
					dt.Dispose()
					ExecResult.Result = RESULTTYPE.SUCCESS
				End Using
			Else
				' Shared mode runs the copy on SqlTrans's connection inside its transaction, so
				' these rows commit or roll back with the rest of the caller's work.
				Using bc As New SqlBulkCopy(connection:=SqlTransObj.SqlCon, copyOptions:=SqlBulkCopyOptions.Default, externalTransaction:=SqlTransObj.SqlTrn)
					bc.DestinationTableName = "Process_Plotting"
					bc.WriteToServer(table:=dt)
				End Using
				dt.Dispose()
				ExecResult.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			ExecResult.MessageException = ex.Message
			ExecResult.Result = RESULTTYPE.FAILED
		End Try

		LastExecutionResult = ExecResult
		Return ExecResult
	End Function
#End Region

#Region "Custom Method"
	''' <summary>
	''' Returns True when a row with this KodePlotting exists. It runs GetDataByKey, so Rows and
	''' LastExecutionResult are replaced as a side effect. The Catch turns exceptions that
	''' GetDataByKey does not catch itself, such as a failed connection open, into False.
	''' </summary>
	Public Function IsKeyAvailable(pKodePlotting As String) As Boolean
		Try
			If GetDataByKey(pKodePlotting:=pKodePlotting).IsHasResult = True Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Shared loader for the query paths. It empties Rows, then builds one Process_PlottingRow per
	''' record by ordinal, so it depends on each SELECT listing the nine columns in the order of
	''' FProcess_PlottingSA. It reads only the reader's current result set.
	''' </summary>
	Public Function AssignResult(Dr As SqlDataReader) As Boolean
		Rows.Clear()

		Do While Dr.Read()
			Dim Row As New Process_PlottingRow

			' KodePlotting is taken without a DBNull check. The other columns turn DBNull into
			' Nothing through IIf, whose Object result is converted to each property's type on
			' assignment.
			Row.KodePlotting = Dr(0)
			Row.KodeAgen = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
			Row.KodeJadwal = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
			Row.TanggalMulai = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
			Row.TanggalBerakhir = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
			Row.CB = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
			Row.CO = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
			Row.MB = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
			Row.MO = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
			Rows.Add(Row)
		Loop

		' True means at least one record was read. Callers store this value as IsHasResult.
		If Rows.Count > 0 Then
			Return True
		Else
			Return False
		End If
	End Function
#End Region

End Class
