Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class Helper_KodeBangkuBus
    ''' <summary>
    ''' Used only when no transaction object was given. In that case every query method opens its
    ''' own connection from this string and closes it again before returning.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' CloseConnection makes the connection close when the reader closes. Only the non-transaction
    ''' ExecuteReader calls pass this value; the transaction path uses the default behaviour so the
    ''' shared connection stays open.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Overwritten with the method's own result at the end of every query method and of BulkInsert.
    ''' Update's early return for a missing key leaves it untouched, and IsKeyAvailable changes it
    ''' through GetDataByKey.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult

#Region "Collections and Initializations"
    ''' <summary>
    ''' Holds the rows from the most recent reader. AssignResult clears and refills it, so Insert,
    ''' DeleteByKey, DeleteFilter, Update and UpdateFilter also replace it with the rows their
    ''' SELECT part returns.
    ''' </summary>
    Public Rows As New List(Of Helper_KodeBangkuBusRow)
    ''' <summary>
    ''' BeginUpdate fills this from the database; the caller then edits it, and Update sends its
    ''' values as the new column values.
    ''' </summary>
    Public UpdateRow As New Helper_KodeBangkuBusRow
    ''' <summary>
    ''' Staging list read by BulkInsert. Nothing in this class clears it, so rows stay queued after
    ''' a bulk insert.
    ''' </summary>
    Public InsertRow As New List(Of Helper_KodeBangkuBusRow)
    Private SubColNameList As New List(Of SubsColName)

    ''' <summary>
    ''' Returns the first element of Rows without checking, so it throws ArgumentOutOfRangeException
    ''' when the last read returned nothing; check RowCount or the result first.
    ''' </summary>
    Public ReadOnly Property Row As Helper_KodeBangkuBusRow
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
    ''' Builds a new table from Rows on every access, so later changes to Rows are not reflected in
    ''' a table taken earlier. The column names are then passed to Common.ReplaceColumnName together
    ''' with the display names prepared below.
    ''' </summary>
    Public ReadOnly Property Helper_KodeBangkuBusDataTable As DataTable
        Get
            Dim DT As New DataTable("Helper_KodeBangkuBus")
            DT.Columns.Add("KodeTipeBus", GetType(String))
            DT.Columns.Add("KodeBangku", GetType(String))
            For Each R As Helper_KodeBangkuBusRow In Rows
                DT.Rows.Add(R.KodeTipeBus, R.KodeBangku)
            Next
            PrepareNewColName()
            Return Common.ReplaceColumnName(DT, SubColNameList)
        End Get
    End Property

    ''' <summary>
    ''' Clearing first keeps repeated accesses of the DataTable property from adding the same two
    ''' mappings again.
    ''' </summary>
    Public Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodeTipeBus", "Kode Tipe Bus"))
        SubColNameList.Add(New SubsColName("KodeBangku", "Kode Bangku"))
    End Sub
#End Region

    ''' <summary>
    ''' Remembers the key that BeginUpdate loaded, so Update can target the original row even after
    ''' the caller changes UpdateRow.KodeTipeBus.
    ''' </summary>
    Private pkKodeTipeBus As String = Nothing
    ''' <summary>
    ''' Set only by the second constructor. When present, every method reuses its SqlCmd (or, for
    ''' BulkInsert, its SqlCon and SqlTrn) and never opens or closes the connection, leaving commit
    ''' and rollback to whoever owns it.
    ''' </summary>
    Private SqlTransObj As SqlTrans

    Public Sub New(pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

    ''' <summary>
    ''' Loads the whole table into Rows. The result is EMPTY when no row exists, SUCCESS otherwise,
    ''' and FAILED with the exception message when the query throws.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        ' Every query method branches like this. Either it uses a private command on a new
        ' connection, or it reconfigures the transaction's shared command, whose text and
        ' parameters are left over from the previous call.
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusSA
            ' The connection is opened before the Try, so a failure here reaches the caller as an
            ' exception instead of becoming a FAILED result.
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusSA
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command still carries the previous call's parameters; clearing them
                ' stops stale values from being sent with this query, which takes none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' AssignResult replaces Rows with the reader's rows and reports whether there were
            ' any.
            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                EResult.Result = RESULTTYPE.EMPTY
            Else
                EResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        ' Reached after both success and failure. It closes a reader that an exception left open
        ' and, on the non-transaction path, the private connection and command.
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Same flow as GetData, but the key is sent as a VarChar parameter. Rows ends with every row
    ''' whose KodeTipeBus equals the key, which can be more than one.
    ''' </summary>
    Public Function GetDataByKey(pKodeTipeBus As String) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeTipeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeTipeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                EResult.Result = RESULTTYPE.EMPTY
            Else
                EResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Filter is inserted verbatim after WHERE, so it must be a complete SQL condition, e.g.
    ''' "KodeBangku LIKE 'A%'". An empty Filter yields "WHERE ;", which the server rejects, so the
    ''' result is FAILED.
    ''' </summary>
    Public Function GetDataFilter(Filter As String) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FHelper_KodeBangkuBusSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_KodeBangkuBusSAF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                EResult.Result = RESULTTYPE.EMPTY
            Else
                EResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Both values go through String.Format: Filter "1=1" with NumberOfRows 5 becomes "SELECT TOP 5
    ''' ... WHERE 1=1;". There is no ORDER BY, so which rows are returned is up to the server.
    ''' </summary>
    Public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FHelper_KodeBangkuBusSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_KodeBangkuBusSAFTOPN, Filter, NumberOfRows)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                EResult.Result = RESULTTYPE.EMPTY
            Else
                EResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function
    ''' <summary>
    ''' Nothing in either argument is sent as DBNull. The batch inserts and then selects by the new
    ''' key, so Rows ends holding every row with that KodeTipeBus. Under the server's default null
    ''' comparison, a Nothing key selects no rows, so IsHasResult is False although the result is
    ''' SUCCESS.
    ''' </summary>
    Public Function Insert(pKodeTipeBus As Object, pKodeBangku As Object) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusI
        End If


        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                Cmd.Parameters.Add("@pKodeBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pKodeBangku Is Nothing, DBNull.Value, pKodeBangku)
                ' The INSERT yields no result set, so the reader's first result set is the
                ' trailing SELECT.
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodeBangku Is Nothing, DBNull.Value, pKodeBangku)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            ' SUCCESS means only that no exception occurred; whether a row came back is reported
            ' in IsHasResult.
            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' The batch selects the matching rows before deleting them, so after the call Rows holds the
    ''' rows as they were before the delete.
    ''' </summary>
    Public Function DeleteByKey(pKodeTipeBus As String) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusD
        End If


        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeTipeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeTipeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' The same Filter fills both {0} placeholders, so the rows selected into Rows are the rows the
    ''' DELETE targets. For example, "KodeTipeBus = 'X'" is used in both WHERE clauses.
    ''' </summary>
    Public Function DeleteFilter(Filter As String) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FHelper_KodeBangkuBusDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_KodeBangkuBusDF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' TRUNCATE returns no result set, so AssignResult empties Rows and IsHasResult is False even
    ''' when the result is SUCCESS.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusT
        End If


        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Loads the row with this key into UpdateRow for a later Update call. The key is stored before
    ''' the query runs, so it is kept even if the query fails or finds nothing.
    ''' </summary>
    Public Function BeginUpdate(pKodeTipeBus As String) As ExecutionResult
        pkKodeTipeBus = pKodeTipeBus
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeTipeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeTipeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows is emptied but not refilled here; the loaded values go only to UpdateRow.
            Rows.Clear()
            ' If several rows share the key, each overwrites UpdateRow, so the last one read wins.
            ' With no match, UpdateRow keeps whatever values it held before and the result is
            ' EMPTY.
            While Dr.Read()
                EResult.IsHasResult = True
                UpdateRow.KodeTipeBus = Dr(0)
                ' DBNull in the second column becomes Nothing, which Update later turns back into
                ' DBNull.
                UpdateRow.KodeBangku = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
            End While

            Dr.Close()
            Dr = Nothing
            EResult.Result = If(EResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Requires a prior BeginUpdate. VB treats an empty string as equal to Nothing, so with a key
    ''' of Nothing or "" it returns a fresh ExecutionResult without touching the database or
    ''' LastExecutionResult.
    ''' </summary>
    Public Function Update() As ExecutionResult

        If pkKodeTipeBus = Nothing Then
            Return New ExecutionResult
        End If
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FHelper_KodeBangkuBusU
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FHelper_KodeBangkuBusU
        End If

        Try
            If SqlTransObj Is Nothing Then
                ' On the non-transaction path this reloads Rows and LastExecutionResult with the
                ' row under the original key before updating. Both are replaced again further
                ' down, and the transaction path skips this call.
                GetDataByKey(pkKodeTipeBus)
                ' @pkKodeTipeBus is the original key used in the WHERE clause, while
                ' @ppkKodeTipeBus carries the possibly changed key. For example, after
                ' BeginUpdate("A") with UpdateRow.KodeTipeBus set to "B", rows keyed A become B
                ' and the SELECT returns the rows keyed B.
                Cmd.Parameters.Add("@pkKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pkKodeTipeBus
                Cmd.Parameters.Add("@ppkKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = UpdateRow.KodeTipeBus
                Cmd.Parameters.Add("@pKodeBangku", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(UpdateRow.KodeBangku Is Nothing, DBNull.Value, UpdateRow.KodeBangku)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeTipeBus
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeTipeBus
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(UpdateRow.KodeBangku Is Nothing, DBNull.Value, UpdateRow.KodeBangku)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' The UPDATE produces no result set, so the reader sees the SELECT by the new key, and
            ' Rows ends with the rows as stored after the update.
            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Filter fills {0} in both the SELECT and the UPDATE, and SetValues fills {1} as the SET
    ''' clause, e.g. "KodeBangku = '1A'". The SELECT runs first, so Rows holds the values from
    ''' before the update.
    ''' </summary>
    Public Function UpdateFilter(Filter As String, SetValues As String) As ExecutionResult
        Dim EResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FHelper_KodeBangkuBusUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FHelper_KodeBangkuBusUF, Filter, SetValues)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            EResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            EResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = EResult
        Return EResult
    End Function

    ''' <summary>
    ''' Copies InsertRow into an untyped two-column table and writes it to Helper_KodeBangkuBus in
    ''' one bulk operation. It neither reads nor changes Rows, and it does not clear InsertRow, so
    ''' calling it twice sends the same rows twice.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim EResult As New ExecutionResult

        Try
            Dim DT As New DataTable("Helper_KodeBangkuBus")
            DT.Columns.Add("KodeTipeBus")
            DT.Columns.Add("KodeBangku")
            For Each R As Helper_KodeBangkuBusRow In InsertRow
                ' Each row's RowArray becomes one table row, so its elements must line up with
                ' KodeTipeBus then KodeBangku.
                DT.Rows.Add(R.RowArray)
            Next

            If SqlTransObj Is Nothing Then
                Using Con As New SqlConnection(ConnectionString)
                    Con.Open()
                    ' No ColumnMappings are set, so SqlBulkCopy maps columns by position, and the
                    ' destination table's column order must match the two columns built above.
                    Using SqlBulk As New SqlBulkCopy(Con)
                        SqlBulk.DestinationTableName = "Helper_KodeBangkuBus"
                        SqlBulk.WriteToServer(DT)
                    End Using
                    DT.Dispose()
                    EResult.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing the transaction's connection and SqlTrn enlists the bulk copy in the
                ' caller's transaction, so it is committed or rolled back along with the caller's
                ' other commands.
                Using SqlBulk As New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    SqlBulk.DestinationTableName = "Helper_KodeBangkuBus"
                    SqlBulk.WriteToServer(DT)
                End Using
                DT.Dispose()
                EResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            EResult.MessageException = ex.Message
            EResult.Result = RESULTTYPE.FAILED
        End Try

        LastExecutionResult = EResult
        Return EResult
    End Function

    ' Check is primary key available
    Public Function IsKeyAvailable(pKodeTipeBus As String) As Boolean
        ' GetDataByKey catches its own query errors, so a failed query returns False just like a
        ' missing key. This catch only sees exceptions that escape it, such as a failure opening
        ' the connection. Rows and LastExecutionResult are replaced as a side effect.
        Try
            If GetDataByKey(pKodeTipeBus).IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Assign Reader to collection, and check is any result
    Public Function AssignResult(Dr As SqlDataReader) As Boolean
        ' Reads only the reader's first result set. Column 0 is copied as it is, and a DBNull in
        ' column 1 becomes Nothing. Any reader passed in therefore needs at least two columns in
        ' this order.
        Rows.Clear()
        While Dr.Read()
            Dim R As New Helper_KodeBangkuBusRow
            R.KodeTipeBus = Dr(0)
            R.KodeBangku = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
            Rows.Add(R)
        End While
        ' Returns True when at least one row was read, and False for an empty result or a
        ' statement that returned no rows.
        If Rows.Count > 0 Then
            AssignResult = True
        Else
            AssignResult = False
        End If
    End Function

    ''' <summary>
    ''' All SQL text lives in these fields. Each returns or echoes the columns in the order
    ''' KodeTipeBus then KodeBangku, which AssignResult and BeginUpdate read by position.
    ''' </summary>
    Private FHelper_KodeBangkuBusSA As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus];"
    Private FHelper_KodeBangkuBusSAF As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE {0};"
    ''' <summary>
    ''' {0} is the filter and {1} the row count, matching the argument order in GetDataFilterTopN.
    ''' </summary>
    Private FHelper_KodeBangkuBusSAFTOPN As String = "SELECT TOP {1} [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE {0};"
    Private FHelper_KodeBangkuBusSK As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus;"
    Private FHelper_KodeBangkuBusI As String = "INSERT INTO [Helper_KodeBangkuBus] ([KodeTipeBus], [KodeBangku]) VALUES (@pKodeTipeBus, @pKodeBangku); SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus;"
    ''' <summary>
    ''' The SELECT precedes the DELETE, so the reader returns the rows about to be removed.
    ''' </summary>
    Private FHelper_KodeBangkuBusD As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus; DELETE FROM [Helper_KodeBangkuBus] WHERE [KodeTipeBus] = @pKodeTipeBus;"
    Private FHelper_KodeBangkuBusDF As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE {0}; DELETE FROM [Helper_KodeBangkuBus] WHERE {0};"
    Private FHelper_KodeBangkuBusT As String = "TRUNCATE TABLE [Helper_KodeBangkuBus];"
    Private FHelper_KodeBangkuBusU As String = "UPDATE [Helper_KodeBangkuBus] SET [KodeTipeBus] = @ppkKodeTipeBus, [KodeBangku] = @pKodeBangku WHERE [KodeTipeBus] = @pkKodeTipeBus; SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE [KodeTipeBus] = @ppkKodeTipeBus;"
    ''' <summary>
    ''' {0} appears in both statements and {1} only in SET; the SELECT comes first, so the echoed
    ''' rows show the pre-update values.
    ''' </summary>
    Private FHelper_KodeBangkuBusUF As String = "SELECT [KodeTipeBus], [KodeBangku] FROM [Helper_KodeBangkuBus] WHERE {0}; UPDATE [Helper_KodeBangkuBus] SET {1} WHERE {0};"
End Class
