Imports System.Data.SqlClient

Public Class ViewSchedulePrice
    ''' <summary>
    ''' Used only when the object is built with the connection-string constructor. Each database
    ''' method then opens a fresh SqlConnection with it and closes that connection before returning.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader on the connection-string path only. With CloseConnection, closing
    ''' the reader also closes the connection, so the explicit Connection.Close that follows does
    ''' nothing more. If this field is changed to another behaviour, that explicit Close still
    ''' releases the connection.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Each method that returns an ExecutionResult stores it here just before returning. It
    ''' therefore reflects the latest call that reached its end, including the inner GetDataByKey
    ''' call made by IsKeyAvailable.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult
    ''' <summary>
    ''' AssignResult clears and refills this list on every read from the database, including the
    ''' reads done after inserts, updates and deletes. Row, RowCount and ViewSchedulePriceDataTable
    ''' read from it.
    ''' </summary>
    Public Rows As New List(Of ViewSchedulePriceRow)
    ''' <summary>
    ''' Holds the values that Update and UpdateNoSelect send as parameters. BeginUpdate overwrites
    ''' it from the database, and callers set its fields before calling Update.
    ''' </summary>
    Public UpdateRow As New ViewSchedulePriceRow
    ''' <summary>
    ''' Staging list read only by BulkInsert. It is not cleared after a bulk insert, so calling
    ''' BulkInsert a second time writes the same rows again.
    ''' </summary>
    Public InsertRow As New List(Of ViewSchedulePriceRow) 'Only used if want to insert lot of data
    ''' <summary>
    ''' When this is set, every command runs on SqlTransObj.SqlCmd and this class never opens or
    ''' closes the connection. The caller owns the connection and the transaction.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Returns the first loaded row. Rows(0) on an empty list throws ArgumentOutOfRangeException,
    ''' so check RowCount or an EMPTY result first.
    ''' </summary>
    Public ReadOnly Property Row As ViewSchedulePriceRow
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
    ''' Builds a new DataTable from the current Rows on every access, so edits to the returned table
    ''' do not flow back into Rows.
    ''' </summary>
    Public ReadOnly Property ViewSchedulePriceDataTable() As DataTable
        Get
            Dim dt As New DataTable("ViewSchedulePrice")
            '****ORIGINAL COLUMNS*****
            dt.Columns.Add("KodePerjalanan", GetType(String))
            dt.Columns.Add("TipeBangku", GetType(String))
            dt.Columns.Add("KodeRute", GetType(String))
            dt.Columns.Add("KodeTipeBus", GetType(String))
            dt.Columns.Add("KodePickup", GetType(String))
            dt.Columns.Add("KodeDestinasi", GetType(String))
            dt.Columns.Add("Harga", GetType(Decimal))

            For Each row As ViewSchedulePriceRow In Rows
                ' New Object(6) has upper bound 6, which gives seven slots, one per column in the
                ' order added above. DataRowCollection.Add places the values by position.
                Dim dr As Object() = New Object(6) {}
                dr(0) = row.KodePerjalanan
                dr(1) = row.TipeBangku
                dr(2) = row.KodeRute
                dr(3) = row.KodeTipeBus
                dr(4) = row.KodePickup
                dr(5) = row.KodeDestinasi
                dr(6) = row.Harga
                dt.Rows.Add(dr)
            Next

            ' The substitution list is private and only PrepareNewColName fills it, so it is
            ' rebuilt here before use.
            PrepareNewColName() 'Column name substitution list prepare
            ' Hands the table and the name pairs to Common.ReplaceColumnName and returns what it
            ' gives back. By the pairs, KodeTipeBus maps to "Kode Tipe Bus" while Harga maps to
            ' itself.
            Return Common.ReplaceColumnName(dt, SubColNameList) 'Replace column name with new name that already stated in SubColNameList
        End Get
    End Property
    ''' <summary>
    ''' Pairs of raw column name and display name, filled by PrepareNewColName and read by
    ''' ViewSchedulePriceDataTable.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)
    Public Sub PrepareNewColName()
        ' Clearing first stops repeated calls from piling up duplicate pairs. After any call the
        ' list holds exactly seven pairs.
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodePerjalanan", "Kode Perjalanan"))
        SubColNameList.Add(New SubsColName("TipeBangku", "Tipe Bangku"))
        SubColNameList.Add(New SubsColName("KodeRute", "Kode Rute"))
        SubColNameList.Add(New SubsColName("KodeTipeBus", "Kode Tipe Bus"))
        SubColNameList.Add(New SubsColName("KodePickup", "Kode Pickup"))
        SubColNameList.Add(New SubsColName("KodeDestinasi", "Kode Destinasi"))
        SubColNameList.Add(New SubsColName("Harga", "Harga"))
    End Sub

    ''' <summary>
    ''' Direct mode: every data method opens and closes its own connection with this string.
    ''' </summary>
    Public Sub New(pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub
    ''' <summary>
    ''' Transaction mode: the object keeps the reference and drives SqlTransObj.SqlCmd, so its
    ''' statements run on whatever connection and transaction that object carries. ConnectionString
    ''' stays empty in this mode.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub
    ''' <summary>
    ''' AssignResult and BeginUpdate read results by ordinal 0 to 6, which follows the column order
    ''' of these SELECTs. Reordering the columns in any statement changes which field receives which
    ''' value.
    ''' </summary>
    Private FViewSchedulePriceSA As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice];"
    ''' <summary>
    ''' {0} receives the caller's predicate verbatim. An empty filter leaves "WHERE ;", so the
    ''' statement fails and the method returns FAILED.
    ''' </summary>
    Private FViewSchedulePriceSAF As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE {0};"
    ''' <summary>
    ''' {0} takes the predicate and {1} the row count. For example, filter "[Harga] &gt; 100000"
    ''' with 5 yields "SELECT TOP 5 ... WHERE [Harga] &gt; 100000;".
    ''' </summary>
    Private FViewSchedulePriceSAFTOPN As String = "SELECT TOP {1} [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE {0};"
    Private FViewSchedulePriceSK As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE ;"
    ''' <summary>
    ''' The trailing SELECT reads the inserted row back by KodePerjalanan, TipeBangku, KodePickup
    ''' and KodeDestinasi so that Insert can load it into Rows. Under standard SQL null comparison,
    ''' a null TipeBangku never matches "=", so in that case the read-back returns nothing.
    ''' </summary>
    Private FViewSchedulePriceI As String = "INSERT INTO [ViewSchedulePrice] ([KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga]) VALUES (@pKodePerjalanan, @pTipeBangku, @pKodeRute, @pKodeTipeBus, @pKodePickup, @pKodeDestinasi, @pHarga); SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE [KodePerjalanan] = @pKodePerjalanan AND [TipeBangku] = @pTipeBangku AND [KodePickup] = @pKodePickup AND [KodeDestinasi] = @pKodeDestinasi;"
    ''' <summary>
    ''' Same insert with no read-back. Its reader has no rows, so Rows ends up empty.
    ''' </summary>
    Private FViewSchedulePriceI_NS As String = "INSERT INTO [ViewSchedulePrice] ([KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga]) VALUES (@pKodePerjalanan, @pTipeBangku, @pKodeRute, @pKodeTipeBus, @pKodePickup, @pKodeDestinasi, @pHarga);"
    Private FViewSchedulePriceD As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE ; DELETE FROM [ViewSchedulePrice] WHERE ;"
    ''' <summary>
    ''' The SELECT runs before the DELETE with the same predicate. Rows therefore receives the
    ''' matching rows as they stood before they were removed.
    ''' </summary>
    Private FViewSchedulePriceDF As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE {0}; DELETE FROM [ViewSchedulePrice] WHERE {0};"
    ''' <summary>
    ''' TRUNCATE returns no result set, so the method using it leaves Rows empty.
    ''' </summary>
    Private FViewSchedulePriceT As String = "TRUNCATE TABLE [ViewSchedulePrice];"
    ''' <summary>
    ''' SET and WHERE share the parameters of the four matching columns, so those four are written
    ''' back with the values they were matched on. Only KodeRute, KodeTipeBus and Harga can actually
    ''' change, and the trailing SELECT then reads the row back.
    ''' </summary>
    Private FViewSchedulePriceU As String = "UPDATE [ViewSchedulePrice] SET [KodePerjalanan] = @pKodePerjalanan, [TipeBangku] = @pTipeBangku, [KodeRute] = @pKodeRute, [KodeTipeBus] = @pKodeTipeBus, [KodePickup] = @pKodePickup, [KodeDestinasi] = @pKodeDestinasi, [Harga] = @pHarga WHERE [KodePerjalanan] = @pKodePerjalanan AND [TipeBangku] = @pTipeBangku AND [KodePickup] = @pKodePickup AND [KodeDestinasi] = @pKodeDestinasi; SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE [KodePerjalanan] = @pKodePerjalanan AND [TipeBangku] = @pTipeBangku AND [KodePickup] = @pKodePickup AND [KodeDestinasi] = @pKodeDestinasi;"
    Private FViewSchedulePriceU_NS As String = "UPDATE [ViewSchedulePrice] SET [KodePerjalanan] = @pKodePerjalanan, [TipeBangku] = @pTipeBangku, [KodeRute] = @pKodeRute, [KodeTipeBus] = @pKodeTipeBus, [KodePickup] = @pKodePickup, [KodeDestinasi] = @pKodeDestinasi, [Harga] = @pHarga WHERE [KodePerjalanan] = @pKodePerjalanan AND [TipeBangku] = @pTipeBangku AND [KodePickup] = @pKodePickup AND [KodeDestinasi] = @pKodeDestinasi;"
    ''' <summary>
    ''' {0} is the predicate and {1} a raw SET list, and the SELECT runs first so Rows gets
    ''' pre-update values. For example, "[KodeRute] = 'R1'" with "[Harga] = 50000" gives "SELECT ...
    ''' WHERE [KodeRute] = 'R1'; UPDATE [ViewSchedulePrice] SET [Harga] = 50000 WHERE [KodeRute] =
    ''' 'R1';".
    ''' </summary>
    Private FViewSchedulePriceUF As String = "SELECT [KodePerjalanan], [TipeBangku], [KodeRute], [KodeTipeBus], [KodePickup], [KodeDestinasi], [Harga] FROM [ViewSchedulePrice] WHERE {0}; UPDATE [ViewSchedulePrice] SET {1} WHERE {0};"
    ''' <summary>
    ''' Loads every row of the table into Rows. The result is EMPTY for zero rows, SUCCESS
    ''' otherwise, and FAILED with the exception message on any error raised inside the Try.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceSA
            ' The connection opens before the Try. A failure to connect therefore escapes as an
            ' exception rather than a FAILED result, and LastExecutionResult keeps its previous
            ' value.
            Cmd.Connection.Open()
        Else
            ' The shared command is reconfigured on every call because earlier calls may have left
            ' a different text or timeout on it.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command keeps parameters from an earlier Insert or Update, and this
                ' SELECT needs none, so they are cleared here.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult clears Rows before reading, so Rows holds only this query's rows. If
            ' the exception hits before this line, Rows keeps whatever an earlier call loaded.
            Result.IsHasResult = AssignResult(Dr)
            ' Closing the reader here frees the connection for the next command on it. On the
            ' direct path with CloseConnection, it also closes the connection.
            Dr.Close()
            Dr = Nothing
            ' The status comes from Rows.Count. That count matches the IsHasResult value returned
            ' by AssignResult from the same rows.
            If Rows.Count = 0 Then
                Result.Result = RESULTTYPE.EMPTY
            Else
                Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            Result.MessageException = ex.Message
            Result.Result = RESULTTYPE.FAILED
        End Try

        ' Dr is still set only when the exception came after the reader opened, because the
        ' success path sets it to Nothing.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only the direct path owns its connection. The transaction path leaves SqlTransObj's
        ' connection open for the caller.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()

        End If
        LastExecutionResult = Result
        Return Result
    End Function
    ''' <summary>
    ''' Runs FViewSchedulePriceSK with no parameters, using the same flow and status rules as
    ''' GetData. Update, UpdateNoSelect and IsKeyAvailable also call it, so those calls replace Rows
    ''' and LastExecutionResult as a side effect.
    ''' </summary>
    Public Function GetDataByKey() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' The filter goes into the SQL verbatim through String.Format on both paths. Callers must pass
    ''' a complete T-SQL predicate, with any string literals already quoted.
    ''' </summary>
    Public Function GetDataFilter(Filter As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FViewSchedulePriceSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FViewSchedulePriceSAF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' NumberOfRows is formatted as an integer after TOP. A value of 0 gives TOP 0, which returns
    ''' no rows and an EMPTY result.
    ''' </summary>
    Public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FViewSchedulePriceSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FViewSchedulePriceSAFTOPN, Filter, NumberOfRows)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' Inserts one row from the seven arguments and loads it into Rows through the trailing SELECT.
    ''' The result is SUCCESS whenever no exception occurs, even if the read-back found nothing, so
    ''' check IsHasResult for that.
    ''' </summary>
    Public Function Insert(pKodePerjalanan As Object, pTipeBangku As Object, pKodeRute As Object, pKodeTipeBus As Object, pKodePickup As Object, pKodeDestinasi As Object, pHarga As Object) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceI
        End If
        Try
            If SqlTransObj Is Nothing Then

                ' Parameters are added in statement order and then addressed by index 0 to 6. Each
                ' Add line must stay paired with its index line.
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                ' IIf turns a Nothing argument into DBNull.Value so the column is written as SQL
                ' NULL. SqlClient treats a parameter whose Value is Nothing as not supplied.
                Cmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                Cmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                Cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                Cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                Cmd.Parameters(5).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                ' Harga is sent as SqlDbType.Decimal. A pHarga value that cannot convert to
                ' Decimal makes execution throw, and the result is FAILED.
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(6).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' Stale parameters from an earlier call on the shared command would otherwise be
                ' sent along with these seven.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' The reader yields the row from the trailing SELECT. AssignResult makes it Rows(0),
            ' which Row then returns.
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
    ''' Uses the same parameter handling as Insert, but the statement returns nothing. On success
    ''' AssignResult only clears Rows, so IsHasResult is False while the result is still SUCCESS.
    ''' </summary>
    Public Function InsertNoSelect(pKodePerjalanan As Object, pTipeBangku As Object, pKodeRute As Object, pKodeTipeBus As Object, pKodePickup As Object, pKodeDestinasi As Object, pHarga As Object) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceI_NS
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceI_NS
        End If
        Try
            If SqlTransObj Is Nothing Then

                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                Cmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                Cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                Cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                Cmd.Parameters(5).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(6).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' Runs FViewSchedulePriceD with no parameters. When no exception occurs the result is SUCCESS,
    ''' and Rows holds whatever the first result set returned.
    ''' </summary>
    Public Function DeleteByKey() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceD
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' Reports SUCCESS even when nothing matched. Since the SELECT runs first, IsHasResult shows
    ''' whether the filter matched any row, and Rows lists those rows.
    ''' </summary>
    Public Function DeleteFilter(Filter As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FViewSchedulePriceDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FViewSchedulePriceDF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Reading and closing the reader lets the batch's DELETE statement run to completion.
            ' The DELETE's row count is not captured.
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
    ''' Empties the table. No result set comes back, so AssignResult just clears Rows, and Row
    ''' cannot be used until the next read.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceT
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' Copies into UpdateRow rather than Rows. Rows is cleared, and if several rows arrive each one
    ''' overwrites UpdateRow, so the last row wins. With no rows the result is EMPTY and UpdateRow
    ''' keeps its earlier values.
    ''' </summary>
    Public Function BeginUpdate() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Clearing Rows here means RowCount is 0 after BeginUpdate, even on success.
            Rows.Clear()
            While Dr.Read
                Result.IsHasResult = True
                UpdateRow.KodePerjalanan = Dr(0)
                ' Only TipeBangku and Harga are null-checked, the same two columns AssignResult
                ' checks.
                UpdateRow.TipeBangku = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
                UpdateRow.KodeRute = Dr(2)
                UpdateRow.KodeTipeBus = Dr(3)
                UpdateRow.KodePickup = Dr(4)
                UpdateRow.KodeDestinasi = Dr(5)
                If Dr.IsDBNull(6) Then
                    UpdateRow.Harga = Nothing
                Else
                    ' CDbl converts the value to Double before storing it, the same as in
                    ' AssignResult.
                    UpdateRow.Harga = CDbl(Dr(6))
                End If
            End While
            Dr.Close()
            Dr = Nothing
            ' IsHasResult turns True once any row is read, and it alone decides SUCCESS versus
            ' EMPTY.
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
    ''' Sends UpdateRow's values through the update statement, whose trailing SELECT reloads the
    ''' matched row into Rows. The result is SUCCESS whenever no exception occurs, even when no row
    ''' matched.
    ''' </summary>
    Public Function Update() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceU
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' On the direct path this first calls GetDataByKey on a separate connection, which
                ' replaces Rows and LastExecutionResult before the update runs. Its result is
                ' discarded, and the transaction path skips the call.
                GetDataByKey()
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                ' Only TipeBangku and Harga are mapped from Nothing to DBNull here. The other five
                ' values are passed exactly as UpdateRow holds them.
                Cmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                Cmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = UpdateRow.KodeRute
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = UpdateRow.KodeTipeBus
                Cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = UpdateRow.KodePickup
                Cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                Cmd.Parameters(5).Value = UpdateRow.KodeDestinasi
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.KodeTipeBus
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = UpdateRow.KodePickup
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = UpdateRow.KodeDestinasi
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult replaces anything GetDataByKey loaded with the rows from the trailing
            ' SELECT.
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
    ''' Same as Update but with no read-back. On success Rows ends up empty and IsHasResult is
    ''' False.
    ''' </summary>
    Public Function UpdateNoSelect() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FViewSchedulePriceU_NS
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FViewSchedulePriceU_NS
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' As in Update, the direct path runs GetDataByKey first and drops its result.
                ' AssignResult below then clears Rows again.
                GetDataByKey()
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                Cmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = UpdateRow.KodeRute
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = UpdateRow.KodeTipeBus
                Cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = UpdateRow.KodePickup
                Cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                Cmd.Parameters(5).Value = UpdateRow.KodeDestinasi
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.KodeTipeBus
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = UpdateRow.KodePickup
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = UpdateRow.KodeDestinasi
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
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
    ''' Both strings are inserted verbatim, so SetValues must be a valid SET list such as "[Harga] =
    ''' 50000". Rows receives the matching rows as they were before the update, and the result is
    ''' SUCCESS even if nothing matched.
    ''' </summary>
    Public Function UpdateFilter(Filter As String, SetValues As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then 'If using direct query without SqlTransObj
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FViewSchedulePriceUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FViewSchedulePriceUF, Filter, SetValues)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Draining and closing the reader lets the UPDATE, the batch's second statement,
            ' complete.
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
    ''' Copies InsertRow into the table with one SqlBulkCopy pass and never reads or changes Rows.
    ''' An empty InsertRow writes nothing and still returns SUCCESS.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim Result As New ExecutionResult
        Try
            ' These columns are untyped, so they default to String. SqlBulkCopy converts values to
            ' the destination types while writing, and a conversion error fails the whole call.
            Dim dt As New DataTable("ViewSchedulePrice")
            ' No ColumnMappings are set, so SqlBulkCopy matches these columns to the destination
            ' by position. Their order must follow the table's column order.
            dt.Columns.Add("KodePerjalanan")
            dt.Columns.Add("TipeBangku")
            dt.Columns.Add("KodeRute")
            dt.Columns.Add("KodeTipeBus")
            dt.Columns.Add("KodePickup")
            dt.Columns.Add("KodeDestinasi")
            dt.Columns.Add("Harga")

            For Each Rw As ViewSchedulePriceRow In InsertRow
                ' RowArray's values fill the seven columns above by position.
                dt.Rows.Add(Rw.RowArray)
            Next

            If SqlTransObj Is Nothing Then
                ' The Using blocks dispose the bulk copy and close the connection even when
                ' WriteToServer throws, and the error then reaches the Catch.
                Using Con As New SqlClient.SqlConnection(ConnectionString)
                    Con.Open()
                    Using s As New SqlClient.SqlBulkCopy(Con)
                        s.DestinationTableName = "ViewSchedulePrice"
                        s.WriteToServer(dt)
                    End Using
                    dt.Dispose()
                    Result.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing SqlTransObj's connection and transaction makes the copied rows commit or
                ' roll back together with that transaction.
                Using s As New SqlClient.SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    s.DestinationTableName = "ViewSchedulePrice"
                    s.WriteToServer(dt)
                End Using
                dt.Dispose()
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
    ''' Returns True when GetDataByKey loaded at least one row. Any exception, including a failure
    ''' to open the connection, gives False. As a side effect, Rows and LastExecutionResult are
    ''' replaced.
    ''' </summary>
    Public Function IsKeyAvailable() As Boolean
        Try
            If GetDataByKey().IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Most methods use this to empty Rows and then turn each reader row into a
    ''' ViewSchedulePriceRow by ordinal 0 to 6. It returns True when at least one row was read.
    ''' Statements with no result set yield nothing, which leaves Rows empty.
    ''' </summary>
    Public Function AssignResult(Dr As SqlDataReader) As Boolean
        Rows.Clear()
        While Dr.Read
            Dim row As New ViewSchedulePriceRow
            row.KodePerjalanan = Dr(0)
            ' Only TipeBangku and Harga are checked for DBNull. The other columns are assigned
            ' straight from the reader.
            row.TipeBangku = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
            row.KodeRute = Dr(2)
            row.KodeTipeBus = Dr(3)
            row.KodePickup = Dr(4)
            row.KodeDestinasi = Dr(5)
            If Dr.IsDBNull(6) Then
                row.Harga = Nothing
            Else
                ' CDbl converts the database value, so a stored 150000.00 becomes the Double
                ' 150000.
                row.Harga = CDbl(Dr(6))
            End If
            Rows.Add(row)
        End While
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
