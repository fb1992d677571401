Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Wraps the Process_Jadwal table with typed reads and writes over SqlClient. Query methods load
''' results into Rows through AssignResult and store their outcome in LastExecutionResult. Key-based
''' updates run BeginUpdate, then edits to UpdateRow, then Update. Bulk writes run through InsertRow
''' and BulkInsert. An instance either opens its own connection per call from ConnectionString, or
''' reuses the command of a SqlTrans passed to the second constructor. Every method branches on
''' SqlTransObj to choose between the two.
''' </summary>
Public Class Process_Jadwal
    ''' <summary>
    ''' Used only when no SqlTrans was given; each call then opens and closes a fresh connection
    ''' built from it.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed only to ExecuteReader on the own-connection path. CloseConnection ties the
    ''' connection's lifetime to the reader, so closing Dr also closes the connection and the
    ''' explicit Close that follows has nothing left to do. The shared-transaction path ignores this
    ''' field.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Overwritten at the end of each data method with the same object that method returns, so
    ''' callers can inspect the latest outcome later. Update's early return leaves it unchanged. So
    ''' does an exception raised while opening the connection.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult
    ''' <summary>
    ''' Replaced, not appended to, by every call that goes through AssignResult; BeginUpdate empties
    ''' it without refilling it.
    ''' </summary>
    Public Rows As New List(Of Process_JadwalRow)
    Public ReadOnly Property Row() As Process_JadwalRow
        Get
            ' Shortcut to the first loaded row. When Rows is empty the list indexer throws
            ' ArgumentOutOfRangeException, so check RowCount or the Result first.
            Return Rows.Item(0)
        End Get
    End Property
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property
    ''' <summary>
    ''' Builds a new typed DataTable from the current Rows on every read, then hands it to
    ''' Common.ReplaceColumnName with the heading pairs from PrepareNewColName. Nothing is cached,
    ''' so later changes to Rows appear on the next read.
    ''' </summary>
    Public ReadOnly Property Process_JadwalDataTable() As DataTable
        Get
            Dim mDataTable As New DataTable("Process_Jadwal")


            ' The order of these columns is a positional contract with the object array below.
            ' Adding or moving a column means changing both in step; otherwise values land under
            ' the wrong heading or fail the column type.
            mDataTable.Columns.Add("KodePerjalanan", GetType(System.String))
            mDataTable.Columns.Add("KodeRute", GetType(System.String))
            mDataTable.Columns.Add("KodeBus", GetType(System.String))
            mDataTable.Columns.Add("KodeDriver", GetType(System.String))
            mDataTable.Columns.Add("KodeKenek", GetType(System.String))
            mDataTable.Columns.Add("WaktuKeberangkatan", GetType(System.DateTime))
            mDataTable.Columns.Add("WaktuSampai", GetType(System.DateTime))
            mDataTable.Columns.Add("Catatan", GetType(System.String))
            mDataTable.Columns.Add("KodeDriver2", GetType(System.String))
            mDataTable.Columns.Add("Status", GetType(System.String))
            mDataTable.Columns.Add("CB", GetType(System.String))
            mDataTable.Columns.Add("CO", GetType(System.DateTime))
            mDataTable.Columns.Add("MB", GetType(System.String))
            mDataTable.Columns.Add("MO", GetType(System.DateTime))
            mDataTable.Columns.Add("OpenAPI", GetType(System.String))
            mDataTable.Columns.Add("KodeJadwalRute", GetType(System.String))
            mDataTable.Columns.Add("Tripcode", GetType(System.String))
            mDataTable.Columns.Add("KodeRestoran", GetType(System.String))
            mDataTable.Columns.Add("WaktuTibaRestoran", GetType(System.DateTime))
            mDataTable.Columns.Add("Harga", GetType(System.Decimal))
            mDataTable.Columns.Add("PotonganHarga", GetType(System.Decimal))
            For Each R In Rows
                ' The array lists the row's properties in the same order as the columns added
                ' above, because DataRowCollection.Add matches array items to columns by position.
                Dim mRow As Object() = {
                    R.KodePerjalanan,
                    R.KodeRute,
                    R.KodeBus,
                    R.KodeDriver,
                    R.KodeKenek,
                    R.WaktuKeberangkatan,
                    R.WaktuSampai,
                    R.Catatan,
                    R.KodeDriver2,
                    R.Status,
                    R.CB,
                    R.CO,
                    R.MB,
                    R.MO,
                    R.OpenAPI,
                    R.KodeJadwalRute,
                    R.Tripcode,
                    R.KodeRestoran,
                    R.WaktuTibaRestoran,
                    R.Harga,
                    R.PotonganHarga
            }
                mDataTable.Rows.Add(mRow)
            Next
            ' Rebuilt right before use, so the pair list is filled even if the caller never called
            ' PrepareNewColName.
            PrepareNewColName()
            Return Common.ReplaceColumnName(mDataTable, SubColNameList)
        End Get
    End Property
    ''' <summary>
    ''' Pairs of column name and heading consumed by Common.ReplaceColumnName; only
    ''' PrepareNewColName fills it.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)
    Public Sub PrepareNewColName()

        ' Clearing first keeps repeated reads of Process_JadwalDataTable from stacking duplicate
        ' pairs. Without it, each read would add another 21 entries.
        SubColNameList.Clear()
        ' Each pair maps a column name to a heading with spaces between its words, for example
        ' KodePerjalanan to Kode Perjalanan. Short names are spaced letter by letter, so CB
        ' becomes C B.
        SubColNameList.Add(New SubsColName("KodePerjalanan", "Kode Perjalanan"))
        SubColNameList.Add(New SubsColName("KodeRute", "Kode Rute"))
        SubColNameList.Add(New SubsColName("KodeBus", "Kode Bus"))
        SubColNameList.Add(New SubsColName("KodeDriver", "Kode Driver"))
        SubColNameList.Add(New SubsColName("KodeKenek", "Kode Kenek"))
        SubColNameList.Add(New SubsColName("WaktuKeberangkatan", "Waktu Keberangkatan"))
        SubColNameList.Add(New SubsColName("WaktuSampai", "Waktu Sampai"))
        SubColNameList.Add(New SubsColName("Catatan", "Catatan"))
        SubColNameList.Add(New SubsColName("KodeDriver2", "Kode Driver2"))
        SubColNameList.Add(New SubsColName("Status", "Status"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
        SubColNameList.Add(New SubsColName("OpenAPI", "Open A P I"))
        SubColNameList.Add(New SubsColName("KodeJadwalRute", "Kode Jadwal Rute"))
        SubColNameList.Add(New SubsColName("Tripcode", "Tripcode"))
        SubColNameList.Add(New SubsColName("KodeRestoran", "Kode Restoran"))
        SubColNameList.Add(New SubsColName("WaktuTibaRestoran", "Waktu Tiba Restoran"))
        SubColNameList.Add(New SubsColName("Harga", "Harga"))
        SubColNameList.Add(New SubsColName("PotonganHarga", "Potongan Harga"))

    End Sub
    ''' <summary>
    ''' Working copy for the key-based update: BeginUpdate fills it from the database, the caller
    ''' edits its properties, and Update writes every property back. It is a single shared instance,
    ''' so a second BeginUpdate overwrites edits not yet written.
    ''' </summary>
    Public UpdateRow As New Process_JadwalRow
    ''' <summary>
    ''' Rows queued by the caller for BulkInsert; nothing in this class adds to it or clears it.
    ''' </summary>
    Public InsertRow As New List(Of Process_JadwalRow)
    ''' <summary>
    ''' Key recorded by BeginUpdate and used by Update in its WHERE clause; Update does nothing
    ''' while this is Nothing.
    ''' </summary>
    Private pkKodePerjalanan As String = Nothing

    ''' <summary>
    ''' Every SELECT text lists the same 21 columns in one fixed order, and AssignResult reads them
    ''' by ordinal. The column lists and the Dr(n) indexes must therefore change together.
    ''' </summary>
    Private FProcess_JadwalSA As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal];"
    ''' <summary>
    ''' String.Format replaces {0} with a caller-supplied SQL condition, written without the WHERE
    ''' keyword.
    ''' </summary>
    Private FProcess_JadwalSAF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE {0};"
    ''' <summary>
    ''' {1} receives the row count and {0} the filter. For the filter [Status] = 'A' and 5 rows, the
    ''' text becomes SELECT TOP 5 ... WHERE [Status] = 'A';
    ''' </summary>
    Private FProcess_JadwalSAFTOPN As String = "SELECT TOP {1} [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE {0};"
    Private FProcess_JadwalSK As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan;"
    ''' <summary>
    ''' Inserts, then selects by the same key in one batch, so the reader returned to Insert carries
    ''' the row as it was stored.
    ''' </summary>
    Private FProcess_JadwalI As String = "INSERT INTO [Process_Jadwal] ([KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga]) VALUES (@pKodePerjalanan, @pKodeRute, @pKodeBus, @pKodeDriver, @pKodeKenek, @pWaktuKeberangkatan, @pWaktuSampai, @pCatatan, @pKodeDriver2, @pStatus, @pCB, @pCO, @pMB, @pMO, @pOpenAPI, @pKodeJadwalRute, @pTripcode, @pKodeRestoran, @pWaktuTibaRestoran, @pHarga, @pPotonganHarga); SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan;"
    ''' <summary>
    ''' The SELECT runs before the DELETE so the reader still sees the rows about to be removed;
    ''' with the statements swapped it would return nothing.
    ''' </summary>
    Private FProcess_JadwalD As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan; DELETE FROM [Process_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan;"
    ''' <summary>
    ''' Same pattern with the caller's filter placed twice through {0}: once to capture the rows and
    ''' once to delete them.
    ''' </summary>
    Private FProcess_JadwalDF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE {0}; DELETE FROM [Process_Jadwal] WHERE {0};"
    ''' <summary>
    ''' TRUNCATE returns no result set, so Truncate always leaves Rows empty.
    ''' </summary>
    Private FProcess_JadwalT As String = "TRUNCATE TABLE [Process_Jadwal];"
    Private FProcess_JadwalU As String = "UPDATE [Process_Jadwal] SET [KodePerjalanan] = @ppkKodePerjalanan, [KodeRute] = @pKodeRute, [KodeBus] = @pKodeBus, [KodeDriver] = @pKodeDriver, [KodeKenek] = @pKodeKenek, [WaktuKeberangkatan] = @pWaktuKeberangkatan, [WaktuSampai] = @pWaktuSampai, [Catatan] = @pCatatan, [KodeDriver2] = @pKodeDriver2, [Status] = @pStatus, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO, [OpenAPI] = @pOpenAPI, [KodeJadwalRute] = @pKodeJadwalRute, [Tripcode] = @pTripcode, [KodeRestoran] = @pKodeRestoran, [WaktuTibaRestoran] = @pWaktuTibaRestoran, [Harga] = @pHarga, [PotonganHarga] = @pPotonganHarga WHERE [KodePerjalanan] = @pkKodePerjalanan; SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE [KodePerjalanan] = @ppkKodePerjalanan;"
    ''' <summary>
    ''' Selects first and updates second, so the returned rows show values from before SET {1} was
    ''' applied. Rows that stop matching {0} after the update are still captured.
    ''' </summary>
    Private FProcess_JadwalUF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga] FROM [Process_Jadwal] WHERE {0}; UPDATE [Process_Jadwal] SET {1} WHERE {0};"

    ''' <summary>
    ''' Own-connection mode: SqlTransObj stays Nothing, so each call opens its own connection from
    ''' this string.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' When set, every command runs through its SqlCmd and bulk copies run through its SqlCon and
    ''' SqlTrn. This class never opens, closes, commits or rolls back any of them.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Shared-transaction mode: ConnectionString stays empty and is never used.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

    ''' <summary>
    ''' Reads the whole table into Rows and reports EMPTY or SUCCESS by row count, or FAILED with
    ''' the exception message. The other data methods repeat this template: prepare the command for
    ''' the current mode, execute a reader, let AssignResult fill Rows, then close the reader and,
    ''' in own-connection mode, the connection.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalSA
            ' The connection opens here, outside the Try, so a failure to open reaches the caller
            ' as an exception instead of a FAILED result.
            Cmd.Connection.Open()
        Else
            ' In shared mode only the command text and settings are replaced; the connection and
            ' transaction already attached to SqlCmd are reused.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared SqlCmd keeps parameters from whatever ran on it last, so they are
                ' cleared even though this query takes none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' AssignResult returns whether any row was read; IsHasResult and the EMPTY or SUCCESS
            ' choice below both follow from the same Rows count.
            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            ' Setting Dr to Nothing after closing it keeps the cleanup after the Try from closing
            ' it a second time.
            Dr = Nothing

            If Rows.Count = 0 Then
                mExecResult.Result = RESULTTYPE.EMPTY
            Else
                mExecResult.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        ' Reached with an open reader only when an exception came after ExecuteReader. Closing it
        ' frees the connection or the shared command for the next call.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only the own-connection path closes and disposes anything; the shared command belongs to
        ' whoever owns the SqlTrans.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Loads the row whose KodePerjalanan equals the argument, passed as a VarChar parameter rather
    ''' than spliced into the text. EMPTY means no row matched. The argument is not checked for
    ''' Nothing here.
    ''' </summary>
    Public Function GetDataByKey(ByVal pKodePerjalanan As String) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' Parameters are added by name and then set by position, so the Add order fixes
                ' which index each value goes to.
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePerjalanan
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                mExecResult.Result = RESULTTYPE.EMPTY
            Else
                mExecResult.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Filter is placed into the query text by String.Format, not passed as a parameter. It must be
    ''' a complete SQL condition with its literals already quoted, such as [Status] = 'A'. Reader
    ''' handling and result codes match GetData.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FProcess_JadwalSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_JadwalSAF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                mExecResult.Result = RESULTTYPE.EMPTY
            Else
                mExecResult.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Like GetDataFilter, but caps the result with TOP. NumberOfRows is formatted into the text as
    ''' an integer. The query has no ORDER BY, so the server decides which rows TOP keeps.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FProcess_JadwalSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_JadwalSAFTOPN, Filter, NumberOfRows)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                mExecResult.Result = RESULTTYPE.EMPTY
            Else
                mExecResult.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Inserts one row from 21 loosely typed arguments given in column order; any argument that is
    ''' Nothing is sent as DBNull. Because the batch ends with a SELECT by key, Rows then holds the
    ''' stored row and IsHasResult tells whether it was read back.
    ''' </summary>
    Public Function Insert(ByVal pKodePerjalanan As Object, ByVal pKodeRute As Object, ByVal pKodeBus As Object, ByVal pKodeDriver As Object, ByVal pKodeKenek As Object, ByVal pWaktuKeberangkatan As Object, ByVal pWaktuSampai As Object, ByVal pCatatan As Object, ByVal pKodeDriver2 As Object, ByVal pStatus As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object, ByVal pOpenAPI As Object, ByVal pKodeJadwalRute As Object, ByVal pTripcode As Object, ByVal pKodeRestoran As Object, ByVal pWaktuTibaRestoran As Object, ByVal pHarga As Object, ByVal pPotonganHarga As Object) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalI
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                ' IIf evaluates both branches before choosing; here both are plain values. The
                ' result is DBNull for Nothing and the argument itself otherwise.
                Cmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                Cmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(pKodeDriver Is Nothing, DBNull.Value, pKodeDriver)
                Cmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = IIf(pKodeKenek Is Nothing, DBNull.Value, pKodeKenek)
                ' Date columns use SqlDbType.DateTime. SqlClient converts the Object value when
                ' the command executes, inside the Try, so a value that cannot be converted ends
                ' as FAILED.
                Cmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                Cmd.Parameters(5).Value = IIf(pWaktuKeberangkatan Is Nothing, DBNull.Value, pWaktuKeberangkatan)
                Cmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                Cmd.Parameters(6).Value = IIf(pWaktuSampai Is Nothing, DBNull.Value, pWaktuSampai)
                Cmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                Cmd.Parameters(7).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                Cmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                Cmd.Parameters(8).Value = IIf(pKodeDriver2 Is Nothing, DBNull.Value, pKodeDriver2)
                Cmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                Cmd.Parameters(9).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                Cmd.Parameters(10).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                Cmd.Parameters(11).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                Cmd.Parameters(12).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                Cmd.Parameters(13).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                Cmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                Cmd.Parameters(14).Value = IIf(pOpenAPI Is Nothing, DBNull.Value, pOpenAPI)
                Cmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                Cmd.Parameters(15).Value = IIf(pKodeJadwalRute Is Nothing, DBNull.Value, pKodeJadwalRute)
                Cmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                Cmd.Parameters(16).Value = IIf(pTripcode Is Nothing, DBNull.Value, pTripcode)
                Cmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                Cmd.Parameters(17).Value = IIf(pKodeRestoran Is Nothing, DBNull.Value, pKodeRestoran)
                Cmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                Cmd.Parameters(18).Value = IIf(pWaktuTibaRestoran Is Nothing, DBNull.Value, pWaktuTibaRestoran)
                ' Harga and PotonganHarga go out as SqlDbType.Decimal, following the same
                ' Nothing-to-DBNull rule.
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(19).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                Cmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                Cmd.Parameters(20).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared branch clears whatever the previous command left on SqlCmd, then adds
                ' the same 21 parameters in the same order.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pKodeDriver Is Nothing, DBNull.Value, pKodeDriver)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pKodeKenek Is Nothing, DBNull.Value, pKodeKenek)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pWaktuKeberangkatan Is Nothing, DBNull.Value, pWaktuKeberangkatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pWaktuSampai Is Nothing, DBNull.Value, pWaktuSampai)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pKodeDriver2 Is Nothing, DBNull.Value, pKodeDriver2)
                SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                SqlTransObj.SqlCmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(pOpenAPI Is Nothing, DBNull.Value, pOpenAPI)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(pKodeJadwalRute Is Nothing, DBNull.Value, pKodeJadwalRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(pTripcode Is Nothing, DBNull.Value, pTripcode)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(pKodeRestoran Is Nothing, DBNull.Value, pKodeRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(pWaktuTibaRestoran Is Nothing, DBNull.Value, pWaktuTibaRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            ' SUCCESS is set without looking at the row count, unlike the Get methods, which
            ' report EMPTY when nothing comes back.
            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Deletes the row with the given key and leaves the deleted row in Rows, since the batch
    ''' selects before deleting. A key with no match still reports SUCCESS; check IsHasResult to
    ''' know whether anything was removed.
    ''' </summary>
    Public Function DeleteByKey(ByVal pKodePerjalanan As String) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalD
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePerjalanan
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Deletes every row that matches the condition text after capturing those rows into Rows. The
    ''' same filter string drives both statements. Result is SUCCESS even when nothing matched, with
    ''' IsHasResult False.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FProcess_JadwalDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_JadwalDF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Empties the table with TRUNCATE TABLE. The reader still goes through AssignResult, which
    ''' clears Rows and returns False. So IsHasResult is False and Result is SUCCESS unless the
    ''' statement throws.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalT
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' First step of a key-based update: records the key in pkKodePerjalanan, then reads the
    ''' current row into UpdateRow so the caller can edit it before calling Update. Result is
    ''' SUCCESS when a row was read and EMPTY otherwise.
    ''' </summary>
    Public Function BeginUpdate(ByVal pKodePerjalanan As String) As ExecutionResult
        ' The key is recorded before the query runs, so it stays set even when no row matches or
        ' the read fails. In that case UpdateRow keeps whatever values it already held.
        pkKodePerjalanan = pKodePerjalanan
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodePerjalanan
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePerjalanan
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Rows is cleared so it does not show results from an earlier call; this method reads
            ' into UpdateRow instead of filling Rows.
            Rows.Clear()
            ' Each row read overwrites the same UpdateRow, so if more than one row came back, the
            ' last one would remain.
            Do While Dr.Read()
                mExecResult.IsHasResult = True
                ' KodePerjalanan and KodeRute are copied without an IsDBNull check, so these
                ' columns are expected to hold values; every other column maps DBNull to Nothing.
                UpdateRow.KodePerjalanan = Dr(0)
                UpdateRow.KodeRute = Dr(1)
                UpdateRow.KodeBus = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
                UpdateRow.KodeDriver = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
                UpdateRow.KodeKenek = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
                UpdateRow.WaktuKeberangkatan = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
                UpdateRow.WaktuSampai = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
                UpdateRow.Catatan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
                UpdateRow.KodeDriver2 = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
                UpdateRow.Status = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
                UpdateRow.CB = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
                UpdateRow.CO = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
                UpdateRow.MB = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
                UpdateRow.MO = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
                UpdateRow.OpenAPI = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
                UpdateRow.KodeJadwalRute = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
                UpdateRow.Tripcode = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
                UpdateRow.KodeRestoran = IIf(Dr.IsDBNull(17), Nothing, Dr(17))
                UpdateRow.WaktuTibaRestoran = IIf(Dr.IsDBNull(18), Nothing, Dr(18))
                ' Harga and PotonganHarga pass through CDbl when present and become Nothing when
                ' the column is DBNull.
                If Dr.IsDBNull(19) Then
                    UpdateRow.Harga = Nothing
                Else
                    UpdateRow.Harga = CDbl(Dr(19))
                End If
                If Dr.IsDBNull(20) Then
                    UpdateRow.PotonganHarga = Nothing
                Else
                    UpdateRow.PotonganHarga = CDbl(Dr(20))
                End If
            Loop

            Dr.Close()
            Dr = Nothing

            ' IsHasResult is set only inside the loop, so it is True only when at least one row
            ' was read.
            mExecResult.Result = If(mExecResult.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Writes every field of UpdateRow to the row located by the key that BeginUpdate recorded,
    ''' then reads that row back into Rows under its possibly new key. Without a recorded key it
    ''' returns a new ExecutionResult at once, touching neither the database nor
    ''' LastExecutionResult.
    ''' </summary>
    Public Function Update() As ExecutionResult
        If pkKodePerjalanan = Nothing Then
            Return New ExecutionResult
        End If
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = FProcess_JadwalU
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FProcess_JadwalU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' In own-connection mode, this reloads the row by the original key through
                ' GetDataByKey on a separate connection. That call replaces Rows and
                ' LastExecutionResult before the update runs.
                GetDataByKey(pkKodePerjalanan)
                ' Indices here run one higher than in Insert: the original key takes index 0 and
                ' the new key index 1, for 22 parameters in all.
                Cmd.Parameters.Add("@pkKodePerjalanan", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pkKodePerjalanan
                Cmd.Parameters.Add("@ppkKodePerjalanan", SqlDbType.VarChar)
                ' The new key comes from UpdateRow. Leaving KodePerjalanan unchanged keeps the
                ' row's key; setting it to another value renames the row.
                Cmd.Parameters(1).Value = UpdateRow.KodePerjalanan
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = UpdateRow.KodeRute
                Cmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                Cmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                Cmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                Cmd.Parameters(5).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                Cmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                Cmd.Parameters(6).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                Cmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                Cmd.Parameters(7).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                Cmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                Cmd.Parameters(8).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                Cmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                Cmd.Parameters(9).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                Cmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                Cmd.Parameters(10).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                Cmd.Parameters(11).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                Cmd.Parameters(12).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                Cmd.Parameters(13).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                Cmd.Parameters(14).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                Cmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                Cmd.Parameters(15).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                Cmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                Cmd.Parameters(16).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                Cmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                Cmd.Parameters(17).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                Cmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                Cmd.Parameters(18).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                Cmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                Cmd.Parameters(19).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                Cmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                Cmd.Parameters(20).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                Cmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                Cmd.Parameters(21).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command gets the same 22 parameters in the same order. This branch
                ' does not reload the row first.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                SqlTransObj.SqlCmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Rows now holds the row read back by the trailing SELECT under the new key. Result is
            ' SUCCESS whether or not the UPDATE matched anything, so IsHasResult signals that the
            ' row exists.
            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Applies a caller-written SET clause to every row that matches Filter; String.Format places
    ''' both into the text. For Filter [Status] = 'A' and SetValues [Status] = 'B', the batch loads
    ''' the matching rows, still showing 'A', into Rows, then updates them to 'B'.
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim mExecResult As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = Common.CommandTimeout
            Cmd.CommandText = String.Format(FProcess_JadwalUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FProcess_JadwalUF, Filter, SetValues)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            mExecResult.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            mExecResult.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function
    ''' <summary>
    ''' Copies every row queued in InsertRow to the table in one SqlBulkCopy operation. Without
    ''' column mappings, SqlBulkCopy matches source to destination columns by position, so each
    ''' RowArray must list values in the table's column order. Rows and IsHasResult are not touched.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult

        Dim mExecResult As New ExecutionResult
        Try
            Dim dt As New DataTable("Process_Jadwal")
            ' Columns added without a type default to String. SqlBulkCopy converts values to the
            ' destination column types while writing, and a failed conversion lands in the Catch
            ' as FAILED.
            dt.Columns.Add("KodePerjalanan")
            dt.Columns.Add("KodeRute")
            dt.Columns.Add("KodeBus")
            dt.Columns.Add("KodeDriver")
            dt.Columns.Add("KodeKenek")
            dt.Columns.Add("WaktuKeberangkatan")
            dt.Columns.Add("WaktuSampai")
            dt.Columns.Add("Catatan")
            dt.Columns.Add("KodeDriver2")
            dt.Columns.Add("Status")
            dt.Columns.Add("CB")
            dt.Columns.Add("CO")
            dt.Columns.Add("MB")
            dt.Columns.Add("MO")
            dt.Columns.Add("OpenAPI")
            dt.Columns.Add("KodeJadwalRute")
            dt.Columns.Add("Tripcode")
            dt.Columns.Add("KodeRestoran")
            dt.Columns.Add("WaktuTibaRestoran")
            dt.Columns.Add("Harga")
            dt.Columns.Add("PotonganHarga")

            ' InsertRow is read but not cleared, so calling BulkInsert twice without emptying it
            ' writes the same rows again. An empty InsertRow writes nothing and reports SUCCESS.
            For Each i In InsertRow
                dt.Rows.Add(i.RowArray)
            Next

            If SqlTransObj Is Nothing Then
                Using sqlcon As New SqlConnection(ConnectionString)
                    sqlcon.Open()
                    ' The Using blocks dispose the bulk copy and close the connection even when
                    ' WriteToServer throws.
                    Using bc As SqlBulkCopy = New SqlBulkCopy(sqlcon)
                        bc.DestinationTableName = "Process_Jadwal"
                        bc.WriteToServer(dt)
                    End Using
                    dt.Dispose()
                    mExecResult.Result = RESULTTYPE.SUCCESS
                    ' Exit Try leaves after the inner Using has disposed the bulk copy; the outer
                    ' Using still closes the connection on the way out, and control goes straight
                    ' to storing the result.
                    Exit Try
                End Using
            Else
                ' In shared mode the copy is bound to the caller's connection and transaction, so
                ' its rows commit or roll back with the rest of that transaction.
                Using bc As SqlBulkCopy = New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.[Default], SqlTransObj.SqlTrn)
                    bc.DestinationTableName = "Process_Jadwal"
                    bc.WriteToServer(dt)
                End Using
                dt.Dispose()
                mExecResult.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            mExecResult.MessageException = ex.Message
            mExecResult.Result = RESULTTYPE.FAILED
        End Try
        LastExecutionResult = mExecResult
        Return mExecResult
    End Function

    ''' <summary>
    ''' Returns True when a row with the given key exists, by running GetDataByKey and reading
    ''' IsHasResult. Query errors inside GetDataByKey already yield False; this Catch also turns a
    ''' failure to open the connection into False. Rows and LastExecutionResult are replaced as a
    ''' side effect.
    ''' </summary>
    Public Function IsKeyAvailable(ByVal pKodePerjalanan As String) As Boolean
        Try
            If GetDataByKey(pKodePerjalanan).IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Used by every reader-based method except BeginUpdate. Clears Rows, then builds one
    ''' Process_JadwalRow per record by column ordinal, in the order of the SELECT lists, and
    ''' returns True when at least one row was added. The caller keeps the reader and closes it.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        Rows.Clear()
        Do While Dr.Read()
            Dim newProcess_JadwalRow As New Process_JadwalRow
            ' The first two columns are assigned directly. The others go through IIf, which maps
            ' DBNull to Nothing and otherwise passes the reader's value through.
            newProcess_JadwalRow.KodePerjalanan = Dr(0)
            newProcess_JadwalRow.KodeRute = Dr(1)
            newProcess_JadwalRow.KodeBus = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            newProcess_JadwalRow.KodeDriver = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            newProcess_JadwalRow.KodeKenek = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
            newProcess_JadwalRow.WaktuKeberangkatan = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
            newProcess_JadwalRow.WaktuSampai = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
            newProcess_JadwalRow.Catatan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            newProcess_JadwalRow.KodeDriver2 = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
            newProcess_JadwalRow.Status = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
            newProcess_JadwalRow.CB = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
            newProcess_JadwalRow.CO = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
            newProcess_JadwalRow.MB = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
            newProcess_JadwalRow.MO = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
            newProcess_JadwalRow.OpenAPI = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
            newProcess_JadwalRow.KodeJadwalRute = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
            newProcess_JadwalRow.Tripcode = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
            newProcess_JadwalRow.KodeRestoran = IIf(Dr.IsDBNull(17), Nothing, Dr(17))
            newProcess_JadwalRow.WaktuTibaRestoran = IIf(Dr.IsDBNull(18), Nothing, Dr(18))
            If Dr.IsDBNull(19) Then
                newProcess_JadwalRow.Harga = Nothing
            Else
                ' Converted with CDbl before it is assigned to Harga; PotonganHarga below follows
                ' the same rule.
                newProcess_JadwalRow.Harga = CDbl(Dr(19))
            End If
            If Dr.IsDBNull(20) Then
                newProcess_JadwalRow.PotonganHarga = Nothing
            Else
                newProcess_JadwalRow.PotonganHarga = CDbl(Dr(20))
            End If
            Rows.Add(newProcess_JadwalRow)
        Loop
        ' The Get methods derive EMPTY or SUCCESS from this same Rows count, so the flag and their
        ' Result always agree.
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
