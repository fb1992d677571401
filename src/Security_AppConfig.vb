Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
''' <summary>
''' Wraps the Security_AppConfig table. Each query or change method sends one SQL batch, loads any
''' returned rows into Rows through AssignResult, and stores its outcome in LastExecutionResult. It
''' runs either on its own connection per call or on a shared transaction object.
''' </summary>
Public Class Security_AppConfig

    ''' <summary>
    ''' Used only when no transaction object was given. Each method then builds, opens and closes
    ''' its own connection with it.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Applied only on the per-call connection path. CloseConnection makes closing the reader also
    ''' close the connection, so the explicit Close afterwards finds it already closed.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Replaced at the end of each database method with the same object that method returns. The
    ''' one exception is Update's early return, which leaves the previous result in place.
    ''' </summary>
    Public LastExecutionResult As ExecutionResult = New ExecutionResult()
    ''' <summary>
    ''' Refilled by AssignResult after each reader-based call. BeginUpdate empties it without
    ''' refilling it, and BulkInsert does not touch it.
    ''' </summary>
    Public Rows As List(Of Security_AppConfigRow) = New List(Of Security_AppConfigRow)
    ''' <summary>
    ''' BeginUpdate fills this with the current values of one row, and Update writes its fields
    ''' back. Its ConfigKey becomes the row's new key.
    ''' </summary>
    Public UpdateRow As Security_AppConfigRow = New Security_AppConfigRow
    ''' <summary>
    ''' Rows queued for BulkInsert. BulkInsert reads the list but does not clear it, so a second
    ''' call sends the same rows again.
    ''' </summary>
    Public InsertRow As List(Of Security_AppConfigRow) = New List(Of Security_AppConfigRow)
    ''' <summary>
    ''' Returns the first loaded row. If Rows is empty, the list index throws
    ''' ArgumentOutOfRangeException, so check RowCount or the last result first.
    ''' </summary>
    ReadOnly Property Row As Security_AppConfigRow
        Get
            Return Rows(0)
        End Get
    End Property
    ReadOnly Property RowCount As Integer
        Get
            Return Rows.Count
        End Get
    End Property
    ''' <summary>
    ''' Pairs of stored and display column names. PrepareNewColName rebuilds this list each time the
    ''' table view is requested.
    ''' </summary>
    Private SubColNameList As List(Of SubsColName) = New List(Of SubsColName)
    ''' <summary>
    ''' Builds a fresh DataTable from Rows on every access, so later changes to Rows show up on the
    ''' next read. The three columns are then renamed through Common.ReplaceColumnName using
    ''' SubColNameList, for example ConfigKey to "Config Key".
    ''' </summary>
    ReadOnly Property Security_AppConfigDataTable As DataTable
        Get
            Dim dt As New DataTable("Security_AppConfig")
            dt.Columns.Add("ConfigKey", GetType(String))
            dt.Columns.Add("ConfigValue", GetType(String))
            dt.Columns.Add("AvailableValue", GetType(String))
            For Each dr As Security_AppConfigRow In Rows
                ' drow(2) declares three slots, indexes 0 to 2, one per column added above and in
                ' the same order.
                Dim drow(2) As Object
                drow(0) = dr.ConfigKey
                drow(1) = dr.ConfigValue
                drow(2) = dr.AvailableValue
                dt.Rows.Add(drow)
            Next
            ' The list is rebuilt on each read; clearing it first keeps repeated access from
            ' adding the same pairs twice.
            PrepareNewColName()
            Return Common.ReplaceColumnName(dt, SubColNameList)
        End Get
    End Property
    Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("ConfigKey", "Config Key"))
        SubColNameList.Add(New SubsColName("ConfigValue", "Config Value"))
        SubColNameList.Add(New SubsColName("AvailableValue", "Available Value"))
    End Sub

    ''' <summary>
    ''' Set only by the second constructor. When present, the methods reuse its SqlCmd (or its
    ''' SqlCon and SqlTrn for BulkInsert) and never open, close or dispose it themselves.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Per-call connection mode. SqlTransObj stays Nothing, so each method creates, opens and
    ''' disposes its own command.
    ''' </summary>
    Public Sub New(pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub
    ''' <summary>
    ''' Shared transaction mode. ConnectionString stays empty, so every method takes the transaction
    ''' branch.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

#Region "Get Data Prepare"
    ''' <summary>
    ''' Every SELECT lists the three columns in this fixed order, because AssignResult and
    ''' BeginUpdate read them by ordinal 0, 1 and 2.
    ''' </summary>
    Private FSecurity_AppConfigSA As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig];"
    ''' <summary>
    ''' {0} is replaced by the caller's WHERE text exactly as given, with no parameters. The caller
    ''' must pass valid T-SQL, for example "[ConfigValue] IS NULL".
    ''' </summary>
    Private FSecurity_AppConfigSAF As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE {0};"
    ''' <summary>
    ''' {1} takes NumberOfRows. For example, Filter "[ConfigKey] LIKE 'A%'" with 5 gives "SELECT TOP
    ''' 5 ... WHERE [ConfigKey] LIKE 'A%';".
    ''' </summary>
    Private FSecurity_AppConfigSAFTOPN As String = "SELECT TOP {1} [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE {0};"
    Private FSecurity_AppConfigSK As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE [ConfigKey] = @pConfigKey;"
#End Region
#Region "Insert, Delete Prepare"
    ''' <summary>
    ''' The trailing SELECT returns the row just inserted, so after Insert, Rows holds that row as
    ''' the database stored it.
    ''' </summary>
    Private FSecurity_AppConfigI As String = "INSERT INTO [Security_AppConfig] ([ConfigKey], [ConfigValue], [AvailableValue]) VALUES (@pConfigKey, @pConfigValue, @pAvailableValue); SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE [ConfigKey] = @pConfigKey;"
    ''' <summary>
    ''' The SELECT runs before the DELETE, so the reader returns the row as it was and Rows ends up
    ''' holding what was removed.
    ''' </summary>
    Private FSecurity_AppConfigD As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE [ConfigKey] = @pConfigKey; DELETE FROM [Security_AppConfig] WHERE [ConfigKey] = @pConfigKey;"
    ''' <summary>
    ''' Uses the same select-then-delete order for a free-form condition. {0} appears twice and
    ''' receives the same text both times.
    ''' </summary>
    Private FSecurity_AppConfigDF As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE {0}; DELETE FROM [Security_AppConfig] WHERE {0};"
    ''' <summary>
    ''' Returns no result set, so AssignResult leaves Rows empty after Truncate.
    ''' </summary>
    Private FSecurity_AppConfigT As String = "TRUNCATE TABLE [Security_AppConfig];"
#End Region
#Region "Update Prepare"
    Private FSecurity_AppConfigU As String = "UPDATE [Security_AppConfig] SET [ConfigKey] = @ppkConfigKey, [ConfigValue] = @pConfigValue, [AvailableValue] = @pAvailableValue WHERE [ConfigKey] = @pkConfigKey; SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE [ConfigKey] = @ppkConfigKey;"
    ''' <summary>
    ''' {0} is the WHERE condition and {1} the SET list. The SELECT runs first, so Rows receives the
    ''' matched rows' values from before the update.
    ''' </summary>
    Private FSecurity_AppConfigUF As String = "SELECT [ConfigKey], [ConfigValue], [AvailableValue] FROM [Security_AppConfig] WHERE {0}; UPDATE [Security_AppConfig] SET {1} WHERE {0};"
    ''' <summary>
    ''' Remembered by BeginUpdate and read by Update. It is not reset after Update, so further
    ''' Update calls keep targeting the same original key.
    ''' </summary>
    Private pkConfigKey As String = Nothing
#End Region

#Region "Get Data Methods"
    ''' <summary>
    ''' Loads the whole table into Rows. Result is EMPTY when no rows come back and SUCCESS
    ''' otherwise, and IsHasResult matches that.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        ' This setup sits outside the Try. In per-call mode, a failed Open therefore throws to the
        ' caller instead of being reported in the returned result.
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigSA
            Cmd.Connection.Open()
        Else
            ' The shared command keeps its connection and transaction; only the type, timeout and
            ' text are replaced here.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' Clear drops parameters an earlier call left on the shared command, even though
                ' this query takes none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            ' The reader is closed before Result is set. In per-call mode this also closes the
            ' connection through CommandBehaviour.
            Dr.Close()
            Dr = Nothing
            ' Counts Rows, which AssignResult has just refilled, rather than checking the reader.
            If Rows.Count = 0 Then
                xRet.Result = RESULTTYPE.EMPTY
            Else
                xRet.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        ' Reached with an open reader only when an exception skipped the Close above, since the
        ' success path sets Dr to Nothing.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only the per-call command is disposed; the shared command belongs to SqlTransObj.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Looks up one key through a parameter, so the key text needs no quoting. Rows then holds the
    ''' matching row, or nothing with Result EMPTY.
    ''' </summary>
    Public Function GetDataByKey(pConfigKey As String) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' The parameter goes onto a brand-new command, so index 0 is always this one.
                Cmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pConfigKey
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command may still carry another method's parameters, so they are
                ' cleared before @pConfigKey is added at index 0.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pConfigKey
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                xRet.Result = RESULTTYPE.EMPTY
            Else
                xRet.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Same flow as GetData with a caller-built WHERE condition. An empty match gives EMPTY, and
    ''' malformed filter text surfaces as FAILED with the server's message.
    ''' </summary>
    Public Function GetDataFilter(Filter As String) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' The filter is placed into the text unchanged, so any quoting inside it is up to the
            ' caller.
            Cmd.CommandText = String.Format(FSecurity_AppConfigSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_AppConfigSAF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                xRet.Result = RESULTTYPE.EMPTY
            Else
                xRet.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Same as GetDataFilter but limits the row count. A NumberOfRows of 0 yields no rows and
    ''' therefore EMPTY.
    ''' </summary>
    Public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_AppConfigSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_AppConfigSAFTOPN, Filter, NumberOfRows)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                xRet.Result = RESULTTYPE.EMPTY
            Else
                xRet.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
#End Region
#Region "Insert and Delete Method"
    ''' <summary>
    ''' Parameters are Object so callers may pass Nothing for any column. Nothing becomes
    ''' DBNull.Value, which sends SQL NULL. For example, Insert("K", Nothing, "X") stores a NULL
    ''' ConfigValue.
    ''' </summary>
    Public Function Insert(pConfigKey As Object, pConfigValue As Object, pAvailableValue As Object) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigI
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = IIf(pConfigKey Is Nothing, DBNull.Value, pConfigKey)
                Cmd.Parameters.Add("@pConfigValue", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pConfigValue Is Nothing, DBNull.Value, pConfigValue)
                Cmd.Parameters.Add("@pAvailableValue", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(pAvailableValue Is Nothing, DBNull.Value, pAvailableValue)
                ' The reader reads the SELECT that follows the INSERT, so Rows receives the stored
                ' row.
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pConfigKey Is Nothing, DBNull.Value, pConfigKey)
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigValue", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pConfigValue Is Nothing, DBNull.Value, pConfigValue)
                SqlTransObj.SqlCmd.Parameters.Add("@pAvailableValue", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pAvailableValue Is Nothing, DBNull.Value, pAvailableValue)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            ' Result is SUCCESS whenever the batch runs, whether or not the trailing SELECT found
            ' the row; IsHasResult shows whether Rows received it.
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' After the call, Rows holds the deleted row, or is empty if the key did not exist. Result is
    ''' SUCCESS in both cases, so check IsHasResult to know whether anything was removed.
    ''' </summary>
    Public Function DeleteByKey(pConfigKey As String) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigD
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pConfigKey
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pConfigKey
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Deletes every row matching the condition. Rows holds those rows as they were, and
    ''' IsHasResult is False when the filter matched nothing.
    ''' </summary>
    Public Function DeleteFilter(Filter As String) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_AppConfigDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_AppConfigDF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Runs through ExecuteReader like the other methods. The reader has no rows, so Rows is
    ''' cleared and IsHasResult is False even on success.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigT
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
#End Region
#Region "Update"
    ''' <summary>
    ''' First step of a keyed update. It records the key, reads that row into UpdateRow and leaves
    ''' Rows empty; the caller then changes UpdateRow's fields and calls Update.
    ''' </summary>
    Public Function BeginUpdate(pConfigKey As String) As ExecutionResult
        ' Stored before the query, so the key is remembered even when the row is missing or the
        ' read fails.
        Me.pkConfigKey = pConfigKey
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pConfigKey
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pConfigKey
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Rows is cleared here and not refilled, because the row goes into UpdateRow instead.
            Rows.Clear()
            Do While Dr.Read()
                xRet.IsHasResult = True
                ' If the read returns more than one row, the values of the last row read stay in
                ' UpdateRow.
                UpdateRow.ConfigKey = Dr(0)
                UpdateRow.ConfigValue = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
                UpdateRow.AvailableValue = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            Loop
            Dr.Close()
            Dr = Nothing
            ' With no row, Result is EMPTY and UpdateRow keeps whatever values it held before.
            xRet.Result = If(xRet.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' Writes UpdateRow back to the row found by the key from BeginUpdate, so BeginUpdate must run
    ''' first on this same object.
    ''' </summary>
    Public Function Update() As ExecutionResult
        ' In VB, comparing a String with Nothing using = treats Nothing and "" as equal. An empty
        ' key therefore also returns a fresh ExecutionResult without touching the database or
        ' LastExecutionResult.
        If Me.pkConfigKey = Nothing Then Return New ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FSecurity_AppConfigU
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_AppConfigU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' In per-call mode this first reloads the row by the old key over its own
                ' connection, replacing Rows and LastExecutionResult. This method replaces both
                ' again further down.
                GetDataByKey(pkConfigKey)
                Cmd.Parameters.Add("@pkConfigKey", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pkConfigKey
                Cmd.Parameters.Add("@ppkConfigKey", SqlDbType.VarChar)
                ' For example, call BeginUpdate("A"), then set UpdateRow.ConfigKey = "B" and
                ' ConfigValue = "1". Update then changes row A to key B with value 1, and the
                ' SELECT by B refills Rows with it.
                Cmd.Parameters(1).Value = UpdateRow.ConfigKey
                Cmd.Parameters.Add("@pConfigValue", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(UpdateRow.ConfigValue Is Nothing, DBNull.Value, UpdateRow.ConfigValue)
                Cmd.Parameters.Add("@pAvailableValue", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(UpdateRow.AvailableValue Is Nothing, DBNull.Value, UpdateRow.AvailableValue)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The transaction branch skips the reload by old key and only swaps in the four
                ' parameters on the shared command.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkConfigKey
                SqlTransObj.SqlCmd.Parameters.Add("@ppkConfigKey", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.ConfigKey
                SqlTransObj.SqlCmd.Parameters.Add("@pConfigValue", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(UpdateRow.ConfigValue Is Nothing, DBNull.Value, UpdateRow.ConfigValue)
                SqlTransObj.SqlCmd.Parameters.Add("@pAvailableValue", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(UpdateRow.AvailableValue Is Nothing, DBNull.Value, UpdateRow.AvailableValue)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            ' Result is SUCCESS even when no row matched the old key. IsHasResult then depends on
            ' whether any row carries the new key.
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
    ''' <summary>
    ''' SetValues is a raw SET list such as "[ConfigValue] = 'X'". Rows receives the matched rows
    ''' before the change, not their updated values.
    ''' </summary>
    Public Function UpdateFilter(Filter As String, SetValues As String) As ExecutionResult
        Dim xRet As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_AppConfigUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_AppConfigUF, Filter, SetValues)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            xRet.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            xRet.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = xRet
        Return xRet
    End Function
#End Region
    ''' <summary>
    ''' Sends all InsertRow entries in one SqlBulkCopy batch. It does not touch Rows and returns
    ''' SUCCESS without setting IsHasResult.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim xRet As New ExecutionResult
        Try
            Dim dt As New DataTable("Security_AppConfig")
            ' Columns added without a type default to String. With no column mappings, SqlBulkCopy
            ' matches columns by position, so RowArray values and the table's columns must follow
            ' this order.
            dt.Columns.Add("ConfigKey")
            dt.Columns.Add("ConfigValue")
            dt.Columns.Add("AvailableValue")
            For Each x As Security_AppConfigRow In InsertRow
                ' Each RowArray supplies the values for one DataRow. An empty InsertRow sends an
                ' empty table.
                dt.Rows.Add(x.RowArray)
            Next
            If SqlTransObj Is Nothing Then
                Using Sqlcon As New SqlConnection(Me.ConnectionString)
                    Sqlcon.Open()
                    Using sqlbc As New SqlBulkCopy(Sqlcon)
                        sqlbc.DestinationTableName = "Security_AppConfig"
                        sqlbc.WriteToServer(dt)
                    End Using
                    dt.Dispose()
                    xRet.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' In transaction mode the copy joins the shared connection and transaction, so it
                ' is kept or undone together with the other work on SqlTransObj.
                Using sqlbc As New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    sqlbc.DestinationTableName = "Security_AppConfig"
                    sqlbc.WriteToServer(dt)
                End Using
                dt.Dispose()
                xRet.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            xRet.MessageException = ex.Message
            xRet.Result = RESULTTYPE.FAILED
        End Try
        LastExecutionResult = xRet
        Return xRet
    End Function
#Region "Load Result to Rows Data Member"
    ''' <summary>
    ''' Returns True when GetDataByKey loaded at least one row. As a side effect, Rows and
    ''' LastExecutionResult now hold that lookup. Query errors are already caught inside
    ''' GetDataByKey, so this Catch covers exceptions raised outside its Try, such as a failed
    ''' connection open.
    ''' </summary>
    Public Function IsKeyAvailable(pConfigKey As String) As Boolean
        Try
            If GetDataByKey(pConfigKey).IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Shared loader for every reader-based call. It empties Rows, adds one row per record, and
    ''' returns whether any row was added.
    ''' </summary>
    Public Function AssignResult(Dr As SqlDataReader) As Boolean
        Rows.Clear()
        Do While Dr.Read()
            Dim xRow As New Security_AppConfigRow
            ' Columns are read by ordinal, which is why every SELECT keeps the ConfigKey,
            ' ConfigValue, AvailableValue order.
            xRow.ConfigKey = Dr(0)
            ' SQL NULL becomes Nothing in the row object, mirroring how Insert and Update turn
            ' Nothing back into DBNull.Value.
            xRow.ConfigValue = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
            xRow.AvailableValue = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            Rows.Add(xRow)
        Loop
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
