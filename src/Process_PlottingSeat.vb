Imports System.Data.SqlClient

''' <summary>
''' Wraps the Process_PlottingSeat table, which has the two string columns KodePlotting and
''' NoBangku. Each database method either opens its own connection from ConnectionString or reuses
''' the command of a shared SqlTrans. It then copies any returned rows into Rows and stores its
''' outcome in LastExecutionResult as well as returning it.
''' </summary>
Public Class Process_PlottingSeat
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Applies only to the own-connection path: closing the reader also closes that connection. The
    ''' shared SqlTrans command runs ExecuteReader without it, so its connection stays open for the
    ''' caller.
    ''' </summary>
    Public CommandBehaviour As System.Data.CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Every database method overwrites this before returning, except when Update returns early
    ''' because no keys are set. Read it right after the call you care about.
    ''' </summary>
    Public LastExecutionResult As ExecutionResult = New ExecutionResult()
    ''' <summary>
    ''' Holds the rows from the most recent read. AssignResult replaces the list rather than
    ''' appending to it. BeginUpdate clears it without refilling it, and Truncate leaves it empty.
    ''' </summary>
    Public Rows As List(Of Process_PlottingSeatRow) = New List(Of Process_PlottingSeatRow)
    ''' <summary>
    ''' BeginUpdate fills this with the current values of the chosen row. The caller changes its
    ''' fields, and Update then writes those fields as the row's new KodePlotting and NoBangku.
    ''' </summary>
    Public UpdateRow As Process_PlottingSeatRow = New Process_PlottingSeatRow()
    ''' <summary>
    ''' Staging list read by BulkInsert. Nothing in this class clears it, so rows added here are
    ''' sent again on every BulkInsert call until the caller removes them.
    ''' </summary>
    Public InsertRow As List(Of Process_PlottingSeatRow) = New List(Of Process_PlottingSeatRow)
    Public ReadOnly Property Row() As Process_PlottingSeatRow
        Get
            ' Returns the first loaded row. When Rows is empty, the List indexer throws
            ' ArgumentOutOfRangeException, so check RowCount or the result type first.
            Return (Me.Rows(0))
        End Get
    End Property
    Public ReadOnly Property RowCount() As Integer
        Get
            Return (Me.Rows.Count())
        End Get
    End Property

    ''' <summary>
    ''' Pairs of old and new column names handed to Common.ReplaceColumnName. PrepareNewColName
    ''' rebuilds the list on every read of Process_PlottingSeatDataTable.
    ''' </summary>
    Private SubColNameList As List(Of SubsColName) = New List(Of SubsColName)
    Public ReadOnly Property Process_PlottingSeatDataTable() As DataTable
        Get
            ' Builds a new DataTable from the current contents of Rows on each get. Changes made
            ' to the returned table do not flow back into Rows.
            Dim DT As DataTable = New DataTable("Process_PlottingSeat")
            Dim _Row As DataRow
            DT.Columns.Add("KodePlotting", GetType(System.String))
            DT.Columns.Add("NoBangku", GetType(System.String))
            For Each DataRow As Process_PlottingSeatRow In Me.Rows
                _Row = Nothing
                _Row = DT.NewRow()
                _Row("KodePlotting") = DataRow.KodePlotting
                _Row("NoBangku") = DataRow.NoBangku
                DT.Rows.Add(_Row)
            Next
            ' The name pairs are rebuilt after the table is filled. The property returns whatever
            ' Common.ReplaceColumnName makes of the table and these pairs.
            PrepareNewColName()
            Return (Common.ReplaceColumnName(DT, SubColNameList))
        End Get
    End Property

    Public Sub PrepareNewColName()
        ' Clearing first keeps the list at exactly two pairs. Without it, each read of the
        ' DataTable property would add two more duplicate pairs.
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodePlotting", "Kode Plotting"))
        SubColNameList.Add(New SubsColName("NoBangku", "No Bangku"))
    End Sub

    ''' <summary>
    ''' Stores the key of the row chosen by BeginUpdate. Update uses it to find the old row, and
    ''' returns at once while either key is still Nothing or empty.
    ''' </summary>
    Private pkKodePlotting As String = Nothing
    Private pkNoBangku As String = Nothing
    ''' <summary>
    ''' Set only by the second constructor. When present, every method runs on its SqlCmd, and
    ''' BulkInsert uses its SqlCon and SqlTrn, instead of opening a connection. Opening, committing
    ''' and closing that connection is left to the caller.
    ''' </summary>
    Private SqlTransObj As SqlTrans

    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' Only the reference is stored, and ConnectionString stays empty. Every method must therefore
    ''' take the SqlTrans branch when an object is built this way.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

    Private FProcess_PlottingSeatSA As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat];"

    ''' <summary>
    ''' Select all records.
    ''' </summary> 
    Public Function GetData() As ExecutionResult
        ' The other query methods follow this same pattern: choose a command, run it, load Rows
        ' through AssignResult, set the result type, then release only what this call opened.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        ' On the shared command, CommandText and parameters are overwritten on each call. A reader
        ' from an earlier call on the same SqlTrans must be closed before another method runs.
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatSA
            ' Open is outside the Try. A connection failure is thrown to the caller instead of
            ' being reported as RESULTTYPE.FAILED.
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatSA
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' Removes parameters left on the shared command by an earlier parameterised call,
                ' so they are not sent with this unparameterised statement.
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' AssignResult replaces Rows with the rows read and reports whether there were any.
            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            ' Setting the reader to Nothing after closing it tells the cleanup below that it has
            ' already been closed.
            Dr = Nothing

            ' A query that runs but matches nothing is EMPTY rather than SUCCESS. For example, an
            ' empty table gives Rows.Count = 0 and therefore EMPTY.
            If (Me.Rows.Count = 0) Then
                ExecResult.Result = RESULTTYPE.EMPTY
            Else
                ExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch Ex As Exception
            ' Errors raised while executing or reading are not rethrown. The caller sees them only
            ' through Result = FAILED and MessageException.
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        ' Reached with a live reader only when the Try failed after ExecuteReader returned.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only a connection opened by this call is closed and disposed. The shared SqlTrans
        ' command is left untouched for later calls in the same transaction.
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    Private FProcess_PlottingSeatSK As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE [KodePlotting] = @pKodePlotting AND [NoBangku] = @pNoBangku;"

    ''' <summary>
    ''' Select record based on primary key(s)
    ''' </summary> 
    Public Function GetDataByKey(ByVal pKodePlotting As String, ByVal pNoBangku As String) As ExecutionResult
        ' Reads the single row whose KodePlotting and NoBangku both equal the given values. Like
        ' GetData, it returns EMPTY when no row matches.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatSK
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatSK
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                ' The key values are bound as VarChar parameters. Parameters(0) and Parameters(1)
                ' refer to them by the order in which they were added, so the two Add calls must
                ' stay in this order.
                Cmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePlotting
                Cmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = pNoBangku
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(0).Value = pKodePlotting
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(1).Value = pNoBangku
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If (Me.Rows.Count = 0) Then
                ExecResult.Result = RESULTTYPE.EMPTY
            Else
                ExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' {0} receives the caller's Filter text unchanged through String.Format. Filter must be a
    ''' complete SQL predicate, for example "[NoBangku] = 'A1'" or "1=1" to match every row.
    ''' </summary>
    Private FProcess_PlottingSeatSAF As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE {0};"

    ''' <summary>
    ''' Select records based on specific filter/criteria(s)
    ''' Concatenate with 'Filter' string.
    ''' </summary> 
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' Neither method quotes or checks the filter text. Any literal values inside it must
            ' already be written as valid SQL by the caller.
            Cmd.CommandText = String.Format(FProcess_PlottingSeatSAF, Filter)
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSeatSAF, Filter)
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If (Me.Rows.Count = 0) Then
                ExecResult.Result = RESULTTYPE.EMPTY
            Else
                ExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' {0} is the filter and {1} the row count. Filter "1=1" with NumberOfRows 5 gives "SELECT TOP
    ''' 5 ... WHERE 1=1;". There is no ORDER BY, so SQL Server does not define which matching rows
    ''' are returned.
    ''' </summary>
    Private FProcess_PlottingSeatSAFTOPN As String = "SELECT TOP {1} [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE {0};"

    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        ' Works like GetDataFilter, except that at most NumberOfRows rows are loaded into Rows.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FProcess_PlottingSeatSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSeatSAFTOPN, Filter, NumberOfRows)
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If (Me.Rows.Count = 0) Then
                ExecResult.Result = RESULTTYPE.EMPTY
            Else
                ExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' The INSERT is followed by a SELECT of the same key, so after a successful insert Rows holds
    ''' the newly inserted row and IsHasResult is True.
    ''' </summary>
    Private FProcess_PlottingSeatI As String = "INSERT INTO [Process_PlottingSeat] ([KodePlotting], [NoBangku]) VALUES (@pKodePlotting, @pNoBangku); SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE [KodePlotting] = @pKodePlotting AND [NoBangku] = @pNoBangku;"

    ''' <summary>
    ''' Insert a record into the database.
    ''' </summary> 
    Public Function Insert(ByVal pKodePlotting As Object, ByVal pNoBangku As Object) As ExecutionResult
        ' The arguments are typed Object, so a caller can pass Nothing to store a database NULL in
        ' either column.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatI
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatI
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Cmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                ' IIf turns Nothing into DBNull.Value. Leaving Nothing as the parameter value
                ' would not send a NULL.
                Cmd.Parameters(0).Value = IIf(pKodePlotting Is Nothing, DBNull.Value, pKodePlotting)
                Cmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pNoBangku Is Nothing, DBNull.Value, pNoBangku)

                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodePlotting Is Nothing, DBNull.Value, pKodePlotting)
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pNoBangku Is Nothing, DBNull.Value, pNoBangku)

                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ' Reports SUCCESS once the batch has run and been read. An insert that the database
            ' rejects, for example because of a constraint, raises an exception and is reported as
            ' FAILED instead.
            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' The SELECT runs before the DELETE, so the result set read by AssignResult shows the matching
    ''' rows as they were just before they were removed.
    ''' </summary>
    Private FProcess_PlottingSeatD As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE [KodePlotting] = @pKodePlotting AND [NoBangku] = @pNoBangku; DELETE FROM [Process_PlottingSeat] WHERE [KodePlotting] = @pKodePlotting AND [NoBangku] = @pNoBangku;"

    ''' <summary>
    ''' Delete a record from the database by searching its primary key(s).
    ''' </summary> 
    Public Function DeleteByKey(ByVal pKodePlotting As String, ByVal pNoBangku As String) As ExecutionResult
        ' Deletes by both key columns. Afterwards, Rows holds the deleted row, if one was found.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatD
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatD
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Cmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePlotting
                Cmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = pNoBangku

                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(0).Value = pKodePlotting
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(1).Value = pNoBangku

                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ' SUCCESS does not mean a row was deleted. Check IsHasResult: it is False when no row
            ' matched the key.
            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' The same {0} predicate is placed in both statements, so the rows returned are exactly the
    ''' ones the DELETE removes.
    ''' </summary>
    Private FProcess_PlottingSeatDF As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE {0}; DELETE FROM [Process_PlottingSeat] WHERE {0};"

    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' Filter is inserted as raw SQL text, as in GetDataFilter.
            Cmd.CommandText = String.Format(FProcess_PlottingSeatDF, Filter)
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSeatDF, Filter)
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' TRUNCATE returns no rows. After a successful call, Rows is empty and IsHasResult is False.
    ''' </summary>
    Private FProcess_PlottingSeatT As String = "TRUNCATE TABLE [Process_PlottingSeat];"

    Public Function Truncate() As ExecutionResult
        ' Removes all rows in the table. A run on the shared command takes part in that
        ' transaction.
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatT
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatT
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    Private FProcess_PlottingSeatU As String = "UPDATE [Process_PlottingSeat] SET [KodePlotting] = @ppkKodePlotting, [NoBangku] = @ppkNoBangku WHERE [KodePlotting] = @pkKodePlotting AND [NoBangku] = @pkNoBangku; SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE [KodePlotting] = @ppkKodePlotting AND [NoBangku] = @ppkNoBangku;"

    ''' <summary>
    ''' Get a single row to be updated into UpdateRow and keep
    ''' its key(s) for a following Update().
    ''' </summary> 
    Public Function BeginUpdate(ByVal pKodePlotting As String, ByVal pNoBangku As String) As ExecutionResult
        ' The keys are stored before the query runs. A later Update therefore targets them even
        ' when this lookup fails or finds no row.
        Me.pkKodePlotting = pKodePlotting
        Me.pkNoBangku = pNoBangku
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatSK
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatSK
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Cmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePlotting
                Cmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = pNoBangku

                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(0).Value = pKodePlotting
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(1).Value = pNoBangku

                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows is emptied but not refilled here. The fetched values go only into UpdateRow.
            Me.Rows.Clear()

            ' When more than one row is read, each one overwrites UpdateRow, so the last row read
            ' wins.
            While (Dr.Read())
                ExecResult.IsHasResult = True
                ' CStr throws InvalidCastException on a NULL column value. The Catch then reports
                ' FAILED, and UpdateRow may be left partly filled.
                Me.UpdateRow.KodePlotting = CStr(Dr.Item(0))
                Me.UpdateRow.NoBangku = CStr(Dr.Item(1))
            End While
            Dr.Close()
            Dr = Nothing

            ' Uses IsHasResult rather than Rows.Count, because Rows was deliberately left empty
            ' above.
            ExecResult.Result = If(ExecResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' Update a record into the database using its key(s). 
    ''' This method can only be called after calling BeginUpdate().
    ''' </summary> 
    Public Function Update() As ExecutionResult
        ' In Visual Basic, comparing a String with Nothing using = is True for both Nothing and
        ' "". Either an unset key or an empty key stops Update before it touches the database or
        ' LastExecutionResult.
        If Me.pkKodePlotting = Nothing Then
            Return New ExecutionResult()
        End If
        If Me.pkNoBangku = Nothing Then
            Return New ExecutionResult()
        End If
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_PlottingSeatU
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = FProcess_PlottingSeatU
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                ' This runs on its own separate connection. It reloads Rows with the pre-update
                ' row and overwrites LastExecutionResult, but both are replaced again before
                ' Update returns.
                GetDataByKey(Me.pkKodePlotting, Me.pkNoBangku)

                ' The parameters are indexed by the order in which they were added: 0 and 1 are
                ' the old key, 2 and 3 the new values.
                Cmd.Parameters.Add("@pkKodePlotting", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = Me.pkKodePlotting
                Cmd.Parameters.Add("@pkNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = Me.pkNoBangku
                Cmd.Parameters.Add("@ppkKodePlotting", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = Me.UpdateRow.KodePlotting
                Cmd.Parameters.Add("@ppkNoBangku", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = Me.UpdateRow.NoBangku

                ' Example: BeginUpdate("P1","A1"), then UpdateRow.NoBangku = "A2", then Update.
                ' This runs "SET [KodePlotting]='P1', [NoBangku]='A2' WHERE [KodePlotting]='P1'
                ' AND [NoBangku]='A1'", then selects the row ('P1','A2').
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pkKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(0).Value = Me.pkKodePlotting
                Me.SqlTransObj.SqlCmd.Parameters.Add("@pkNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(1).Value = Me.pkNoBangku
                Me.SqlTransObj.SqlCmd.Parameters.Add("@ppkKodePlotting", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(2).Value = Me.UpdateRow.KodePlotting
                Me.SqlTransObj.SqlCmd.Parameters.Add("@ppkNoBangku", SqlDbType.VarChar)
                Me.SqlTransObj.SqlCmd.Parameters(3).Value = Me.UpdateRow.NoBangku

                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ' SUCCESS is reported even when no row had the old key. The stored keys are not
            ' refreshed afterwards, so call BeginUpdate with the new key before updating the same
            ' row again.
            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' {0} is the predicate and {1} the raw SET list, for example "[NoBangku] = 'B1'". The SELECT
    ''' runs first, so Rows holds the matching rows with their values from before the update.
    ''' </summary>
    Private FProcess_PlottingSeatUF As String = "SELECT [KodePlotting], [NoBangku] FROM [Process_PlottingSeat] WHERE {0}; UPDATE [Process_PlottingSeat] SET {1} WHERE {0};"

    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim ExecResult As ExecutionResult = New ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If (Me.SqlTransObj Is Nothing) Then
            Cmd = New SqlCommand()
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' Both strings are inserted as SQL text without quoting. SetValues must be a valid
            ' comma-separated list of assignments.
            Cmd.CommandText = String.Format(FProcess_PlottingSeatUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            Me.SqlTransObj.SqlCmd.CommandType = CommandType.Text
            Me.SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            Me.SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_PlottingSeatUF, Filter, SetValues)
        End If

        Try
            If (Me.SqlTransObj Is Nothing) Then
                Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
            Else
                Me.SqlTransObj.SqlCmd.Parameters.Clear()

                Dr = Me.SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ExecResult.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ExecResult.Result = RESULTTYPE.SUCCESS
        Catch Ex As Exception
            ExecResult.MessageException = Ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If (Me.SqlTransObj Is Nothing) Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' Sends every row in InsertRow to the table in a single SqlBulkCopy. Rows and IsHasResult are
    ''' left unchanged.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim ExecResult As ExecutionResult = New ExecutionResult()

        Try
            Dim DT As New DataTable("Process_PlottingSeat")
            ' The columns are added in table order. With no ColumnMappings set, SqlBulkCopy
            ' matches them to the destination columns by position.
            DT.Columns.Add("KodePlotting")
            DT.Columns.Add("NoBangku")

            For Each Row As Process_PlottingSeatRow In InsertRow
                ' Each RowArray fills the DataRow's columns by position, so its first item must be
                ' KodePlotting and its second NoBangku.
                DT.Rows.Add(Row.RowArray)
            Next

            If (Me.SqlTransObj Is Nothing) Then
                Using SqlCon As SqlConnection = New SqlConnection(ConnectionString)
                    SqlCon.Open()
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SqlCon)
                        bulkCopy.DestinationTableName = "Process_PlottingSeat"
                        ' When InsertRow is empty, zero rows are written and the result is still
                        ' SUCCESS.
                        bulkCopy.WriteToServer(DT)
                    End Using
                    DT.Dispose()
                    ExecResult.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' This overload joins the caller's connection and transaction, so the copied rows
                ' commit or roll back together with the other work done through the same SqlTrans.
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(Me.SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, Me.SqlTransObj.SqlTrn)
                    bulkCopy.DestinationTableName = "Process_PlottingSeat"
                    bulkCopy.WriteToServer(DT)
                End Using
                DT.Dispose()
                ExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            ExecResult.MessageException = ex.Message
            ExecResult.Result = RESULTTYPE.FAILED
        End Try

        Me.LastExecutionResult = ExecResult
        Return ExecResult
    End Function

    ''' <summary>
    ''' Check whether primary key(s) are already exist.
    ''' </summary> 
    Public Function IsKeyAvailable(ByVal pKodePlotting As String, ByVal pNoBangku As String) As Boolean
        ' Returns True when a row with both key values already exists. As a side effect, the call
        ' replaces Rows and LastExecutionResult.
        Try
            ' GetDataByKey catches its own query errors. A failed lookup therefore returns here
            ' through IsHasResult rather than reaching the Catch below.
            If (Me.GetDataByKey(pKodePlotting, pNoBangku).IsHasResult) Then
                Return True
            Else
                Return False
            End If
        Catch pEx As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Assign SQLDataReader object to List of Rows.
    ''' </summary> 
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        ' Clearing first makes each call replace Rows rather than add to it. Only the reader's
        ' current result set is read, which is the first SELECT in each batch.
        Me.Rows.Clear()

        While (Dr.Read())
            Dim Row As Process_PlottingSeatRow = New Process_PlottingSeatRow()
            ' The columns are read by position, so each SELECT above must list KodePlotting first
            ' and NoBangku second. A NULL in either column makes CStr throw, and the calling
            ' method reports FAILED.
            Row.KodePlotting = CStr(Dr.Item(0))
            Row.NoBangku = CStr(Dr.Item(1))
            Me.Rows.Add(Row)
        End While

        ' Callers use this as IsHasResult. For example, a read that loads two rows returns True,
        ' and one that loads none returns False.
        If (Me.Rows.Count > 0) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
