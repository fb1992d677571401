Imports System.Data.SqlClient

''' <summary>
''' Table gateway for [Administration_Bus]. Each data method builds one SQL batch and runs it either
''' on its own short-lived connection or on the shared command of a SqlTrans. It copies any returned
''' rows into Rows, or into UpdateRow for BeginUpdate. Outcomes are reported through ExecutionResult
''' rather than by throwing, with the exceptions noted below. The edit sequence is BeginUpdate, then
''' changes to UpdateRow, then Update; bulk loads fill InsertRow and then call BulkInsert.
''' </summary>
Public Class Administration_Bus
    ''' <summary>
    ''' Used only when no SqlTrans was passed to the constructor. In that mode every call opens and
    ''' closes a fresh SqlConnection built from this string.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader only on the own-connection path. With CloseConnection, closing the
    ''' reader also closes its connection, so the explicit Connection.Close afterwards finds it
    ''' already closed, which SqlConnection accepts without error.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Holds the same object the last completed data method returned, so callers can inspect Result
    ''' and MessageException afterwards. Update's early return, taken when no key has been stored,
    ''' leaves it untouched.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult
    ''' <summary>
    ''' Replaced, never appended to. AssignResult clears it before reading, and BeginUpdate clears
    ''' it without refilling it.
    ''' </summary>
    Public Rows As New List(Of Administration_BusRow)
    ''' <summary>
    ''' Filled by BeginUpdate and read by Update to build every SET value. It is the same instance
    ''' across calls, so if BeginUpdate finds no row it keeps whatever values it held before.
    ''' </summary>
    Public UpdateRow As New Administration_BusRow
    ''' <summary>
    ''' Rows queued for BulkInsert. BulkInsert reads them but does not clear the list, so a second
    ''' call writes the same rows again.
    ''' </summary>
    Public InsertRow As New List(Of Administration_BusRow)
    ''' <summary>
    ''' Pairs of column name and display header, rebuilt by PrepareNewColName and handed to
    ''' Common.ReplaceColumnName by Administration_BusDataTable.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)
    ''' <summary>
    ''' When set, every command runs on SqlTransObj.SqlCmd and BulkInsert uses its SqlCon and
    ''' SqlTrn. In that mode this class never opens or closes a connection; that is left to whoever
    ''' owns the SqlTrans.
    ''' </summary>
    Private SqlTransObj As SqlTrans

    ''' <summary>
    ''' Shortcut for the first loaded row. Rows is a List, so reading this after a query that
    ''' returned nothing throws ArgumentOutOfRangeException; check RowCount or Result first.
    ''' </summary>
    Public ReadOnly Property Row() As Administration_BusRow
        Get
            Return Rows(0)
        End Get
    End Property

    ''' <summary>
    ''' Count from the last load into Rows. It is 0 after BeginUpdate, which clears Rows.
    ''' </summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a new typed DataTable from the current Rows on every read, so later changes to Rows
    ''' appear the next time it is read. The column list here and the argument order in DT.Rows.Add
    ''' below must stay in step, because Add fills columns by position.
    ''' </summary>
    Public ReadOnly Property Administration_BusDataTable() As DataTable
        Get
            Dim DT As New DataTable("Administration_Bus")
            DT.Columns.Add("KodeBus", GetType(String))
            DT.Columns.Add("KodeTipeBus", GetType(String))
            DT.Columns.Add("NoPlatKendaraan", GetType(String))
            DT.Columns.Add("TanggalBeli", GetType(Date))
            DT.Columns.Add("KapasitasPenumpang", GetType(Integer))
            DT.Columns.Add("KapasitasBagasi", GetType(Integer))
            DT.Columns.Add("Merk", GetType(String))
            DT.Columns.Add("HakKepemilikan", GetType(String))
            DT.Columns.Add("TanggalSTNK", GetType(Date))
            DT.Columns.Add("Status", GetType(String))
            DT.Columns.Add("CB", GetType(String))
            DT.Columns.Add("CO", GetType(Date))
            DT.Columns.Add("MB", GetType(String))
            DT.Columns.Add("MO", GetType(Date))
            DT.Columns.Add("KilometerAkhir", GetType(Integer))
            For Each R As Administration_BusRow In Rows
                DT.Rows.Add(R.KodeBus, R.KodeTipeBus, R.NoPlatKendaraan, R.TanggalBeli, R.KapasitasPenumpang, R.KapasitasBagasi, R.Merk, R.HakKepemilikan, R.TanggalSTNK, R.Status, R.CB, R.CO, R.MB, R.MO, R.KilometerAkhir)
            Next
            ' The pair list is rebuilt just before the rename, so repeated reads do not pile up
            ' duplicate pairs in SubColNameList.
            PrepareNewColName()
            Return Common.ReplaceColumnName(DT, SubColNameList)
        End Get
    End Property

    ''' <summary>
    ''' Each pair gives a column name as created by Administration_BusDataTable and the header text
    ''' to use for it. Clearing first keeps the list at exactly fifteen pairs however often this is
    ''' called.
    ''' </summary>
    Public Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodeBus", "Kode Bus"))
        SubColNameList.Add(New SubsColName("KodeTipeBus", "Kode Tipe Bus"))
        SubColNameList.Add(New SubsColName("NoPlatKendaraan", "No Plat Kendaraan"))
        SubColNameList.Add(New SubsColName("TanggalBeli", "Tanggal Beli"))
        SubColNameList.Add(New SubsColName("KapasitasPenumpang", "Kapasitas Penumpang"))
        SubColNameList.Add(New SubsColName("KapasitasBagasi", "Kapasitas Bagasi"))
        SubColNameList.Add(New SubsColName("Merk", "Merk"))
        SubColNameList.Add(New SubsColName("HakKepemilikan", "Hak Kepemilikan"))
        SubColNameList.Add(New SubsColName("TanggalSTNK", "Tanggal S T N K"))
        SubColNameList.Add(New SubsColName("Status", "Status"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
        SubColNameList.Add(New SubsColName("KilometerAkhir", "Kilometer Akhir"))
    End Sub

    ''' <summary>
    ''' Own-connection mode. SqlTransObj stays Nothing, so each method opens its own connection from
    ''' pConnectionString.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' Transaction mode. ConnectionString stays empty and every command goes through the given
    ''' SqlTrans, so several calls, even across instances, can share one connection and transaction.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

    ''' <summary>
    ''' Key remembered by BeginUpdate and used by Update in its WHERE clause. VB compares a String
    ''' to Nothing as if it were "", so Update treats an unset key and an empty-string key the same
    ''' way, as no row selected.
    ''' </summary>
    Dim pkKodeBus As String = Nothing
    ''' <summary>
    ''' Every SELECT template lists the fifteen columns in the same order. AssignResult and
    ''' BeginUpdate read them by ordinal 0 to 14, so a column added or moved here must be matched
    ''' there.
    ''' </summary>
    Dim FAdministration_BusSA As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus];"
    ''' <summary>
    ''' {0} receives the caller's Filter text verbatim as the WHERE condition. For example, Filter
    ''' "[Status] = 'X'" yields "... WHERE [Status] = 'X';". An empty Filter leaves "WHERE ;", which
    ''' the server rejects, so the call ends as FAILED.
    ''' </summary>
    Dim FAdministration_BusSAF As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE {0};"
    ''' <summary>
    ''' {1} is the row limit and {0} the filter. There is no ORDER BY, so SQL Server may return any
    ''' qualifying rows up to the limit.
    ''' </summary>
    Dim FAdministration_BusSAFTOPN As String = "SELECT TOP {1} [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE {0};"
    Dim FAdministration_BusSK As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE [KodeBus] = @pKodeBus;"
    ''' <summary>
    ''' The trailing SELECT reads the inserted row back by its key, so after Insert, Rows holds the
    ''' row as the database stored it.
    ''' </summary>
    Dim FAdministration_BusI As String = "INSERT INTO [Administration_Bus] ([KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir]) VALUES (@pKodeBus, @pKodeTipeBus, @pNoPlatKendaraan, @pTanggalBeli, @pKapasitasPenumpang, @pKapasitasBagasi, @pMerk, @pHakKepemilikan, @pTanggalSTNK, @pStatus, @pCB, @pCO, @pMB, @pMO, @pKilometerAkhir); SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE [KodeBus] = @pKodeBus;"
    ''' <summary>
    ''' The SELECT runs before the DELETE in the same batch, so Rows ends up holding the row that
    ''' was removed.
    ''' </summary>
    Dim FAdministration_BusD As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE [KodeBus] = @pKodeBus; DELETE FROM [Administration_Bus] WHERE [KodeBus] = @pKodeBus;"
    ''' <summary>
    ''' {0} appears twice, so one condition both captures the rows into Rows and deletes them.
    ''' </summary>
    Dim FAdministration_BusDF As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE {0}; DELETE FROM [Administration_Bus] WHERE {0};"
    ''' <summary>
    ''' TRUNCATE returns no result set, so the reader opened on it yields no rows and Rows comes
    ''' back empty.
    ''' </summary>
    Dim FAdministration_BusT As String = "TRUNCATE TABLE [Administration_Bus];"
    Dim FAdministration_BusU As String = "UPDATE [Administration_Bus] SET [KodeBus] = @ppkKodeBus, [KodeTipeBus] = @pKodeTipeBus, [NoPlatKendaraan] = @pNoPlatKendaraan, [TanggalBeli] = @pTanggalBeli, [KapasitasPenumpang] = @pKapasitasPenumpang, [KapasitasBagasi] = @pKapasitasBagasi, [Merk] = @pMerk, [HakKepemilikan] = @pHakKepemilikan, [TanggalSTNK] = @pTanggalSTNK, [Status] = @pStatus, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO, [KilometerAkhir] = @pKilometerAkhir WHERE [KodeBus] = @pkKodeBus; SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE [KodeBus] = @ppkKodeBus;"
    ''' <summary>
    ''' The SELECT comes first, so Rows receives the values as they were before the update. {1} is a
    ''' raw SET list such as "[Status] = 'X', [MB] = 'Y'", and {0} is used for both statements.
    ''' </summary>
    Dim FAdministration_BusUF As String = "SELECT [KodeBus], [KodeTipeBus], [NoPlatKendaraan], [TanggalBeli], [KapasitasPenumpang], [KapasitasBagasi], [Merk], [HakKepemilikan], [TanggalSTNK], [Status], [CB], [CO], [MB], [MO], [KilometerAkhir] FROM [Administration_Bus] WHERE {0}; UPDATE [Administration_Bus] SET {1} WHERE {0};"


    ''' <summary>
    ''' Loads the whole table into Rows. Result is EMPTY for zero rows and SUCCESS otherwise; it is
    ''' FAILED, with MessageException set, when execution or reading throws.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        ' The mode is chosen per call from SqlTransObj. Nothing means build, open and later
        ' dispose a private command and connection; otherwise the SqlTrans command is reused, and
        ' its connection and transaction belong to the caller.
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusSA
            ' The connection is opened before the Try, so a failure to connect reaches the caller
            ' as an exception rather than as a FAILED result. Every own-connection method here
            ' follows the same order.
            Cmd.Connection.Open()
        Else
            ' The shared command keeps whatever text, timeout and parameters the previous call
            ' left on it, which is why each method resets the text and timeout before use.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' Clears parameters left on the shared command by the previous call. Without this,
                ' a keyless query would still carry them, and a keyed one would add a second
                ' parameter with the same name.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' AssignResult replaces Rows and reports whether any row was read. The reader is then
            ' closed and set to Nothing so the cleanup below does not close it again.
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            ' EMPTY is a normal outcome, distinct from FAILED, and tells the caller that Row would
            ' throw.
            If Rows.Count = 0 Then
                methodResult.Result = RESULTTYPE.EMPTY
            Else
                methodResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        ' A reader is still open here only when an exception interrupted reading. Closing it frees
        ' the connection, or the shared command, for the next call.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only a connection this method opened is closed. In transaction mode the connection must
        ' stay open for later commands.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        ' Stored even on failure, so the last outcome can be read later.
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Loads the rows whose [KodeBus] equals pKodeBus into Rows, using the same
    ''' EMPTY/SUCCESS/FAILED rules as GetData. Update and IsKeyAvailable both call it, so they
    ''' overwrite Rows and LastExecutionResult as a side effect.
    ''' </summary>
    Public Function GetDataByKey(ByVal pKodeBus As String) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' The key travels as a VarChar parameter rather than being pasted into the SQL
                ' text, unlike the Filter methods.
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                methodResult.Result = RESULTTYPE.EMPTY
            Else
                methodResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Like GetData but restricted by Filter, which is placed into the SQL text exactly as written.
    ''' Quoting any literals inside it is up to the caller.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' String.Format parses only the template for placeholders, so braces inside Filter are
            ' copied through unchanged.
            Cmd.CommandText = String.Format(FAdministration_BusSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_BusSAF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                methodResult.Result = RESULTTYPE.EMPTY
            Else
                methodResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Example: Filter "[KapasitasPenumpang] &gt; 40" and NumberOfRows 5 give "SELECT TOP 5 ...
    ''' WHERE [KapasitasPenumpang] &gt; 40;". NumberOfRows 0 returns no rows and EMPTY; a negative
    ''' value makes SQL Server reject the statement, so the result is FAILED.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FAdministration_BusSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_BusSAFTOPN, Filter, NumberOfRows)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            If Rows.Count = 0 Then
                methodResult.Result = RESULTTYPE.EMPTY
            Else
                methodResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Inserts one row and reads it back into Rows. Every argument is an Object, so any column can
    ''' be given as Nothing, which is sent as DBNull. Result is SUCCESS whenever the batch runs
    ''' without an exception, and IsHasResult tells whether the read-back found the row.
    ''' </summary>
    Public Function Insert(ByVal pKodeBus As Object, ByVal pKodeTipeBus As Object, ByVal pNoPlatKendaraan As Object, ByVal pTanggalBeli As Object, ByVal pKapasitasPenumpang As Object, ByVal pKapasitasBagasi As Object, ByVal pMerk As Object, ByVal pHakKepemilikan As Object, ByVal pTanggalSTNK As Object, ByVal pStatus As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object, ByVal pKilometerAkhir As Object) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusI
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' Each parameter's SqlDbType decides how its Object value is converted at
                ' execution. A value that cannot be converted, such as unparseable text for a
                ' DateTime or Int column, makes ExecuteReader throw, and Result becomes FAILED.
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                Cmd.Parameters.Add("@pNoPlatKendaraan", SqlDbType.VarChar).Value = IIf(pNoPlatKendaraan Is Nothing, DBNull.Value, pNoPlatKendaraan)
                Cmd.Parameters.Add("@pTanggalBeli", SqlDbType.DateTime).Value = IIf(pTanggalBeli Is Nothing, DBNull.Value, pTanggalBeli)
                Cmd.Parameters.Add("@pKapasitasPenumpang", SqlDbType.Int).Value = IIf(pKapasitasPenumpang Is Nothing, DBNull.Value, pKapasitasPenumpang)
                Cmd.Parameters.Add("@pKapasitasBagasi", SqlDbType.Int).Value = IIf(pKapasitasBagasi Is Nothing, DBNull.Value, pKapasitasBagasi)
                Cmd.Parameters.Add("@pMerk", SqlDbType.VarChar).Value = IIf(pMerk Is Nothing, DBNull.Value, pMerk)
                Cmd.Parameters.Add("@pHakKepemilikan", SqlDbType.VarChar).Value = IIf(pHakKepemilikan Is Nothing, DBNull.Value, pHakKepemilikan)
                Cmd.Parameters.Add("@pTanggalSTNK", SqlDbType.DateTime).Value = IIf(pTanggalSTNK Is Nothing, DBNull.Value, pTanggalSTNK)
                Cmd.Parameters.Add("@pStatus", SqlDbType.VarChar).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                Cmd.Parameters.Add("@pKilometerAkhir", SqlDbType.Int).Value = IIf(pKilometerAkhir Is Nothing, DBNull.Value, pKilometerAkhir)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The transaction branch sends the same fifteen parameters on the shared command,
                ' after clearing the previous call's parameters.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pNoPlatKendaraan", SqlDbType.VarChar).Value = IIf(pNoPlatKendaraan Is Nothing, DBNull.Value, pNoPlatKendaraan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalBeli", SqlDbType.DateTime).Value = IIf(pTanggalBeli Is Nothing, DBNull.Value, pTanggalBeli)
                SqlTransObj.SqlCmd.Parameters.Add("@pKapasitasPenumpang", SqlDbType.Int).Value = IIf(pKapasitasPenumpang Is Nothing, DBNull.Value, pKapasitasPenumpang)
                SqlTransObj.SqlCmd.Parameters.Add("@pKapasitasBagasi", SqlDbType.Int).Value = IIf(pKapasitasBagasi Is Nothing, DBNull.Value, pKapasitasBagasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pMerk", SqlDbType.VarChar).Value = IIf(pMerk Is Nothing, DBNull.Value, pMerk)
                SqlTransObj.SqlCmd.Parameters.Add("@pHakKepemilikan", SqlDbType.VarChar).Value = IIf(pHakKepemilikan Is Nothing, DBNull.Value, pHakKepemilikan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalSTNK", SqlDbType.DateTime).Value = IIf(pTanggalSTNK Is Nothing, DBNull.Value, pTanggalSTNK)
                SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                SqlTransObj.SqlCmd.Parameters.Add("@pKilometerAkhir", SqlDbType.Int).Value = IIf(pKilometerAkhir Is Nothing, DBNull.Value, pKilometerAkhir)
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' Result does not depend on the row count; only an exception makes it FAILED.
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            methodResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Deletes the row with this key after copying it into Rows. IsHasResult is True only when such
    ''' a row existed, while Result is SUCCESS even when nothing matched.
    ''' </summary>
    Public Function DeleteByKey(ByVal pKodeBus As String) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusD
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            methodResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Deletes every row matching Filter after loading those rows into Rows, so callers can see
    ''' what was removed. Filter is inserted into both statements as written.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' Both {0} placeholders receive the same Filter text.
            Cmd.CommandText = String.Format(FAdministration_BusDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_BusDF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            methodResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Empties the table. Result is SUCCESS on any run without an exception. IsHasResult is False
    ''' because the batch returns no rows, and AssignResult leaves Rows empty.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusT
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            methodResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Loads the row for pKodeBus into UpdateRow rather than Rows, and remembers the key for
    ''' Update. The key is stored before the query runs, so it is set even when the row is missing
    ''' or the query fails.
    ''' </summary>
    Public Function BeginUpdate(ByVal pKodeBus As String) As ExecutionResult
        pkKodeBus = pKodeBus
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FAdministration_BusSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_BusSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar).Value = pKodeBus
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' Rows is emptied here but not refilled, so after BeginUpdate, RowCount is 0 and Row
            ' throws even when the row was found.
            Rows.Clear()
            Do While Dr.Read()
                methodResult.IsHasResult = True
                ' KodeBus, CB and CO are copied as read, with no DBNull check. Every other column
                ' maps NULL to Nothing, or to 0 for the three integer columns.
                UpdateRow.KodeBus = Dr(0)
                UpdateRow.KodeTipeBus = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
                UpdateRow.NoPlatKendaraan = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
                UpdateRow.TanggalBeli = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
                If Dr.IsDBNull(4) Then
                    UpdateRow.KapasitasPenumpang = 0
                Else
                    UpdateRow.KapasitasPenumpang = Dr(4)
                End If
                If Dr.IsDBNull(5) Then
                    UpdateRow.KapasitasBagasi = 0
                Else
                    UpdateRow.KapasitasBagasi = Dr(5)
                End If
                UpdateRow.Merk = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
                UpdateRow.HakKepemilikan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
                UpdateRow.TanggalSTNK = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
                UpdateRow.Status = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
                UpdateRow.CB = Dr(10)
                UpdateRow.CO = Dr(11)
                UpdateRow.MB = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
                UpdateRow.MO = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
                If Dr.IsDBNull(14) Then
                    UpdateRow.KilometerAkhir = 0
                Else
                    UpdateRow.KilometerAkhir = Dr(14)
                End If
            Loop
            Dr.Close()
            Dr = Nothing
            ' IsHasResult is set inside the loop, so it is True only when Read returned at least
            ' one record. That flag alone decides between SUCCESS and EMPTY.
            methodResult.Result = If(methodResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Writes UpdateRow back to the row whose key BeginUpdate stored, then reloads the updated row
    ''' into Rows. Without a prior BeginUpdate, or with an empty key, it returns a new
    ''' ExecutionResult and runs nothing.
    ''' </summary>
    Public Function Update() As ExecutionResult
        If pkKodeBus = Nothing Then
            Return New ExecutionResult
        Else
            Dim methodResult As New ExecutionResult
            Dim Cmd As SqlCommand = Nothing
            Dim Dr As SqlDataReader = Nothing

            If SqlTransObj Is Nothing Then
                Cmd = New SqlCommand
                Cmd.Connection = New SqlConnection(ConnectionString)
                Cmd.CommandType = CommandType.Text
                Cmd.CommandTimeout = Common.CommandTimeout
                Cmd.CommandText = FAdministration_BusU
                Cmd.Connection.Open()
            Else
                SqlTransObj.SqlCmd.CommandType = CommandType.Text
                SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
                SqlTransObj.SqlCmd.CommandText = FAdministration_BusU
            End If
            Try
                If SqlTransObj Is Nothing Then
                    ' On the own-connection path this first runs GetDataByKey on a separate
                    ' connection, which refills Rows with the stored row and sets
                    ' LastExecutionResult. LastExecutionResult is replaced again at the end, and
                    ' Rows once the update batch's SELECT is read. The transaction path makes no
                    ' such call.
                    GetDataByKey(pkKodeBus)
                    Cmd.Parameters.Add("@pkKodeBus", SqlDbType.VarChar).Value = pkKodeBus
                    ' Changing UpdateRow.KodeBus before Update changes the row's key; leaving it
                    ' as loaded rewrites the same key.
                    Cmd.Parameters.Add("@ppkKodeBus", SqlDbType.VarChar).Value = UpdateRow.KodeBus
                    Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar).Value = IIf(UpdateRow.KodeTipeBus Is Nothing, DBNull.Value, UpdateRow.KodeTipeBus)
                    Cmd.Parameters.Add("@pNoPlatKendaraan", SqlDbType.VarChar).Value = IIf(UpdateRow.NoPlatKendaraan Is Nothing, DBNull.Value, UpdateRow.NoPlatKendaraan)
                    Cmd.Parameters.Add("@pTanggalBeli", SqlDbType.DateTime).Value = IIf(UpdateRow.TanggalBeli Is Nothing, DBNull.Value, UpdateRow.TanggalBeli)
                    Cmd.Parameters.Add("@pKapasitasPenumpang", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KapasitasPenumpang) Is Nothing, DBNull.Value, UpdateRow.KapasitasPenumpang)
                    Cmd.Parameters.Add("@pKapasitasBagasi", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KapasitasBagasi) Is Nothing, DBNull.Value, UpdateRow.KapasitasBagasi)
                    Cmd.Parameters.Add("@pMerk", SqlDbType.VarChar).Value = IIf(UpdateRow.Merk Is Nothing, DBNull.Value, UpdateRow.Merk)
                    Cmd.Parameters.Add("@pHakKepemilikan", SqlDbType.VarChar).Value = IIf(UpdateRow.HakKepemilikan Is Nothing, DBNull.Value, UpdateRow.HakKepemilikan)
                    Cmd.Parameters.Add("@pTanggalSTNK", SqlDbType.DateTime).Value = IIf(UpdateRow.TanggalSTNK Is Nothing, DBNull.Value, UpdateRow.TanggalSTNK)
                    Cmd.Parameters.Add("@pStatus", SqlDbType.VarChar).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                    ' CB and CO are sent exactly as held, without the Nothing-to-DBNull
                    ' substitution the other columns get.
                    Cmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = UpdateRow.CB
                    Cmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = UpdateRow.CO
                    Cmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                    Cmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                    Cmd.Parameters.Add("@pKilometerAkhir", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KilometerAkhir) Is Nothing, DBNull.Value, UpdateRow.KilometerAkhir)
                    Dr = Cmd.ExecuteReader(CommandBehaviour)
                Else
                    SqlTransObj.SqlCmd.Parameters.Clear()
                    SqlTransObj.SqlCmd.Parameters.Add("@pkKodeBus", SqlDbType.VarChar).Value = pkKodeBus
                    SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeBus", SqlDbType.VarChar).Value = UpdateRow.KodeBus
                    SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar).Value = IIf(UpdateRow.KodeTipeBus Is Nothing, DBNull.Value, UpdateRow.KodeTipeBus)
                    SqlTransObj.SqlCmd.Parameters.Add("@pNoPlatKendaraan", SqlDbType.VarChar).Value = IIf(UpdateRow.NoPlatKendaraan Is Nothing, DBNull.Value, UpdateRow.NoPlatKendaraan)
                    SqlTransObj.SqlCmd.Parameters.Add("@pTanggalBeli", SqlDbType.DateTime).Value = IIf(UpdateRow.TanggalBeli Is Nothing, DBNull.Value, UpdateRow.TanggalBeli)
                    SqlTransObj.SqlCmd.Parameters.Add("@pKapasitasPenumpang", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KapasitasPenumpang) Is Nothing, DBNull.Value, UpdateRow.KapasitasPenumpang)
                    SqlTransObj.SqlCmd.Parameters.Add("@pKapasitasBagasi", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KapasitasBagasi) Is Nothing, DBNull.Value, UpdateRow.KapasitasBagasi)
                    SqlTransObj.SqlCmd.Parameters.Add("@pMerk", SqlDbType.VarChar).Value = IIf(UpdateRow.Merk Is Nothing, DBNull.Value, UpdateRow.Merk)
                    SqlTransObj.SqlCmd.Parameters.Add("@pHakKepemilikan", SqlDbType.VarChar).Value = IIf(UpdateRow.HakKepemilikan Is Nothing, DBNull.Value, UpdateRow.HakKepemilikan)
                    SqlTransObj.SqlCmd.Parameters.Add("@pTanggalSTNK", SqlDbType.DateTime).Value = IIf(UpdateRow.TanggalSTNK Is Nothing, DBNull.Value, UpdateRow.TanggalSTNK)
                    SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                    SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = UpdateRow.CB
                    SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = UpdateRow.CO
                    SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                    SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                    SqlTransObj.SqlCmd.Parameters.Add("@pKilometerAkhir", SqlDbType.Int).Value = IIf(CObj(UpdateRow.KilometerAkhir) Is Nothing, DBNull.Value, UpdateRow.KilometerAkhir)
                    Dr = SqlTransObj.SqlCmd.ExecuteReader
                End If
                ' The trailing SELECT uses the new key. IsHasResult therefore reports whether a
                ' row with that key exists afterwards, and Result is SUCCESS even when the UPDATE
                ' matched nothing.
                methodResult.IsHasResult = AssignResult(Dr)
                Dr.Close()
                Dr = Nothing
                methodResult.Result = RESULTTYPE.SUCCESS
            Catch ex As Exception
                methodResult.MessageException = ex.Message
                methodResult.Result = RESULTTYPE.FAILED
            End Try
            If Dr IsNot Nothing Then Dr.Close()
            If SqlTransObj Is Nothing Then
                Cmd.Connection.Close()
                Cmd.Dispose()
            End If
            LastExecutionResult = methodResult
            Return methodResult
        End If
    End Function

    ''' <summary>
    ''' Applies a raw SET list to every row matching Filter. Rows receives those rows as they were
    ''' before the change, because the SELECT runs first. Example: Filter "[KodeTipeBus] = 'T1'" and
    ''' SetValues "[Status] = 'X'" give "... WHERE [KodeTipeBus] = 'T1'; UPDATE [Administration_Bus]
    ''' SET [Status] = 'X' WHERE [KodeTipeBus] = 'T1';".
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim methodResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            ' Filter replaces both {0} occurrences and SetValues replaces {1}. An empty SetValues
            ' leaves "SET  WHERE", which the server rejects, so the call ends as FAILED.
            Cmd.CommandText = String.Format(FAdministration_BusUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_BusUF, Filter, SetValues)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            methodResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            methodResult.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            methodResult.MessageException = ex.Message
            methodResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = methodResult
        Return methodResult
    End Function

    ''' <summary>
    ''' Writes every row in InsertRow to the table in one SqlBulkCopy operation, either on its own
    ''' connection or inside the SqlTrans transaction. Rows and UpdateRow are left alone, and
    ''' IsHasResult is never set here.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim methodResult As New ExecutionResult
        Try
            Dim DT As DataTable
            DT = New DataTable("Administration_Bus")
            ' Columns added without a type are String columns. SqlBulkCopy converts each value to
            ' the destination column type, and a value it cannot convert makes WriteToServer
            ' throw, which gives FAILED.
            DT.Columns.Add("KodeBus")
            DT.Columns.Add("KodeTipeBus")
            DT.Columns.Add("NoPlatKendaraan")
            DT.Columns.Add("TanggalBeli")
            DT.Columns.Add("KapasitasPenumpang")
            DT.Columns.Add("KapasitasBagasi")
            DT.Columns.Add("Merk")
            DT.Columns.Add("HakKepemilikan")
            DT.Columns.Add("TanggalSTNK")
            DT.Columns.Add("Status")
            DT.Columns.Add("CB")
            DT.Columns.Add("CO")
            DT.Columns.Add("MB")
            DT.Columns.Add("MO")
            DT.Columns.Add("KilometerAkhir")
            For Each R As Administration_BusRow In InsertRow
                ' RowArray must yield the fifteen values in this column order. No ColumnMappings
                ' are set, so SqlBulkCopy matches source to destination columns by position, and
                ' the table's own column order must match as well.
                DT.Rows.Add(R.RowArray)
            Next
            If SqlTransObj Is Nothing Then
                ' The Using blocks dispose the bulk copy and close the connection even when
                ' WriteToServer throws; the exception is then caught below.
                Using SqlCon As New SqlConnection(ConnectionString)
                    SqlCon.Open()
                    Using sqlBulk = New SqlBulkCopy(SqlCon)
                        sqlBulk.DestinationTableName = "Administration_Bus"
                        sqlBulk.WriteToServer(DT)
                    End Using
                    DT.Dispose()
                    methodResult.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing SqlTrn enlists the bulk copy in the caller's transaction, so its rows
                ' commit or roll back together with the other commands on SqlCon.
                Using sqlBulk = New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    sqlBulk.DestinationTableName = "Administration_Bus"
                    sqlBulk.WriteToServer(DT)
                End Using
                DT.Dispose()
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
    ''' Returns True when a row with this key already exists. Because it goes through GetDataByKey,
    ''' it also replaces Rows and LastExecutionResult. Exceptions that GetDataByKey lets through,
    ''' such as a failure to open the connection, are caught here and give False.
    ''' </summary>
    Public Function IsKeyAvailable(ByVal pKodeBus As String) As Boolean
        Try
            Dim result As ExecutionResult = GetDataByKey(pKodeBus)
            If result.IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Used by every read and write path except BeginUpdate and BulkInsert. It clears Rows, turns
    ''' each record into a new Administration_BusRow and reports whether any were read. The reader
    ''' must be positioned before its first record and return columns in the SELECT templates'
    ''' order; a reader with no result set, as after TRUNCATE, simply reads nothing.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        Rows.Clear()
        Do While Dr.Read()
            Dim R As New Administration_BusRow
            ' Ordinals 0 to 14 follow the column order of the SELECT templates. NULL text and date
            ' columns become Nothing and NULL integer columns become 0, so in Rows a stored NULL
            ' and a stored 0 look the same.
            R.KodeBus = Dr(0)
            R.KodeTipeBus = IIf(Dr.IsDBNull(1), Nothing, Dr(1))
            R.NoPlatKendaraan = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            R.TanggalBeli = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            If Dr.IsDBNull(4) Then
                R.KapasitasPenumpang = 0
            Else
                R.KapasitasPenumpang = Dr(4)
            End If
            If Dr.IsDBNull(5) Then
                R.KapasitasBagasi = 0
            Else
                R.KapasitasBagasi = Dr(5)
            End If
            R.Merk = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
            R.HakKepemilikan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            R.TanggalSTNK = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
            R.Status = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
            R.CB = Dr(10)
            R.CO = Dr(11)
            R.MB = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
            R.MO = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
            If Dr.IsDBNull(14) Then
                R.KilometerAkhir = 0
            Else
                R.KilometerAkhir = Dr(14)
            End If
            Rows.Add(R)
        Loop
        ' Equivalent to Rows.Count > 0; callers copy this value into IsHasResult.
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
