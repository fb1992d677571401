Imports System.Data.SqlClient
Imports System.XML
Imports System.Web.Script.Serialization
Public Class Process_Tiket
    ''' <summary>
    ''' Used only when no SqlTrans was supplied. Each data method then opens a new connection from
    ''' this string and closes it before returning.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Applied only on the own-connection path. With CloseConnection, closing the reader also
    ''' closes its connection, so the later explicit Connection.Close call has nothing left to do.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Every data method overwrites this with the ExecutionResult it returns. It therefore reflects
    ''' only the most recent call, and Update's inner GetDataByKey call briefly replaces it until
    ''' Update stores its own result.
    ''' </summary>
    Public LastExecutionResult As ExecutionResult = New ExecutionResult
    ''' <summary>
    ''' Replaced as a whole by AssignResult on every query. It holds whatever the statement's SELECT
    ''' returned. For DeleteByKey, DeleteFilter and UpdateFilter that is the state before the
    ''' change, and for Insert and Update it is the state after.
    ''' </summary>
    Public Rows As List(Of Process_TiketRow) = New List(Of Process_TiketRow)
    ''' <summary>
    ''' A single instance shared between BeginUpdate, which fills it, and Update, which sends its
    ''' values. The caller edits its fields between those two calls. It is never recreated, so if
    ''' BeginUpdate finds no row, the fields keep whatever values they held before.
    ''' </summary>
    Public UpdateRow As New Process_TiketRow
    ''' <summary>
    ''' Rows staged for BulkInsert. Nothing in this class clears the list, so rows already copied
    ''' stay queued and are sent again by any later BulkInsert call.
    ''' </summary>
    Public InsertRow As New List(Of Process_TiketRow)
    ''' <summary>
    ''' Caption pairs handed to Common.ReplaceColumnName. PrepareNewColName refills the list each
    ''' time Process_TiketDataTable is read.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)
    ''' <summary>
    ''' When set, every method runs on this object's SqlCmd instead of building its own command, and
    ''' BulkInsert uses its SqlCon and SqlTrn. No method here closes or disposes it, so its lifetime
    ''' belongs to the caller.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Original key captured by BeginUpdate. Update puts it in its WHERE clause, so the right row
    ''' is still found after the caller changes the key fields of UpdateRow.
    ''' </summary>
    Dim pkKodePerjalanan As String = Nothing
    Dim pkNomorBangku As String = Nothing
    ''' <summary>
    ''' Unfiltered select. Its 27 columns, in this exact order, are read by ordinal 0 to 26 in
    ''' AssignResult and BeginUpdate, so every SELECT in this class must keep the same order.
    ''' </summary>
    Private FProcess_TiketSA As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket];"
    ''' <summary>
    ''' The {0} slot is filled by String.Format with the caller's filter text exactly as given. That
    ''' text is not a parameter, so it must already be a complete T-SQL predicate, including quoted
    ''' literals.
    ''' </summary>
    Private FProcess_TiketSAF As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE {0};"
    ''' <summary>
    ''' {1} receives the row count and {0} the filter. There is no ORDER BY, so SQL Server decides
    ''' which of the matching rows make up the first N.
    ''' </summary>
    Private FProcess_TiketSAFTOPN As String = "SELECT TOP {1} [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE {0};"
    ''' <summary>
    ''' Lookup by the composite key of KodePerjalanan and NomorBangku, both passed as parameters.
    ''' GetDataByKey, BeginUpdate and IsKeyAvailable share it.
    ''' </summary>
    Private FProcess_TiketSK As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE [KodePerjalanan] = @pKodePerjalanan AND [NomorBangku] = @pNomorBangku;"
    ''' <summary>
    ''' An INSERT of all 27 columns followed, in the same batch, by a SELECT on the new row's key.
    ''' The INSERT produces no result set, so the reader's first result is that read-back, and
    ''' Insert stores it in Rows.
    ''' </summary>
    Private FProcess_TiketI As String = "INSERT INTO [Process_Tiket] ([KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType]) VALUES (@pKodeTiket, @pKodePerjalanan" & _
", @pNomorBangku, @pNamaPenumpang, @pNoHP, @pHarga, @pScanTiket, @pTanggalScan, @pScanTiketBy, @pKodePickup" & _
", @pKodeDestinasi, @pKodeAgen, @pScanCheckPoint, @pTanggalScanCP, @pScanCheckPointBy, @pScanKuponMakan" & _
", @pTanggalScanKM, @pScanKuponMakanBy, @pRefund, @pCB, @pCO, @pMB, @pMO, @pBookingId, @pBookingStatus, @pIdentityNo, @pIdentityType); SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE [KodePerjalanan] = @pKodePerjalanan AND [NomorBangku] = @pNomorBangku;"
    ''' <summary>
    ''' The SELECT comes before the DELETE in the batch. The reader's result set is therefore the
    ''' rows about to be removed, which is how DeleteByKey reports what it deleted.
    ''' </summary>
    Private FProcess_TiketD As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] " & _
"WHERE [KodePerjalanan] = @pKodePerjalanan AND [NomorBangku] = @pNomorBangku; DELETE FROM [Process_Tiket] WHERE [KodePerjalanan] = @pKodePerjalanan AND [NomorBangku] = @pNomorBangku;"
    ''' <summary>
    ''' {0} appears twice, so the same filter text decides both which rows are read back and which
    ''' are deleted. An empty filter leaves "WHERE ;", which the server rejects.
    ''' </summary>
    Private FProcess_TiketDF As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE {0}; DELETE FROM [Process_Tiket] WHERE {0};"
    ''' <summary>
    ''' TRUNCATE returns no result set, so reading it through AssignResult always leaves Rows empty.
    ''' </summary>
    Private FProcess_TiketT As String = "TRUNCATE TABLE [Process_Tiket];"
    Private FProcess_TiketU As String = "UPDATE [Process_Tiket] SET [KodeTiket] = @pKodeTiket, [KodePerjalanan] = @ppkKodePerjalanan" & _
", [NomorBangku] = @ppkNomorBangku, [NamaPenumpang] = @pNamaPenumpang, [NoHP] = @pNoHP, [Harga] = @pHarga" & _
", [ScanTiket] = @pScanTiket, [TanggalScan] = @pTanggalScan, [ScanTiketBy] = @pScanTiketBy, [KodePickup] = @pKodePickup" & _
", [KodeDestinasi] = @pKodeDestinasi, [KodeAgen] = @pKodeAgen, [ScanCheckPoint] = @pScanCheckPoint, [TanggalScanCP] = @pTanggalScanCP" & _
", [ScanCheckPointBy] = @pScanCheckPointBy, [ScanKuponMakan] = @pScanKuponMakan, [TanggalScanKM] = @pTanggalScanKM, [ScanKuponMakanBy] = @pScanKuponMakanBy" & _
", [Refund] = @pRefund, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO, [BookingId] = @pBookingId, [BookingStatus] = @pBookingStatus, [IdentityNo] = @pIdentityNo, [IdentityType] = @pIdentityType" & _
" WHERE [KodePerjalanan] = @pkKodePerjalanan AND [NomorBangku] = @pkNomorBangku; SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE [KodePerjalanan] = @ppkKodePerjalanan" & _
" AND [NomorBangku] = @ppkNomorBangku;"
    ''' <summary>
    ''' {0} is the filter, used in both the SELECT and the UPDATE's WHERE. {1} is a raw SET clause.
    ''' Because the SELECT runs first, the rows returned are the values before the update.
    ''' </summary>
    Private FProcess_TiketUF As String = "SELECT [KodeTiket], [KodePerjalanan], [NomorBangku]" & _
", [NamaPenumpang], [NoHP], [Harga], [ScanTiket], [TanggalScan], [ScanTiketBy], [KodePickup]" & _
", [KodeDestinasi], [KodeAgen], [ScanCheckPoint], [TanggalScanCP], [ScanCheckPointBy], [ScanKuponMakan]" & _
", [TanggalScanKM], [ScanKuponMakanBy], [Refund], [CB], [CO], [MB], [MO], [BookingId], [BookingStatus], [IdentityNo], [IdentityType] FROM [Process_Tiket] WHERE {0}; UPDATE [Process_Tiket]" & _
" SET {1} WHERE {0};"
    Public ReadOnly Property Row() As Process_TiketRow
        Get
            ' Throws ArgumentOutOfRangeException when Rows is empty, which is the case after an
            ' EMPTY or FAILED query and always after BeginUpdate. Check RowCount first.
            Return Rows(0)
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    Public ReadOnly Property Process_TiketDataTable As DataTable
        Get
            ' A new table is built on every read from the current Rows. Its columns are typed:
            ' Decimal for Harga and DateTime for the scan dates, CO and MO.
            Dim dt As New DataTable("Process_Tiket")
            dt.Columns.Add("KodeTiket", GetType(String))
            dt.Columns.Add("KodePerjalanan", GetType(String))
            dt.Columns.Add("NomorBangku", GetType(String))
            dt.Columns.Add("NamaPenumpang", GetType(String))
            dt.Columns.Add("NoHP", GetType(String))
            dt.Columns.Add("Harga", GetType(Decimal))
            dt.Columns.Add("ScanTiket", GetType(String))
            dt.Columns.Add("TanggalScan", GetType(DateTime))
            dt.Columns.Add("ScanTiketBy", GetType(String))
            dt.Columns.Add("KodePickup", GetType(String))
            dt.Columns.Add("KodeDestinasi", GetType(String))
            dt.Columns.Add("KodeAgen", GetType(String))
            dt.Columns.Add("ScanCheckPoint", GetType(String))
            dt.Columns.Add("TanggalScanCP", GetType(DateTime))
            dt.Columns.Add("ScanCheckPointBy", GetType(String))
            dt.Columns.Add("ScanKuponMakan", GetType(String))
            dt.Columns.Add("TanggalScanKM", GetType(DateTime))
            dt.Columns.Add("ScanKuponMakanBy", GetType(String))
            dt.Columns.Add("Refund", GetType(String))
            dt.Columns.Add("CB", GetType(String))
            dt.Columns.Add("CO", GetType(DateTime))
            dt.Columns.Add("MB", GetType(String))
            dt.Columns.Add("MO", GetType(DateTime))
            dt.Columns.Add("BookingId", GetType(String))
            dt.Columns.Add("BookingStatus", GetType(String))
            dt.Columns.Add("IdentityNo", GetType(String))
            dt.Columns.Add("IdentityType", GetType(String))
            For Each r As Process_TiketRow In Rows
                ' The arguments are positional, so their order must match the column order added
                ' above. The same 27 fields appear in the same order as the SELECT lists.
                dt.Rows.Add(r.KodeTiket, r.KodePerjalanan, r.NomorBangku, r.NamaPenumpang, r.NoHP, r.Harga, r.ScanTiket, r.TanggalScan, r.ScanTiketBy, r.KodePickup, r.KodeDestinasi, r.KodeAgen, r.ScanCheckPoint, r.TanggalScanCP, r.ScanCheckPointBy, r.ScanKuponMakan, r.TanggalScanKM, r.ScanKuponMakanBy, r.Refund, r.CB, r.CO, r.MB, r.MO, r.BookingId, r.BookingStatus, r.IdentityNo, r.IdentityType)
            Next
            ' The caption list must be filled before ReplaceColumnName receives it.
            ' PrepareNewColName clears it first, so reading this property repeatedly does not pile
            ' up duplicate pairs.
            PrepareNewColName()
            Return Common.ReplaceColumnName(dt, SubColNameList)
        End Get
    End Property
    ''' <summary>
    ''' Pairs each column name with a caption that has a space before every capital letter after the
    ''' first. For example, "TanggalScanCP" becomes "Tanggal Scan C P" and "NoHP" becomes "No H P".
    ''' </summary>
    Public Sub PrepareNewColName()
        ' Without this Clear, each call would add another 27 pairs to the list.
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodeTiket", "Kode Tiket"))
        SubColNameList.Add(New SubsColName("KodePerjalanan", "Kode Perjalanan"))
        SubColNameList.Add(New SubsColName("NomorBangku", "Nomor Bangku"))
        SubColNameList.Add(New SubsColName("NamaPenumpang", "Nama Penumpang"))
        SubColNameList.Add(New SubsColName("NoHP", "No H P"))
        SubColNameList.Add(New SubsColName("Harga", "Harga"))
        SubColNameList.Add(New SubsColName("ScanTiket", "Scan Tiket"))
        SubColNameList.Add(New SubsColName("TanggalScan", "Tanggal Scan"))
        SubColNameList.Add(New SubsColName("ScanTiketBy", "Scan Tiket By"))
        SubColNameList.Add(New SubsColName("KodePickup", "Kode Pickup"))
        SubColNameList.Add(New SubsColName("KodeDestinasi", "Kode Destinasi"))
        SubColNameList.Add(New SubsColName("KodeAgen", "Kode Agen"))
        SubColNameList.Add(New SubsColName("ScanCheckPoint", "Scan Check Point"))
        SubColNameList.Add(New SubsColName("TanggalScanCP", "Tanggal Scan C P"))
        SubColNameList.Add(New SubsColName("ScanCheckPointBy", "Scan Check Point By"))
        SubColNameList.Add(New SubsColName("ScanKuponMakan", "Scan Kupon Makan"))
        SubColNameList.Add(New SubsColName("TanggalScanKM", "Tanggal Scan K M"))
        SubColNameList.Add(New SubsColName("ScanKuponMakanBy", "Scan Kupon Makan By"))
        SubColNameList.Add(New SubsColName("Refund", "Refund"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
        SubColNameList.Add(New SubsColName("BookingId", "Booking Id"))
        SubColNameList.Add(New SubsColName("BookingStatus", "Booking Status"))
        SubColNameList.Add(New SubsColName("IdentityNo", "Identity No"))
        SubColNameList.Add(New SubsColName("IdentityType", "Identity Type"))
    End Sub


    ''' <summary>
    ''' Standalone mode. SqlTransObj stays Nothing, so every data method takes the branch that opens
    ''' and closes its own connection from this string.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' Transaction mode. ConnectionString stays empty, so every method must run on the supplied
    ''' object's command, connection and transaction.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub


    ''' <summary>
    ''' Reads the whole table into Rows. Result is EMPTY when no row comes back, SUCCESS otherwise,
    ''' and FAILED with the exception message when the query throws.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        ' Both branches set the same type, timeout and text. They differ only in whether the
        ' command is new or the shared SqlCmd of the transaction object.
        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketSA
            ' The connection is opened before the Try. A failure to connect therefore propagates
            ' to the caller as an exception instead of coming back as a FAILED result.
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketSA
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' The shared transaction command still carries whatever parameters the previous
                ' call added. Clearing them keeps stale values from travelling with this
                ' statement, which takes none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' AssignResult replaces Rows and returns True when at least one row was read.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            ' Setting the reader to Nothing marks it as already closed, so the cleanup after the
            ' Try skips it. On an exception the variable is still set, and the cleanup closes it
            ' there.
            SqlRead = Nothing
            If Me.Rows.Count = 0 Then
                Execution.Result = RESULTTYPE.EMPTY
            Else
                Execution.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED

        End Try

        ' Closes a reader that an exception left open part-way through reading.
        If SqlRead IsNot Nothing Then SqlRead.Close()
        ' Only the own-connection path closes and disposes its command. The shared transaction
        ' command is left for its owner.
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Loads the rows matching one composite key into Rows. EMPTY means no match and SUCCESS means
    ''' at least one.
    ''' </summary>
    Public Function GetDataByKey(pKodePerjalanan As String, pNomorBangku As String) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketSK
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                ' VarChar parameters are added without a size, so SqlClient infers the size from
                ' each value. Parameters(0) and Parameters(1) rely on this add order.
                SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(1).Value = pNomorBangku
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' Clearing before adding keeps the new parameters at indexes 0 and 1 on the reused
                ' command.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = pNomorBangku
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' The key values do not have to appear in the result. A key that matches nothing
            ' simply leaves Rows empty and the result EMPTY.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing
            If Me.Rows.Count = 0 Then
                Execution.Result = RESULTTYPE.EMPTY
            Else
                Execution.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED

        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function


    ''' <summary>
    ''' Runs the full select with caller-written WHERE text. For example, Filter "[KodeAgen] = 'A1'"
    ''' produces "... FROM [Process_Tiket] WHERE [KodeAgen] = 'A1';".
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            ' The filter is spliced into the SQL text rather than bound, so any quotes inside
            ' literals must already be escaped by the caller.
            SqlCmd.CommandText = String.Format(FProcess_TiketSAF, Filter)
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_TiketSAF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' Cleared because the filter text carries all values, and leftover parameters from
                ' an earlier call on the shared command must not be sent along.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing
            ' An empty result from a well-formed filter gives EMPTY, while a malformed filter
            ' throws on the server and gives FAILED.
            If Me.Rows.Count = 0 Then
                Execution.Result = RESULTTYPE.EMPTY
            Else
                Execution.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED

        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Like GetDataFilter but caps the count. For example, Filter "[Refund] IS NULL" with
    ''' NumberOfRows 10 produces "SELECT TOP 10 ... WHERE [Refund] IS NULL;".
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            ' The arguments fill the template by index, not by position in the call: Filter goes
            ' to {0} and NumberOfRows to {1}. A NumberOfRows of 0 yields TOP 0 and therefore an
            ' EMPTY result.
            SqlCmd.CommandText = String.Format(FProcess_TiketSAFTOPN, Filter, NumberOfRows)
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_TiketSAFTOPN, Filter, NumberOfRows)
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing
            If Me.Rows.Count = 0 Then
                Execution.Result = RESULTTYPE.EMPTY
            Else
                Execution.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED

        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Parameters are declared without a type, so they are Object. Nothing becomes DBNull.Value,
    ''' and any other value is sent as given with the SqlDbType chosen below.
    ''' </summary>
    Public Function Insert(pKodeTiket, pKodePerjalanan, pNomorBangku, pNamaPenumpang, pNoHP, pHarga, pScanTiket, pTanggalScan, pScanTiketBy, pKodePickup, pKodeDestinasi, pKodeAgen, pScanCheckPoint, pTanggalScanCP, pScanCheckPointBy, pScanKuponMakan, pTanggalScanKM, pScanKuponMakanBy, pRefund, pCB, pCO, pMB, pMO, pBookingId, pBookingStatus, pIdentityNo, pIdentityType) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketI
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketI
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlCmd.Parameters.Add("@pKodeTiket", SqlDbType.VarChar)
                ' IIf evaluates both arms before choosing, which is harmless here because reading
                ' a variable has no side effect. The indexes 0 to 26 must follow the Add order
                ' exactly.
                SqlCmd.Parameters(0).Value = IIf(pKodeTiket Is Nothing, DBNull.Value, pKodeTiket)
                SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlCmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, DBNull.Value, pNomorBangku)
                SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
                SqlCmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, DBNull.Value, pNamaPenumpang)
                SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
                SqlCmd.Parameters(4).Value = IIf(pNoHP Is Nothing, DBNull.Value, pNoHP)
                ' Harga is the only Decimal parameter. Its precision and scale are left unset, so
                ' SqlClient derives them from the value passed.
                SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlCmd.Parameters(5).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                SqlCmd.Parameters.Add("@pScanTiket", SqlDbType.VarChar)
                SqlCmd.Parameters(6).Value = IIf(pScanTiket Is Nothing, DBNull.Value, pScanTiket)
                ' The DateTime parameters (TanggalScan, TanggalScanCP, TanggalScanKM, CO, MO)
                ' receive the argument as given. A value that cannot convert fails at execution
                ' and ends as FAILED.
                SqlCmd.Parameters.Add("@pTanggalScan", SqlDbType.DateTime)
                SqlCmd.Parameters(7).Value = IIf(pTanggalScan Is Nothing, DBNull.Value, pTanggalScan)
                SqlCmd.Parameters.Add("@pScanTiketBy", SqlDbType.VarChar)
                SqlCmd.Parameters(8).Value = IIf(pScanTiketBy Is Nothing, DBNull.Value, pScanTiketBy)
                SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlCmd.Parameters(9).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlCmd.Parameters(10).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
                SqlCmd.Parameters(11).Value = IIf(pKodeAgen Is Nothing, DBNull.Value, pKodeAgen)
                SqlCmd.Parameters.Add("@pScanCheckPoint", SqlDbType.VarChar)
                SqlCmd.Parameters(12).Value = IIf(pScanCheckPoint Is Nothing, DBNull.Value, pScanCheckPoint)
                SqlCmd.Parameters.Add("@pTanggalScanCP", SqlDbType.DateTime)
                SqlCmd.Parameters(13).Value = IIf(pTanggalScanCP Is Nothing, DBNull.Value, pTanggalScanCP)
                SqlCmd.Parameters.Add("@pScanCheckPointBy", SqlDbType.VarChar)
                SqlCmd.Parameters(14).Value = IIf(pScanCheckPointBy Is Nothing, DBNull.Value, pScanCheckPointBy)
                SqlCmd.Parameters.Add("@pScanKuponMakan", SqlDbType.VarChar)
                SqlCmd.Parameters(15).Value = IIf(pScanKuponMakan Is Nothing, DBNull.Value, pScanKuponMakan)
                SqlCmd.Parameters.Add("@pTanggalScanKM", SqlDbType.DateTime)
                SqlCmd.Parameters(16).Value = IIf(pTanggalScanKM Is Nothing, DBNull.Value, pTanggalScanKM)
                SqlCmd.Parameters.Add("@pScanKuponMakanBy", SqlDbType.VarChar)
                SqlCmd.Parameters(17).Value = IIf(pScanKuponMakanBy Is Nothing, DBNull.Value, pScanKuponMakanBy)
                SqlCmd.Parameters.Add("@pRefund", SqlDbType.VarChar)
                SqlCmd.Parameters(18).Value = IIf(pRefund Is Nothing, DBNull.Value, pRefund)
                SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlCmd.Parameters(19).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlCmd.Parameters(20).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlCmd.Parameters(21).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlCmd.Parameters(22).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                SqlCmd.Parameters.Add("@pBookingId", SqlDbType.VarChar)
                SqlCmd.Parameters(23).Value = IIf(pBookingId Is Nothing, DBNull.Value, pBookingId)
                SqlCmd.Parameters.Add("@pBookingStatus", SqlDbType.VarChar)
                SqlCmd.Parameters(24).Value = IIf(pBookingStatus Is Nothing, DBNull.Value, pBookingStatus)
                SqlCmd.Parameters.Add("@pIdentityNo", SqlDbType.VarChar)
                SqlCmd.Parameters(25).Value = IIf(pIdentityNo Is Nothing, DBNull.Value, pIdentityNo)
                SqlCmd.Parameters.Add("@pIdentityType", SqlDbType.VarChar)
                SqlCmd.Parameters(26).Value = IIf(pIdentityType Is Nothing, DBNull.Value, pIdentityType)
                ' One batch both inserts the row and reads it back through the trailing SELECT in
                ' the command text.
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' The transaction branch mirrors the standalone one parameter for parameter.
                ' Clearing first keeps the indexes 0 to 26 aligned with the Add calls.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTiket", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeTiket Is Nothing, DBNull.Value, pKodeTiket)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pNomorBangku Is Nothing, DBNull.Value, pNomorBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pNamaPenumpang Is Nothing, DBNull.Value, pNamaPenumpang)
                SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pNoHP Is Nothing, DBNull.Value, pNoHP)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanTiket", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pScanTiket Is Nothing, DBNull.Value, pScanTiket)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pTanggalScan Is Nothing, DBNull.Value, pTanggalScan)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanTiketBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pScanTiketBy Is Nothing, DBNull.Value, pScanTiketBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(pKodeAgen Is Nothing, DBNull.Value, pKodeAgen)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanCheckPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(pScanCheckPoint Is Nothing, DBNull.Value, pScanCheckPoint)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScanCP", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(pTanggalScanCP Is Nothing, DBNull.Value, pTanggalScanCP)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanCheckPointBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(pScanCheckPointBy Is Nothing, DBNull.Value, pScanCheckPointBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanKuponMakan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(pScanKuponMakan Is Nothing, DBNull.Value, pScanKuponMakan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScanKM", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(pTanggalScanKM Is Nothing, DBNull.Value, pTanggalScanKM)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanKuponMakanBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(pScanKuponMakanBy Is Nothing, DBNull.Value, pScanKuponMakanBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pRefund", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(pRefund Is Nothing, DBNull.Value, pRefund)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                SqlTransObj.SqlCmd.Parameters.Add("@pBookingId", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(23).Value = IIf(pBookingId Is Nothing, DBNull.Value, pBookingId)
                SqlTransObj.SqlCmd.Parameters.Add("@pBookingStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(24).Value = IIf(pBookingStatus Is Nothing, DBNull.Value, pBookingStatus)
                SqlTransObj.SqlCmd.Parameters.Add("@pIdentityNo", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(25).Value = IIf(pIdentityNo Is Nothing, DBNull.Value, pIdentityNo)
                SqlTransObj.SqlCmd.Parameters.Add("@pIdentityType", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(26).Value = IIf(pIdentityType Is Nothing, DBNull.Value, pIdentityType)
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows receives the row read back by key. Result is SUCCESS whenever no exception
            ' occurs, even if the read-back returned nothing. A duplicate-key or conversion error
            ' from the server ends in the catch as FAILED.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Deletes the rows with the given key. Before deleting, it reads them back through the SELECT
    ''' that leads the batch.
    ''' </summary>
    Public Function DeleteByKey(pKodePerjalanan As String, pNomorBangku As String) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketD
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketD
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(1).Value = pNomorBangku
                ' The reader's result set is the SELECT's, so the rows come back even though the
                ' same batch removes them.
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = pNomorBangku
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows now holds copies of the deleted rows, and IsHasResult says whether anything
            ' matched. Result stays SUCCESS even when no row had the key.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function


    ''' <summary>
    ''' Deletes by caller-written WHERE text. For example, Filter "[Refund] = 'Y'" reads and then
    ''' deletes every row whose Refund is 'Y'.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = String.Format(FProcess_TiketDF, Filter)
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_TiketDF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows receives the rows as they were before deletion. Result is SUCCESS whether or
            ' not any row matched.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Empties the whole table in one statement, on the shared transaction when one was supplied.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketT
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketT
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' With no result set, Read returns False at once. Rows is cleared, and IsHasResult is
            ' False even though the truncate succeeded.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' First half of a keyed update. It stores the key for Update, then copies the current row into
    ''' UpdateRow for the caller to edit.
    ''' </summary>
    Public Function BeginUpdate(pKodePerjalanan As String, pNomorBangku As String) As ExecutionResult
        ' The key is stored before the query runs, so Update will use it even when this lookup
        ' finds nothing or fails.
        pkKodePerjalanan = pKodePerjalanan
        pkNomorBangku = pNomorBangku
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketSK
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(1).Value = pNomorBangku
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = pNomorBangku
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows is emptied but not refilled; the row lands only in UpdateRow. After
            ' BeginUpdate, RowCount is 0 and the Row property throws.
            Me.Rows.Clear()
            ' If several rows match, each overwrites UpdateRow and the last one read wins. If none
            ' match, UpdateRow keeps its earlier values.
            While SqlRead.Read()
                Execution.IsHasResult = True
                ' The first three columns are copied straight from the reader. The remaining ones
                ' map DBNull to Nothing through IIf.
                Me.UpdateRow.KodeTiket = SqlRead(0)
                Me.UpdateRow.KodePerjalanan = SqlRead(1)
                Me.UpdateRow.NomorBangku = SqlRead(2)
                Me.UpdateRow.NamaPenumpang = IIf(SqlRead.IsDBNull(3), Nothing, SqlRead(3))
                Me.UpdateRow.NoHP = IIf(SqlRead.IsDBNull(4), Nothing, SqlRead(4))
                If SqlRead.IsDBNull(5) Then
                    Me.UpdateRow.Harga = Nothing
                Else
                    ' The database value is converted to Double before it is stored in Harga.
                    Me.UpdateRow.Harga = CDbl(SqlRead(5))
                End If
                Me.UpdateRow.ScanTiket = IIf(SqlRead.IsDBNull(6), Nothing, SqlRead(6))
                Me.UpdateRow.TanggalScan = IIf(SqlRead.IsDBNull(7), Nothing, SqlRead(7))
                Me.UpdateRow.ScanTiketBy = IIf(SqlRead.IsDBNull(8), Nothing, SqlRead(8))
                Me.UpdateRow.KodePickup = IIf(SqlRead.IsDBNull(9), Nothing, SqlRead(9))
                Me.UpdateRow.KodeDestinasi = IIf(SqlRead.IsDBNull(10), Nothing, SqlRead(10))
                Me.UpdateRow.KodeAgen = IIf(SqlRead.IsDBNull(11), Nothing, SqlRead(11))
                Me.UpdateRow.ScanCheckPoint = IIf(SqlRead.IsDBNull(12), Nothing, SqlRead(12))
                Me.UpdateRow.TanggalScanCP = IIf(SqlRead.IsDBNull(13), Nothing, SqlRead(13))
                Me.UpdateRow.ScanCheckPointBy = IIf(SqlRead.IsDBNull(14), Nothing, SqlRead(14))
                Me.UpdateRow.ScanKuponMakan = IIf(SqlRead.IsDBNull(15), Nothing, SqlRead(15))
                Me.UpdateRow.TanggalScanKM = IIf(SqlRead.IsDBNull(16), Nothing, SqlRead(16))
                Me.UpdateRow.ScanKuponMakanBy = IIf(SqlRead.IsDBNull(17), Nothing, SqlRead(17))
                Me.UpdateRow.Refund = IIf(SqlRead.IsDBNull(18), Nothing, SqlRead(18))
                Me.UpdateRow.CB = IIf(SqlRead.IsDBNull(19), Nothing, SqlRead(19))
                Me.UpdateRow.CO = IIf(SqlRead.IsDBNull(20), Nothing, SqlRead(20))
                Me.UpdateRow.MB = IIf(SqlRead.IsDBNull(21), Nothing, SqlRead(21))
                Me.UpdateRow.MO = IIf(SqlRead.IsDBNull(22), Nothing, SqlRead(22))
                Me.UpdateRow.BookingId = IIf(SqlRead.IsDBNull(23), Nothing, SqlRead(23))
                Me.UpdateRow.BookingStatus = IIf(SqlRead.IsDBNull(24), Nothing, SqlRead(24))
                Me.UpdateRow.IdentityNo = IIf(SqlRead.IsDBNull(25), Nothing, SqlRead(25))
                Me.UpdateRow.IdentityType = IIf(SqlRead.IsDBNull(26), Nothing, SqlRead(26))
            End While
            SqlRead.Close()
            SqlRead = Nothing

            ' IsHasResult is set only inside the loop, so a lookup that reads no row gives EMPTY.
            Execution.Result = If(Execution.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Second half of a keyed update. It writes every field of UpdateRow to the row found by the
    ''' key BeginUpdate stored, then reads the row back into Rows. For example, after
    ''' BeginUpdate("J01", "5") and setting UpdateRow.NomorBangku to "6", the WHERE clause matches
    ''' seat "5", SET writes "6", and the trailing SELECT finds the row under "6".
    ''' </summary>
    Public Function Update() As ExecutionResult
        ' In VB, comparing a String with = Nothing is also True for "". An unset or empty key
        ' therefore returns a fresh ExecutionResult without touching the database or
        ' LastExecutionResult.
        If pkKodePerjalanan = Nothing Then Return New ExecutionResult
        If pkNomorBangku = Nothing Then Return New ExecutionResult

        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlCmd.CommandText = FProcess_TiketU
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            ' The command text is set before the Try, as in the other methods. The batch it holds
            ' updates first and then selects by the new key.
            SqlTransObj.SqlCmd.CommandText = FProcess_TiketU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' In standalone mode, GetDataByKey first runs on its own connection, replacing
                ' Rows and LastExecutionResult with the stored row. It does not touch UpdateRow,
                ' so the values sent below still come from UpdateRow. The transaction branch skips
                ' this call.
                GetDataByKey(pkKodePerjalanan, pkNomorBangku)
                ' The parameter order differs from the order in the SQL text. SqlClient binds by
                ' name, so only the index used in each Parameters(i) assignment has to match its
                ' Add call.
                SqlCmd.Parameters.Add("@pkKodePerjalanan", SqlDbType.VarChar)
                SqlCmd.Parameters(0).Value = pkKodePerjalanan
                SqlCmd.Parameters.Add("@pkNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(1).Value = pkNomorBangku
                SqlCmd.Parameters.Add("@pKodeTiket", SqlDbType.VarChar)
                ' The three key fields of UpdateRow are assigned directly. All other fields go
                ' through IIf, which maps Nothing to DBNull.Value.
                SqlCmd.Parameters(2).Value = UpdateRow.KodeTiket
                SqlCmd.Parameters.Add("@ppkKodePerjalanan", SqlDbType.VarChar)
                ' @ppkKodePerjalanan and @ppkNomorBangku carry the key values the row will hold
                ' after the update. They can equal the stored key when the caller leaves the key
                ' unchanged.
                SqlCmd.Parameters(3).Value = UpdateRow.KodePerjalanan
                SqlCmd.Parameters.Add("@ppkNomorBangku", SqlDbType.VarChar)
                SqlCmd.Parameters(4).Value = UpdateRow.NomorBangku
                SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
                SqlCmd.Parameters(5).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, DBNull.Value, UpdateRow.NamaPenumpang)
                SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
                SqlCmd.Parameters(6).Value = IIf(UpdateRow.NoHP Is Nothing, DBNull.Value, UpdateRow.NoHP)
                SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlCmd.Parameters(7).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                SqlCmd.Parameters.Add("@pScanTiket", SqlDbType.VarChar)
                SqlCmd.Parameters(8).Value = IIf(UpdateRow.ScanTiket Is Nothing, DBNull.Value, UpdateRow.ScanTiket)
                SqlCmd.Parameters.Add("@pTanggalScan", SqlDbType.DateTime)
                SqlCmd.Parameters(9).Value = IIf(UpdateRow.TanggalScan Is Nothing, DBNull.Value, UpdateRow.TanggalScan)
                SqlCmd.Parameters.Add("@pScanTiketBy", SqlDbType.VarChar)
                SqlCmd.Parameters(10).Value = IIf(UpdateRow.ScanTiketBy Is Nothing, DBNull.Value, UpdateRow.ScanTiketBy)
                SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlCmd.Parameters(11).Value = IIf(UpdateRow.KodePickup Is Nothing, DBNull.Value, UpdateRow.KodePickup)
                SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlCmd.Parameters(12).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, DBNull.Value, UpdateRow.KodeDestinasi)
                SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
                SqlCmd.Parameters(13).Value = IIf(UpdateRow.KodeAgen Is Nothing, DBNull.Value, UpdateRow.KodeAgen)
                SqlCmd.Parameters.Add("@pScanCheckPoint", SqlDbType.VarChar)
                SqlCmd.Parameters(14).Value = IIf(UpdateRow.ScanCheckPoint Is Nothing, DBNull.Value, UpdateRow.ScanCheckPoint)
                SqlCmd.Parameters.Add("@pTanggalScanCP", SqlDbType.DateTime)
                SqlCmd.Parameters(15).Value = IIf(UpdateRow.TanggalScanCP Is Nothing, DBNull.Value, UpdateRow.TanggalScanCP)
                SqlCmd.Parameters.Add("@pScanCheckPointBy", SqlDbType.VarChar)
                SqlCmd.Parameters(16).Value = IIf(UpdateRow.ScanCheckPointBy Is Nothing, DBNull.Value, UpdateRow.ScanCheckPointBy)
                SqlCmd.Parameters.Add("@pScanKuponMakan", SqlDbType.VarChar)
                SqlCmd.Parameters(17).Value = IIf(UpdateRow.ScanKuponMakan Is Nothing, DBNull.Value, UpdateRow.ScanKuponMakan)
                SqlCmd.Parameters.Add("@pTanggalScanKM", SqlDbType.DateTime)
                SqlCmd.Parameters(18).Value = IIf(UpdateRow.TanggalScanKM Is Nothing, DBNull.Value, UpdateRow.TanggalScanKM)
                SqlCmd.Parameters.Add("@pScanKuponMakanBy", SqlDbType.VarChar)
                SqlCmd.Parameters(19).Value = IIf(UpdateRow.ScanKuponMakanBy Is Nothing, DBNull.Value, UpdateRow.ScanKuponMakanBy)
                SqlCmd.Parameters.Add("@pRefund", SqlDbType.VarChar)
                SqlCmd.Parameters(20).Value = IIf(UpdateRow.Refund Is Nothing, DBNull.Value, UpdateRow.Refund)
                SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlCmd.Parameters(21).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlCmd.Parameters(22).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlCmd.Parameters(23).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlCmd.Parameters(24).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                SqlCmd.Parameters.Add("@pBookingId", SqlDbType.VarChar)
                SqlCmd.Parameters(25).Value = IIf(UpdateRow.BookingId Is Nothing, DBNull.Value, UpdateRow.BookingId)
                SqlCmd.Parameters.Add("@pBookingStatus", SqlDbType.VarChar)
                SqlCmd.Parameters(26).Value = IIf(UpdateRow.BookingStatus Is Nothing, DBNull.Value, UpdateRow.BookingStatus)
                SqlCmd.Parameters.Add("@pIdentityNo", SqlDbType.VarChar)
                SqlCmd.Parameters(27).Value = IIf(UpdateRow.IdentityNo Is Nothing, DBNull.Value, UpdateRow.IdentityNo)
                SqlCmd.Parameters.Add("@pIdentityType", SqlDbType.VarChar)
                SqlCmd.Parameters(28).Value = IIf(UpdateRow.IdentityType Is Nothing, DBNull.Value, UpdateRow.IdentityType)
                ' When the stored key no longer matches any row, the UPDATE changes nothing, and
                ' the read-back under the new key decides what Rows holds.
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                ' The transaction branch mirrors the standalone one but adds all 29 parameters to
                ' the shared command after clearing it.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pkNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = pkNomorBangku
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTiket", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodeTiket
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@ppkNomorBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = UpdateRow.NomorBangku
                SqlTransObj.SqlCmd.Parameters.Add("@pNamaPenumpang", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.NamaPenumpang Is Nothing, DBNull.Value, UpdateRow.NamaPenumpang)
                SqlTransObj.SqlCmd.Parameters.Add("@pNoHP", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.NoHP Is Nothing, DBNull.Value, UpdateRow.NoHP)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanTiket", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.ScanTiket Is Nothing, DBNull.Value, UpdateRow.ScanTiket)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.TanggalScan Is Nothing, DBNull.Value, UpdateRow.TanggalScan)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanTiketBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.ScanTiketBy Is Nothing, DBNull.Value, UpdateRow.ScanTiketBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.KodePickup Is Nothing, DBNull.Value, UpdateRow.KodePickup)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.KodeDestinasi Is Nothing, DBNull.Value, UpdateRow.KodeDestinasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeAgen", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.KodeAgen Is Nothing, DBNull.Value, UpdateRow.KodeAgen)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanCheckPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.ScanCheckPoint Is Nothing, DBNull.Value, UpdateRow.ScanCheckPoint)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScanCP", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.TanggalScanCP Is Nothing, DBNull.Value, UpdateRow.TanggalScanCP)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanCheckPointBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.ScanCheckPointBy Is Nothing, DBNull.Value, UpdateRow.ScanCheckPointBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanKuponMakan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.ScanKuponMakan Is Nothing, DBNull.Value, UpdateRow.ScanKuponMakan)
                SqlTransObj.SqlCmd.Parameters.Add("@pTanggalScanKM", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(UpdateRow.TanggalScanKM Is Nothing, DBNull.Value, UpdateRow.TanggalScanKM)
                SqlTransObj.SqlCmd.Parameters.Add("@pScanKuponMakanBy", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(UpdateRow.ScanKuponMakanBy Is Nothing, DBNull.Value, UpdateRow.ScanKuponMakanBy)
                SqlTransObj.SqlCmd.Parameters.Add("@pRefund", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(UpdateRow.Refund Is Nothing, DBNull.Value, UpdateRow.Refund)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(23).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(24).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                SqlTransObj.SqlCmd.Parameters.Add("@pBookingId", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(25).Value = IIf(UpdateRow.BookingId Is Nothing, DBNull.Value, UpdateRow.BookingId)
                SqlTransObj.SqlCmd.Parameters.Add("@pBookingStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(26).Value = IIf(UpdateRow.BookingStatus Is Nothing, DBNull.Value, UpdateRow.BookingStatus)
                SqlTransObj.SqlCmd.Parameters.Add("@pIdentityNo", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(27).Value = IIf(UpdateRow.IdentityNo Is Nothing, DBNull.Value, UpdateRow.IdentityNo)
                SqlTransObj.SqlCmd.Parameters.Add("@pIdentityType", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(28).Value = IIf(UpdateRow.IdentityType Is Nothing, DBNull.Value, UpdateRow.IdentityType)
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows receives the row read back under the new key. Result is SUCCESS even when the
            ' UPDATE matched nothing, as long as no exception occurred.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED

        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Runs a caller-written SET clause over caller-written filter text. For example, Filter
    ''' "[KodePerjalanan] = 'J01'" with SetValues "[Refund] = 'Y'" produces "... WHERE
    ''' [KodePerjalanan] = 'J01'; UPDATE [Process_Tiket] SET [Refund] = 'Y' WHERE [KodePerjalanan] =
    ''' 'J01';".
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim Execution As New ExecutionResult
        Dim SqlCmd As SqlCommand = Nothing
        Dim SqlRead As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            SqlCmd = New SqlClient.SqlCommand()
            SqlCmd.Connection = New SqlConnection(Me.ConnectionString)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.CommandTimeout = Common.CommandTimeout
            ' SetValues fills {1} and Filter fills {0}, in that index order, regardless of the
            ' argument order in the call.
            SqlCmd.CommandText = String.Format(FProcess_TiketUF, Filter, SetValues)
            SqlCmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_TiketUF, Filter, SetValues)
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlRead = SqlCmd.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlRead = SqlTransObj.SqlCmd.ExecuteReader()
            End If

            ' Rows receives the matched rows with their values before the update, because the
            ' SELECT runs first in the batch.
            Execution.IsHasResult = AssignResult(SqlRead)
            SqlRead.Close()
            SqlRead = Nothing

            Execution.Result = RESULTTYPE.SUCCESS


        Catch ex As Exception
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED


        End Try

        If SqlRead IsNot Nothing Then SqlRead.Close()
        If SqlTransObj Is Nothing Then
            SqlCmd.Connection.Close()
            SqlCmd.Dispose()
        End If
        Me.LastExecutionResult = Execution
        Return Execution

    End Function

    ''' <summary>
    ''' Copies every row staged in InsertRow to the table in one SqlBulkCopy pass. It uses the
    ''' shared transaction when one was supplied, and otherwise a connection opened only for the
    ''' copy.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim Execution As New ExecutionResult
        Try
            Dim dt As New DataTable("Process_Tiket")
            ' Columns added without a type are String columns, so every value is held as text and
            ' SqlBulkCopy converts it to the destination column's type during the copy.
            dt.Columns.Add("KodeTiket")
            dt.Columns.Add("KodePerjalanan")
            dt.Columns.Add("NomorBangku")
            dt.Columns.Add("NamaPenumpang")
            dt.Columns.Add("NoHP")
            dt.Columns.Add("Harga")
            dt.Columns.Add("ScanTiket")
            dt.Columns.Add("TanggalScan")
            dt.Columns.Add("ScanTiketBy")
            dt.Columns.Add("KodePickup")
            dt.Columns.Add("KodeDestinasi")
            dt.Columns.Add("KodeAgen")
            dt.Columns.Add("ScanCheckPoint")
            dt.Columns.Add("TanggalScanCP")
            dt.Columns.Add("ScanCheckPointBy")
            dt.Columns.Add("ScanKuponMakan")
            dt.Columns.Add("TanggalScanKM")
            dt.Columns.Add("ScanKuponMakanBy")
            dt.Columns.Add("Refund")
            dt.Columns.Add("CB")
            dt.Columns.Add("CO")
            dt.Columns.Add("MB")
            dt.Columns.Add("MO")
            dt.Columns.Add("BookingId")
            dt.Columns.Add("BookingStatus")
            dt.Columns.Add("IdentityNo")
            dt.Columns.Add("IdentityType")

            For Each r As Process_TiketRow In Me.InsertRow
                ' Each RowArray is passed to Rows.Add, which assigns its values by position. Their
                ' order must therefore match the 27 columns added above.
                dt.Rows.Add(r.RowArray)
            Next


            ' An empty InsertRow still runs the copy with zero rows and reports SUCCESS.
            If SqlTransObj Is Nothing Then
                Using SqlCon As New SqlClient.SqlConnection(Me.ConnectionString)
                    SqlCon.Open()
                    ' No ColumnMappings are set, so SqlBulkCopy maps columns by ordinal. The
                    ' column order of this DataTable must match the column order of the server
                    ' table.
                    Using BC As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SqlCon)
                        BC.DestinationTableName = "Process_Tiket"
                        BC.WriteToServer(dt)
                    End Using
                    ' The table is disposed only on success. An exception skips this line and
                    ' lands in the catch.
                    dt.Dispose()
                    Execution.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing SqlTrn enlists the copy in the caller's transaction, so it commits or
                ' rolls back with the caller's other statements.
                Using BC As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(SqlTransObj.SqlCon, SqlClient.SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    BC.DestinationTableName = "Process_Tiket"
                    BC.WriteToServer(dt)
                End Using
                dt.Dispose()
                Execution.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            ' Any failure, including a conversion of a text value the destination rejects, becomes
            ' FAILED with the exception message. Rows and InsertRow are left as they were.
            Execution.MessageException = ex.Message
            Execution.Result = RESULTTYPE.FAILED
        End Try
        Me.LastExecutionResult = Execution
        Return Execution
    End Function

    ''' <summary>
    ''' Returns True when at least one row with this key exists. As a side effect it replaces Rows
    ''' and LastExecutionResult through GetDataByKey.
    ''' </summary>
    Public Function IsKeyAvailable(pKodePerjalanan As String, pNomorBangku As String) As Boolean
        Dim ExecResult As ExecutionResult
        Try
            ExecResult = GetDataByKey(pKodePerjalanan, pNomorBangku)
            ' IsHasResult is set only when AssignResult runs. When the query fails, it keeps
            ' whatever value a new ExecutionResult starts with.
            If ExecResult.IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' GetDataByKey already traps errors raised while querying. This catch sees only errors
            ' that escape it, such as a failure to open the connection.
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Public and shared by every query method. It reads only the reader's first result set, which
    ''' is why the delete and filtered-update batches place their SELECT first.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        Dim tmpProcess_TiketRow As Process_TiketRow

        ' Clearing before reading means a reader with no rows, or a statement that returns no
        ' result set, leaves Rows empty and returns False.
        Me.Rows.Clear()
        While Dr.Read
            ' A new instance per row keeps every entry in Rows independent of the others.
            tmpProcess_TiketRow = New Process_TiketRow()

            tmpProcess_TiketRow.KodeTiket = Dr(0)
            tmpProcess_TiketRow.KodePerjalanan = Dr(1)
            tmpProcess_TiketRow.NomorBangku = Dr(2)
            ' IIf evaluates both arms, so Dr(3) is read even when the column is null. That read
            ' returns DBNull, which is then discarded in favour of Nothing.
            tmpProcess_TiketRow.NamaPenumpang = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            tmpProcess_TiketRow.NoHP = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
            If Dr.IsDBNull(5) Then
                tmpProcess_TiketRow.Harga = Nothing
            Else
                ' The value is converted to Double, the same conversion BeginUpdate applies when
                ' filling UpdateRow.
                tmpProcess_TiketRow.Harga = CDbl(Dr(5))
            End If
            tmpProcess_TiketRow.ScanTiket = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
            tmpProcess_TiketRow.TanggalScan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            tmpProcess_TiketRow.ScanTiketBy = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
            tmpProcess_TiketRow.KodePickup = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
            tmpProcess_TiketRow.KodeDestinasi = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
            tmpProcess_TiketRow.KodeAgen = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
            tmpProcess_TiketRow.ScanCheckPoint = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
            tmpProcess_TiketRow.TanggalScanCP = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
            tmpProcess_TiketRow.ScanCheckPointBy = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
            tmpProcess_TiketRow.ScanKuponMakan = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
            tmpProcess_TiketRow.TanggalScanKM = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
            tmpProcess_TiketRow.ScanKuponMakanBy = IIf(Dr.IsDBNull(17), Nothing, Dr(17))
            tmpProcess_TiketRow.Refund = IIf(Dr.IsDBNull(18), Nothing, Dr(18))
            tmpProcess_TiketRow.CB = IIf(Dr.IsDBNull(19), Nothing, Dr(19))
            tmpProcess_TiketRow.CO = IIf(Dr.IsDBNull(20), Nothing, Dr(20))
            tmpProcess_TiketRow.MB = IIf(Dr.IsDBNull(21), Nothing, Dr(21))
            tmpProcess_TiketRow.MO = IIf(Dr.IsDBNull(22), Nothing, Dr(22))
            tmpProcess_TiketRow.BookingId = IIf(Dr.IsDBNull(23), Nothing, Dr(23))
            tmpProcess_TiketRow.BookingStatus = IIf(Dr.IsDBNull(24), Nothing, Dr(24))
            tmpProcess_TiketRow.IdentityNo = IIf(Dr.IsDBNull(25), Nothing, Dr(25))
            tmpProcess_TiketRow.IdentityType = IIf(Dr.IsDBNull(26), Nothing, Dr(26))
            Me.Rows.Add(tmpProcess_TiketRow)
        End While
        ' The return value becomes IsHasResult in every caller. GetData, GetDataByKey,
        ' GetDataFilter and GetDataFilterTopN then decide EMPTY or SUCCESS from Rows.Count.
        If Me.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function



End Class
