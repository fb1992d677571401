Imports System.Web
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Data.SqlClient

''' <summary>
''' Reads and writes the [View_Jadwal] object through SQL text templates and maps each record to a
''' View_JadwalRow. Each data method either opens its own SqlConnection from ConnectionString or,
''' when the object is built with a SqlTrans, reuses the command held by that object. Query results
''' pass through AssignResult into Rows, which Row, RowCount and View_JadwalDataTable expose.
''' BeginUpdate instead fills UpdateRow, which Update and UpdateNoSelect write back, and BulkInsert
''' sends the InsertRow list. Each data method stores its outcome in LastExecutionResult, and an
''' exception raised inside its Try block becomes a FAILED result.
''' </summary>
Public Class View_Jadwal
    ''' <summary>
    ''' Used only in standalone mode. Each data method builds a new SqlConnection from this string,
    ''' opens it, and closes it again before returning.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader only on the standalone branch. With the default CloseConnection,
    ''' closing the reader also closes that private connection. The shared-command branch never uses
    ''' this value.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Replaced at the end of each data method by the same object the method returns.
    ''' IsKeyAvailable changes it indirectly, because it calls GetDataByKey.
    ''' </summary>
    Public LastExecutionResult As ExecutionResult = New ExecutionResult()

    ''' <summary>
    ''' AssignResult clears and refills this list, and BeginUpdate clears it. Row, RowCount and
    ''' View_JadwalDataTable all read it, so it reflects whichever of those last ran.
    ''' </summary>
    Public Rows As New List(Of View_JadwalRow)
    ''' <summary>
    ''' A single shared row object. BeginUpdate copies a record into it, and Update and
    ''' UpdateNoSelect read every field from it. A caller can also fill it directly before updating.
    ''' </summary>
    Public UpdateRow As New View_JadwalRow
    ''' <summary>
    ''' Staging list that only BulkInsert reads. This class never clears it, so entries stay until
    ''' the caller removes them.
    ''' </summary>
    Public InsertRow As New List(Of View_JadwalRow)
    ''' <summary>
    ''' Returns the first entry of Rows, which suits single-record results. List.Item(0) throws
    ''' ArgumentOutOfRangeException when Rows is empty, so check RowCount or an EMPTY result first.
    ''' </summary>
    Public ReadOnly Property Row As View_JadwalRow
        Get
            Return Rows.Item(0)

        End Get

    End Property
    ''' <summary>
    ''' Equals the number of records last placed in Rows. It is 0 after InsertNoSelect,
    ''' UpdateNoSelect, Truncate or BeginUpdate, because each of those leaves Rows empty.
    ''' </summary>
    Public ReadOnly Property RowCount As Integer
        Get
            Return Rows.Count

        End Get

    End Property
    ''' <summary>
    ''' Builds a brand-new DataTable from Rows on every access. Edits to the returned table never
    ''' reach Rows, and each read costs a full copy.
    ''' </summary>
    Public ReadOnly Property View_JadwalDataTable As DataTable
        Get

            ' Column order here must match the index order of _RowValues below, because
            ' DataRowCollection.Add places array items by position, not by name.
            Dim _View_JadwalDataTable As New DataTable("View_Jadwal")
            _View_JadwalDataTable.Columns.Add("KodePerjalanan", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeRute", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeBus", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeDriver", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeKenek", GetType(String))
            _View_JadwalDataTable.Columns.Add("WaktuKeberangkatan", GetType(Date))
            _View_JadwalDataTable.Columns.Add("WaktuSampai", GetType(Date))
            _View_JadwalDataTable.Columns.Add("Catatan", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeDriver2", GetType(String))
            _View_JadwalDataTable.Columns.Add("Status", GetType(String))
            _View_JadwalDataTable.Columns.Add("CB", GetType(String))
            _View_JadwalDataTable.Columns.Add("CO", GetType(Date))
            _View_JadwalDataTable.Columns.Add("MB", GetType(String))
            _View_JadwalDataTable.Columns.Add("MO", GetType(Date))
            _View_JadwalDataTable.Columns.Add("OpenAPI", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeJadwalRute", GetType(String))
            _View_JadwalDataTable.Columns.Add("Tripcode", GetType(String))
            _View_JadwalDataTable.Columns.Add("KodeRestoran", GetType(String))
            _View_JadwalDataTable.Columns.Add("WaktuTibaRestoran", GetType(Date))
            _View_JadwalDataTable.Columns.Add("Harga", GetType(Decimal))
            _View_JadwalDataTable.Columns.Add("PotonganHarga", GetType(Decimal))
            _View_JadwalDataTable.Columns.Add("TipeBangku", GetType(String))
            _View_JadwalDataTable.Columns.Add("RN", GetType(Object))

            Dim _Row As View_JadwalRow
            For Each _Row In Rows

                ' An upper bound of 22 gives 23 slots, indexes 0 through 22, one per column added
                ' above. Adding a column means raising this bound and adding one more assignment.
                Dim _RowValues(22) As Object
                _RowValues(0) = _Row.KodePerjalanan
                _RowValues(1) = _Row.KodeRute
                _RowValues(2) = _Row.KodeBus
                _RowValues(3) = _Row.KodeDriver
                _RowValues(4) = _Row.KodeKenek
                _RowValues(5) = _Row.WaktuKeberangkatan
                _RowValues(6) = _Row.WaktuSampai
                _RowValues(7) = _Row.Catatan
                _RowValues(8) = _Row.KodeDriver2
                _RowValues(9) = _Row.Status
                _RowValues(10) = _Row.CB
                _RowValues(11) = _Row.CO
                _RowValues(12) = _Row.MB
                _RowValues(13) = _Row.MO
                _RowValues(14) = _Row.OpenAPI
                _RowValues(15) = _Row.KodeJadwalRute
                _RowValues(16) = _Row.Tripcode
                _RowValues(17) = _Row.KodeRestoran
                _RowValues(18) = _Row.WaktuTibaRestoran
                _RowValues(19) = _Row.Harga
                _RowValues(20) = _Row.PotonganHarga
                _RowValues(21) = _Row.TipeBangku
                _RowValues(22) = _Row.RN
                ' Each array becomes one DataRow. An empty Rows list yields a table with all 23
                ' columns and no rows.
                _View_JadwalDataTable.Rows.Add(_RowValues)

            Next
            ' This must run before ReplaceColumnName, because SubColNameList is only populated
            ' here. Since the property calls it on every access, the list is rebuilt each time.
            PrepareNewColName()

            ' Hands the finished table and the name pairs to Common.ReplaceColumnName and returns
            ' whatever table that call gives back.
            Return Common.ReplaceColumnName(_View_JadwalDataTable, SubColNameList)

        End Get

    End Property
    ''' <summary>
    ''' Fills SubColNameList with pairs of a raw column name and a spaced label, e.g.
    ''' "WaktuKeberangkatan" with "Waktu Keberangkatan". The pairs follow the same order as the
    ''' table's columns.
    ''' </summary>
    Public Sub PrepareNewColName()
        ' Clearing first keeps the list at exactly 23 pairs. Without it, each access of
        ' View_JadwalDataTable would append another full set of duplicate pairs.
        SubColNameList.Clear()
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
        SubColNameList.Add(New SubsColName("TipeBangku", "Tipe Bangku"))
        SubColNameList.Add(New SubsColName("RN", "R N"))
    End Sub

    ''' <summary>
    ''' Holds the pairs built by PrepareNewColName. It is created as part of constructing the
    ''' object, so it exists before any property call even though it is declared after its first
    ''' use.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)

#Region "Constructor"
    ''' <summary>
    ''' Standalone mode: SqlTransObj stays Nothing, so every data method opens and closes its own
    ''' connection built from this string.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub
    ''' <summary>
    ''' Nothing selects standalone mode. When set, methods reuse SqlTransObj.SqlCmd and never open,
    ''' close or dispose it, which leaves those steps to whoever owns the object.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Shared mode: ConnectionString stays empty here. Passing Nothing would send every method down
    ''' the standalone branch with that empty string.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub
#End Region

#Region "Query Property"
    ''' <summary>
    ''' Selects all 23 columns in the order AssignResult reads them by ordinal. Any change to this
    ''' column list needs a matching change there and in every other SELECT below.
    ''' </summary>
    Private FView_JadwalSA As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal];"

    ''' <summary>
    ''' String.Format places the caller's filter into {0} verbatim. It must therefore be a complete
    ''' SQL predicate such as [Status] = 'A', with any literal values already written as valid SQL.
    ''' </summary>
    Private FView_JadwalSAF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE {0};"

    ''' <summary>
    ''' {0} takes the filter and {1} the row count. TOP without an ORDER BY lets the server choose
    ''' which matching rows come back.
    ''' </summary>
    Private FView_JadwalSAFTOPN As String = "SELECT TOP {1} [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE {0};"

    ''' <summary>
    ''' GetDataByKey and BeginUpdate both use this text unchanged and add no parameters to it.
    ''' </summary>
    Private FView_JadwalSK As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE ;"

    Private FView_JadwalI As String = "INSERT INTO [View_Jadwal] ([KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN]) VALUES (@pKodePerjalanan, @pKodeRute, @pKodeBus, @pKodeDriver, @pKodeKenek, @pWaktuKeberangkatan, @pWaktuSampai, @pCatatan, @pKodeDriver2, @pStatus, @pCB, @pCO, @pMB, @pMO, @pOpenAPI, @pKodeJadwalRute, @pTripcode, @pKodeRestoran, @pWaktuTibaRestoran, @pHarga, @pPotonganHarga, @pTipeBangku, @pRN); SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan;"
    ''' <summary>
    ''' INSERT alone: the reader receives no result set, so AssignResult leaves Rows empty.
    ''' </summary>
    Private FView_JadwalI_NS As String = "INSERT INTO [View_Jadwal] ([KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN]) VALUES (@pKodePerjalanan, @pKodeRute, @pKodeBus, @pKodeDriver, @pKodeKenek, @pWaktuKeberangkatan, @pWaktuSampai, @pCatatan, @pKodeDriver2, @pStatus, @pCB, @pCO, @pMB, @pMO, @pOpenAPI, @pKodeJadwalRute, @pTripcode, @pKodeRestoran, @pWaktuTibaRestoran, @pHarga, @pPotonganHarga, @pTipeBangku, @pRN);"
    ''' <summary>
    ''' The SELECT precedes the DELETE in the batch, so the reader returns rows as they stood before
    ''' removal.
    ''' </summary>
    Private FView_JadwalD As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE ; DELETE FROM [View_Jadwal] WHERE ;"

    ''' <summary>
    ''' The same {0} fills both WHERE clauses. The SELECT therefore returns exactly the rows the
    ''' DELETE then removes, captured before deletion.
    ''' </summary>
    Private FView_JadwalDF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE {0}; DELETE FROM [View_Jadwal] WHERE {0};"

    ''' <summary>
    ''' TRUNCATE returns no rows, so the caller gets SUCCESS with IsHasResult False.
    ''' </summary>
    Private FView_JadwalT As String = "TRUNCATE TABLE [View_Jadwal];"

    ''' <summary>
    ''' KodePerjalanan is both the match key and a SET target bound to the same parameter, so a row
    ''' keeps its key. The trailing SELECT returns the row with its new values.
    ''' </summary>
    Private FView_JadwalU As String = "UPDATE [View_Jadwal] SET [KodePerjalanan] = @pKodePerjalanan, [KodeRute] = @pKodeRute, [KodeBus] = @pKodeBus, [KodeDriver] = @pKodeDriver, [KodeKenek] = @pKodeKenek, [WaktuKeberangkatan] = @pWaktuKeberangkatan, [WaktuSampai] = @pWaktuSampai, [Catatan] = @pCatatan, [KodeDriver2] = @pKodeDriver2, [Status] = @pStatus, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO, [OpenAPI] = @pOpenAPI, [KodeJadwalRute] = @pKodeJadwalRute, [Tripcode] = @pTripcode, [KodeRestoran] = @pKodeRestoran, [WaktuTibaRestoran] = @pWaktuTibaRestoran, [Harga] = @pHarga, [PotonganHarga] = @pPotonganHarga, [TipeBangku] = @pTipeBangku, [RN] = @pRN WHERE [KodePerjalanan] = @pKodePerjalanan; SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE [KodePerjalanan] = @pKodePerjalanan;"
    ''' <summary>
    ''' The same UPDATE without the SELECT, so nothing comes back for AssignResult to read.
    ''' </summary>
    Private FView_JadwalU_NS As String = "UPDATE [View_Jadwal] SET [KodePerjalanan] = @pKodePerjalanan, [KodeRute] = @pKodeRute, [KodeBus] = @pKodeBus, [KodeDriver] = @pKodeDriver, [KodeKenek] = @pKodeKenek, [WaktuKeberangkatan] = @pWaktuKeberangkatan, [WaktuSampai] = @pWaktuSampai, [Catatan] = @pCatatan, [KodeDriver2] = @pKodeDriver2, [Status] = @pStatus, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO, [OpenAPI] = @pOpenAPI, [KodeJadwalRute] = @pKodeJadwalRute, [Tripcode] = @pTripcode, [KodeRestoran] = @pKodeRestoran, [WaktuTibaRestoran] = @pWaktuTibaRestoran, [Harga] = @pHarga, [PotonganHarga] = @pPotonganHarga, [TipeBangku] = @pTipeBangku, [RN] = @pRN WHERE [KodePerjalanan] = @pKodePerjalanan;"

    ''' <summary>
    ''' {0} is the WHERE predicate, used twice, and {1} is a raw SET list. The SELECT runs before
    ''' the UPDATE, so the returned rows hold their values from before the change.
    ''' </summary>
    Private FView_JadwalUF As String = "SELECT [KodePerjalanan], [KodeRute], [KodeBus], [KodeDriver], [KodeKenek], [WaktuKeberangkatan], [WaktuSampai], [Catatan], [KodeDriver2], [Status], [CB], [CO], [MB], [MO], [OpenAPI], [KodeJadwalRute], [Tripcode], [KodeRestoran], [WaktuTibaRestoran], [Harga], [PotonganHarga], [TipeBangku], [RN] FROM [View_Jadwal] WHERE {0}; UPDATE [View_Jadwal] SET {1} WHERE {0};"

#End Region

#Region "Data Retrieval Function"


    ''' <summary>
    ''' Loads every record into Rows and classifies the outcome. The result is EMPTY for no rows,
    ''' SUCCESS otherwise, and FAILED with the exception message if execution or reading throws.
    ''' </summary>
    Public Function GetData() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        ' Chooses between a private connection and the shared command. The same test later decides
        ' which execute call and which cleanup run, so the three checks must stay in step.
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            ' The timeout is set on every call because the shared command may still carry another
            ' value from earlier code.
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalSA
            ' Open runs before the Try, so a connection failure escapes the method as an exception
            ' and LastExecutionResult is not updated.
            _SqlComm.Connection.Open()

        Else

            ' The shared command is reused, so its CommandType, timeout and CommandText are
            ' overwritten on each call and any earlier text is lost.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalSA

        End If

        Try
            If SqlTransObj Is Nothing Then
                ' With CommandBehaviour left at CloseConnection, closing this reader also closes
                ' the private connection.
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                ' Removes parameters left on the shared command by an earlier Insert or Update
                ' call, since this SELECT needs none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                ' Uses the default behaviour, so closing the reader leaves the shared connection
                ' open for later calls through the same SqlTrans.
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' AssignResult clears Rows and refills it from the reader. If it throws partway, Rows
            ' keeps the records read up to that point.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            ' Setting the variable to Nothing marks the reader as handled, so the check after the
            ' Try does not close it a second time.
            _SqlDR = Nothing

            ' The classification uses Rows.Count, which equals what AssignResult just read. For
            ' example, 0 records gives EMPTY and 5 records gives SUCCESS.
            If Rows.Count = 0 Then
                _Result.Result = RESULTTYPE.EMPTY
            Else
                _Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            ' Only the message is kept and the exception itself is swallowed, so callers must
            ' inspect Result. If the failure came before AssignResult ran, Rows still holds the
            ' previous call's records.
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try

        ' Runs only when an exception left the reader open, and releases it before the connection
        ' is closed.
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            ' Close on a connection that CloseConnection already shut does nothing, so this step
            ' is harmless in that case. Dispose then releases the command object.
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If

        ' Stored so that later code can check the outcome without holding on to the return value.
        LastExecutionResult = _Result
        Return _Result

    End Function




    ''' <summary>
    ''' Same flow and result rules as GetData, but it runs FView_JadwalSK. Update, UpdateNoSelect
    ''' and IsKeyAvailable call it, so its effects on Rows and LastExecutionResult also happen
    ''' inside those calls.
    ''' </summary>
    Public Function GetDataByKey() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalSK
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalSK

        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' IsKeyAvailable reports exactly this flag, so it decides that method's answer.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing

            If Rows.Count = 0 Then
                _Result.Result = RESULTTYPE.EMPTY
            Else
                _Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function

    ''' <summary>
    ''' Loads the records matching a caller-written predicate into Rows. The EMPTY, SUCCESS and
    ''' FAILED rules are the same as in GetData.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            ' Example: Filter "[Status] = 'A'" produces SELECT ... FROM [View_Jadwal] WHERE
            ' [Status] = 'A';. An empty Filter leaves nothing after WHERE, the server raises a
            ' syntax error, and the method returns FAILED.
            _SqlComm.CommandText = String.Format(FView_JadwalSAF, Filter)
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FView_JadwalSAF, Filter)

        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing

            If Rows.Count = 0 Then
                _Result.Result = RESULTTYPE.EMPTY
            Else
                _Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function


    ''' <summary>
    ''' Like GetDataFilter, but it caps the number of records, so Rows ends with at most
    ''' NumberOfRows entries.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            ' Filter fills {0} and NumberOfRows fills {1}: Filter "1=1" with 10 gives SELECT TOP
            ' 10 ... WHERE 1=1;. A count of 0 yields EMPTY, and a negative count is refused by the
            ' server and returns FAILED.
            _SqlComm.CommandText = String.Format(FView_JadwalSAFTOPN, Filter, NumberOfRows)
            _SqlComm.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FView_JadwalSAFTOPN, Filter, NumberOfRows)
        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing

            If Rows.Count = 0 Then
                _Result.Result = RESULTTYPE.EMPTY
            Else
                _Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result
    End Function

#End Region

#Region "Data Manipulation Function"


    ''' <summary>
    ''' Adds one record from 23 positional values and reads it back. Rows ends with the stored row
    ''' found by KodePerjalanan, and IsHasResult says whether the SELECT found it. Result is SUCCESS
    ''' whenever nothing throws.
    ''' </summary>
    Public Function Insert(ByVal pKodePerjalanan As Object, ByVal pKodeRute As Object, ByVal pKodeBus As Object, ByVal pKodeDriver As Object, ByVal pKodeKenek As Object, ByVal pWaktuKeberangkatan As Object, ByVal pWaktuSampai As Object, ByVal pCatatan As Object, ByVal pKodeDriver2 As Object, ByVal pStatus As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object, ByVal pOpenAPI As Object, ByVal pKodeJadwalRute As Object, ByVal pTripcode As Object, ByVal pKodeRestoran As Object, ByVal pWaktuTibaRestoran As Object, ByVal pHarga As Object, ByVal pPotonganHarga As Object, ByVal pTipeBangku As Object, ByVal pRN As Object) As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalI
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalI

        End If


        Try
            If SqlTransObj Is Nothing Then

                ' Each parameter is set by index right after its Add, so the Add order fixes
                ' indexes 0 to 22. Inserting a parameter in the middle would shift every later
                ' index.
                _SqlComm.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                ' A Nothing argument becomes DBNull.Value, so the column is written as NULL. A
                ' parameter left with a null Value would instead be reported by ADO.NET as not
                ' supplied, and the command would fail.
                _SqlComm.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                _SqlComm.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                _SqlComm.Parameters(1).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                _SqlComm.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                _SqlComm.Parameters(2).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                _SqlComm.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                _SqlComm.Parameters(3).Value = IIf(pKodeDriver Is Nothing, DBNull.Value, pKodeDriver)
                _SqlComm.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                _SqlComm.Parameters(4).Value = IIf(pKodeKenek Is Nothing, DBNull.Value, pKodeKenek)
                ' Date values travel as SqlDbType.DateTime. An argument that cannot be converted
                ' to a date fails when the command executes, which lands in the Catch as FAILED.
                _SqlComm.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                _SqlComm.Parameters(5).Value = IIf(pWaktuKeberangkatan Is Nothing, DBNull.Value, pWaktuKeberangkatan)
                _SqlComm.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                _SqlComm.Parameters(6).Value = IIf(pWaktuSampai Is Nothing, DBNull.Value, pWaktuSampai)
                _SqlComm.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                _SqlComm.Parameters(7).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                _SqlComm.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                _SqlComm.Parameters(8).Value = IIf(pKodeDriver2 Is Nothing, DBNull.Value, pKodeDriver2)
                _SqlComm.Parameters.Add("@pStatus", SqlDbType.VarChar)
                _SqlComm.Parameters(9).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                _SqlComm.Parameters.Add("@pCB", SqlDbType.VarChar)
                _SqlComm.Parameters(10).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                _SqlComm.Parameters.Add("@pCO", SqlDbType.DateTime)
                _SqlComm.Parameters(11).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                _SqlComm.Parameters.Add("@pMB", SqlDbType.VarChar)
                _SqlComm.Parameters(12).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                _SqlComm.Parameters.Add("@pMO", SqlDbType.DateTime)
                _SqlComm.Parameters(13).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                _SqlComm.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                _SqlComm.Parameters(14).Value = IIf(pOpenAPI Is Nothing, DBNull.Value, pOpenAPI)
                _SqlComm.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                _SqlComm.Parameters(15).Value = IIf(pKodeJadwalRute Is Nothing, DBNull.Value, pKodeJadwalRute)
                _SqlComm.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                _SqlComm.Parameters(16).Value = IIf(pTripcode Is Nothing, DBNull.Value, pTripcode)
                _SqlComm.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                _SqlComm.Parameters(17).Value = IIf(pKodeRestoran Is Nothing, DBNull.Value, pKodeRestoran)
                _SqlComm.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                _SqlComm.Parameters(18).Value = IIf(pWaktuTibaRestoran Is Nothing, DBNull.Value, pWaktuTibaRestoran)
                ' Harga and PotonganHarga travel as SqlDbType.Decimal. Whatever numeric object the
                ' caller passes is converted when the command executes.
                _SqlComm.Parameters.Add("@pHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(19).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                _SqlComm.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(20).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                _SqlComm.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                _SqlComm.Parameters(21).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                _SqlComm.Parameters.Add("@pRN", SqlDbType.VarChar)
                _SqlComm.Parameters(22).Value = IIf(pRN Is Nothing, DBNull.Value, pRN)
                ' Runs both statements of FView_JadwalI. The private connection closes when the
                ' reader is closed further down.
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)

            Else

                ' This Clear is required on the shared command. Without it, the Adds below would
                ' append after earlier parameters, and Parameters(0) to Parameters(22) would still
                ' point at the old ones.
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
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pRN", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(pRN Is Nothing, DBNull.Value, pRN)
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' The reader's first result set is the SELECT, so Rows receives the row as read back
            ' from the server, not the raw arguments.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            ' SUCCESS does not depend on IsHasResult. A row that the trailing SELECT cannot find
            ' still counts as success.
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function

    ''' <summary>
    ''' Uses the same parameters and NULL mapping as Insert but skips the read-back. Afterwards Rows
    ''' is empty and IsHasResult is False even though the record was written.
    ''' </summary>
    Public Function InsertNoSelect(ByVal pKodePerjalanan As Object, ByVal pKodeRute As Object, ByVal pKodeBus As Object, ByVal pKodeDriver As Object, ByVal pKodeKenek As Object, ByVal pWaktuKeberangkatan As Object, ByVal pWaktuSampai As Object, ByVal pCatatan As Object, ByVal pKodeDriver2 As Object, ByVal pStatus As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object, ByVal pOpenAPI As Object, ByVal pKodeJadwalRute As Object, ByVal pTripcode As Object, ByVal pKodeRestoran As Object, ByVal pWaktuTibaRestoran As Object, ByVal pHarga As Object, ByVal pPotonganHarga As Object, ByVal pTipeBangku As Object, ByVal pRN As Object) As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalI_NS
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalI_NS

        End If


        Try
            If SqlTransObj Is Nothing Then

                ' Follows the same index-by-Add-order scheme as Insert, and the list must keep
                ' matching the placeholders in FView_JadwalI_NS.
                _SqlComm.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                _SqlComm.Parameters(0).Value = IIf(pKodePerjalanan Is Nothing, DBNull.Value, pKodePerjalanan)
                _SqlComm.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                _SqlComm.Parameters(1).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                _SqlComm.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                _SqlComm.Parameters(2).Value = IIf(pKodeBus Is Nothing, DBNull.Value, pKodeBus)
                _SqlComm.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                _SqlComm.Parameters(3).Value = IIf(pKodeDriver Is Nothing, DBNull.Value, pKodeDriver)
                _SqlComm.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                _SqlComm.Parameters(4).Value = IIf(pKodeKenek Is Nothing, DBNull.Value, pKodeKenek)
                _SqlComm.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                _SqlComm.Parameters(5).Value = IIf(pWaktuKeberangkatan Is Nothing, DBNull.Value, pWaktuKeberangkatan)
                _SqlComm.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                _SqlComm.Parameters(6).Value = IIf(pWaktuSampai Is Nothing, DBNull.Value, pWaktuSampai)
                _SqlComm.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                _SqlComm.Parameters(7).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                _SqlComm.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                _SqlComm.Parameters(8).Value = IIf(pKodeDriver2 Is Nothing, DBNull.Value, pKodeDriver2)
                _SqlComm.Parameters.Add("@pStatus", SqlDbType.VarChar)
                _SqlComm.Parameters(9).Value = IIf(pStatus Is Nothing, DBNull.Value, pStatus)
                _SqlComm.Parameters.Add("@pCB", SqlDbType.VarChar)
                _SqlComm.Parameters(10).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                _SqlComm.Parameters.Add("@pCO", SqlDbType.DateTime)
                _SqlComm.Parameters(11).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                _SqlComm.Parameters.Add("@pMB", SqlDbType.VarChar)
                _SqlComm.Parameters(12).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                _SqlComm.Parameters.Add("@pMO", SqlDbType.DateTime)
                _SqlComm.Parameters(13).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                _SqlComm.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                _SqlComm.Parameters(14).Value = IIf(pOpenAPI Is Nothing, DBNull.Value, pOpenAPI)
                _SqlComm.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                _SqlComm.Parameters(15).Value = IIf(pKodeJadwalRute Is Nothing, DBNull.Value, pKodeJadwalRute)
                _SqlComm.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                _SqlComm.Parameters(16).Value = IIf(pTripcode Is Nothing, DBNull.Value, pTripcode)
                _SqlComm.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                _SqlComm.Parameters(17).Value = IIf(pKodeRestoran Is Nothing, DBNull.Value, pKodeRestoran)
                _SqlComm.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                _SqlComm.Parameters(18).Value = IIf(pWaktuTibaRestoran Is Nothing, DBNull.Value, pWaktuTibaRestoran)
                _SqlComm.Parameters.Add("@pHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(19).Value = IIf(pHarga Is Nothing, DBNull.Value, pHarga)
                _SqlComm.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(20).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                _SqlComm.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                _SqlComm.Parameters(21).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                _SqlComm.Parameters.Add("@pRN", SqlDbType.VarChar)
                _SqlComm.Parameters(22).Value = IIf(pRN Is Nothing, DBNull.Value, pRN)
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)

            Else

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
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(pTipeBangku Is Nothing, DBNull.Value, pTipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pRN", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(pRN Is Nothing, DBNull.Value, pRN)
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' AssignResult still runs, which clears Rows. With no result set it reads nothing and
            ' returns False.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function

    ''' <summary>
    ''' Runs the FView_JadwalD batch without parameters. Rows receives whatever its SELECT returns,
    ''' and Result is SUCCESS whenever nothing throws, whether or not any row was removed.
    ''' </summary>
    Public Function DeleteByKey() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalD
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalD

        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Only the first result set, the SELECT's, is read. The DELETE's affected-row count is
            ' never examined.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function
    ''' <summary>
    ''' Removes the records matching a caller-written predicate and leaves copies of them in Rows,
    ''' as they were just before removal.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            ' Example: Filter "[Status] = 'X'" yields SELECT ... WHERE [Status] = 'X'; DELETE FROM
            ' [View_Jadwal] WHERE [Status] = 'X';. A predicate such as 1=1 matches every record,
            ' so all of them are removed.
            _SqlComm.CommandText = String.Format(FView_JadwalDF, Filter)
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FView_JadwalDF, Filter)

        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' IsHasResult True means at least one record matched the filter when the SELECT ran,
            ' which is also the set the DELETE removed.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function

    ''' <summary>
    ''' Empties [View_Jadwal] with TRUNCATE TABLE. AssignResult clears Rows and finds nothing, so a
    ''' completed call returns SUCCESS with IsHasResult False.
    ''' </summary>
    Public Function Truncate() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalT
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalT

        End If


        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function

    ''' <summary>
    ''' Loads a record into UpdateRow instead of Rows, where its fields can be edited before Update
    ''' or UpdateNoSelect writes them. Returns SUCCESS when a record was read and EMPTY when none
    ''' was.
    ''' </summary>
    Public Function BeginUpdate() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            ' Runs the same FView_JadwalSK text that GetDataByKey runs.
            _SqlComm.CommandText = FView_JadwalSK
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalSK

        End If

        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Rows is cleared and left empty, so after BeginUpdate both Row and RowCount see no
            ' records.
            Rows.Clear()
            ' Every record overwrites the same UpdateRow object, so with several records the last
            ' one read wins. With none, UpdateRow keeps whatever values it held before.
            Do While _SqlDR.Read
                _Result.IsHasResult = True

                ' The first two columns are copied with no DBNull check, unlike the rest. This
                ' path assumes KodePerjalanan and KodeRute are never NULL in the source.
                UpdateRow.KodePerjalanan = _SqlDR(0)
                UpdateRow.KodeRute = _SqlDR(1)
                ' IIf evaluates both branches, so _SqlDR(2) is read even when it holds NULL. The
                ' DBNull it yields is discarded in favour of Nothing.
                UpdateRow.KodeBus = IIf(_SqlDR.IsDBNull(2), Nothing, _SqlDR(2))
                UpdateRow.KodeDriver = IIf(_SqlDR.IsDBNull(3), Nothing, _SqlDR(3))
                UpdateRow.KodeKenek = IIf(_SqlDR.IsDBNull(4), Nothing, _SqlDR(4))
                UpdateRow.WaktuKeberangkatan = IIf(_SqlDR.IsDBNull(5), Nothing, _SqlDR(5))
                UpdateRow.WaktuSampai = IIf(_SqlDR.IsDBNull(6), Nothing, _SqlDR(6))
                UpdateRow.Catatan = IIf(_SqlDR.IsDBNull(7), Nothing, _SqlDR(7))
                UpdateRow.KodeDriver2 = IIf(_SqlDR.IsDBNull(8), Nothing, _SqlDR(8))
                UpdateRow.Status = IIf(_SqlDR.IsDBNull(9), Nothing, _SqlDR(9))
                UpdateRow.CB = IIf(_SqlDR.IsDBNull(10), Nothing, _SqlDR(10))
                UpdateRow.CO = IIf(_SqlDR.IsDBNull(11), Nothing, _SqlDR(11))
                UpdateRow.MB = IIf(_SqlDR.IsDBNull(12), Nothing, _SqlDR(12))
                UpdateRow.MO = IIf(_SqlDR.IsDBNull(13), Nothing, _SqlDR(13))
                UpdateRow.OpenAPI = IIf(_SqlDR.IsDBNull(14), Nothing, _SqlDR(14))
                UpdateRow.KodeJadwalRute = IIf(_SqlDR.IsDBNull(15), Nothing, _SqlDR(15))
                UpdateRow.Tripcode = IIf(_SqlDR.IsDBNull(16), Nothing, _SqlDR(16))
                UpdateRow.KodeRestoran = IIf(_SqlDR.IsDBNull(17), Nothing, _SqlDR(17))
                UpdateRow.WaktuTibaRestoran = IIf(_SqlDR.IsDBNull(18), Nothing, _SqlDR(18))
                ' Harga is converted with CDbl, so a stored 150000.50 arrives as the Double
                ' 150000.5. Digits beyond what a Double can hold are rounded.
                If _SqlDR.IsDBNull(19) Then
                    UpdateRow.Harga = Nothing
                Else
                    UpdateRow.Harga = CDbl(_SqlDR(19))
                End If
                If _SqlDR.IsDBNull(20) Then
                    UpdateRow.PotonganHarga = Nothing
                Else
                    UpdateRow.PotonganHarga = CDbl(_SqlDR(20))
                End If
                UpdateRow.TipeBangku = IIf(_SqlDR.IsDBNull(21), Nothing, _SqlDR(21))
                If _SqlDR.IsDBNull(22) Then
                    UpdateRow.RN = Nothing
                Else
                    ' CInt narrows the value to Integer. A value outside Integer range throws
                    ' OverflowException, which the Catch below turns into FAILED.
                    UpdateRow.RN = CInt(_SqlDR(22))
                End If
            Loop

            _SqlDR.Close()
            _SqlDR = Nothing
            ' EMPTY when the loop never ran, SUCCESS when at least one record was copied into
            ' UpdateRow.
            _Result.Result = If(_Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function


    ''' <summary>
    ''' Writes UpdateRow back to the record whose KodePerjalanan matches, then reads that record
    ''' again into Rows. UpdateRow can be loaded by BeginUpdate first and edited in between. Result
    ''' is SUCCESS whenever nothing throws, even if no record matched.
    ''' </summary>
    Public Function Update() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalU
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalU

        End If

        Try
            If SqlTransObj Is Nothing Then

                ' Only the standalone branch makes this call. GetDataByKey opens a second
                ' connection of its own and refills Rows and LastExecutionResult. Both are
                ' overwritten again below, and its return value is not used. An exception from its
                ' connection open is caught by this Try as FAILED.
                GetDataByKey()

                _SqlComm.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                ' KodePerjalanan and KodeRute are passed without Nothing-to-DBNull mapping, so
                ' both must be set on UpdateRow. A Nothing here leaves the parameter unsupplied,
                ' and the command fails.
                _SqlComm.Parameters(0).Value = UpdateRow.KodePerjalanan
                _SqlComm.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                _SqlComm.Parameters(1).Value = UpdateRow.KodeRute
                _SqlComm.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                ' Every other field maps Nothing to DBNull.Value, so clearing a field on UpdateRow
                ' writes NULL to that column.
                _SqlComm.Parameters(2).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                _SqlComm.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                _SqlComm.Parameters(3).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                _SqlComm.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                _SqlComm.Parameters(4).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                _SqlComm.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                _SqlComm.Parameters(5).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                _SqlComm.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                _SqlComm.Parameters(6).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                _SqlComm.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                _SqlComm.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                _SqlComm.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                _SqlComm.Parameters(8).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                _SqlComm.Parameters.Add("@pStatus", SqlDbType.VarChar)
                _SqlComm.Parameters(9).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                _SqlComm.Parameters.Add("@pCB", SqlDbType.VarChar)
                _SqlComm.Parameters(10).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                _SqlComm.Parameters.Add("@pCO", SqlDbType.DateTime)
                _SqlComm.Parameters(11).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                _SqlComm.Parameters.Add("@pMB", SqlDbType.VarChar)
                _SqlComm.Parameters(12).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                _SqlComm.Parameters.Add("@pMO", SqlDbType.DateTime)
                _SqlComm.Parameters(13).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                _SqlComm.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                _SqlComm.Parameters(14).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                _SqlComm.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                _SqlComm.Parameters(15).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                _SqlComm.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                _SqlComm.Parameters(16).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                _SqlComm.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                _SqlComm.Parameters(17).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                _SqlComm.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                _SqlComm.Parameters(18).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                _SqlComm.Parameters.Add("@pHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(19).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                _SqlComm.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(20).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                _SqlComm.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                _SqlComm.Parameters(21).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                _SqlComm.Parameters.Add("@pRN", SqlDbType.VarChar)
                _SqlComm.Parameters(22).Value = IIf(UpdateRow.RN Is Nothing, DBNull.Value, UpdateRow.RN)
                ' Executes the UPDATE and then the SELECT. The private connection closes together
                ' with the reader.
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                ' This branch makes no GetDataByKey call. The shared command is cleared and
                ' refilled directly.
                SqlTransObj.SqlCmd.Parameters.Clear()

                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                SqlTransObj.SqlCmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pRN", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(UpdateRow.RN Is Nothing, DBNull.Value, UpdateRow.RN)
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' The SELECT after the UPDATE fills Rows with the record as it now stands. IsHasResult
            ' False means no record has UpdateRow's KodePerjalanan.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function


    ''' <summary>
    ''' Performs the same write as Update without the read-back. Afterwards Rows is empty and
    ''' IsHasResult is False, whether or not a record changed.
    ''' </summary>
    Public Function UpdateNoSelect() As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            _SqlComm.CommandText = FView_JadwalU_NS
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FView_JadwalU_NS

        End If

        Try
            If SqlTransObj Is Nothing Then

                ' As in Update, this extra lookup runs on its own connection, and the Rows it
                ' fills are cleared again by AssignResult below.
                GetDataByKey()

                _SqlComm.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                _SqlComm.Parameters(0).Value = UpdateRow.KodePerjalanan
                _SqlComm.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                _SqlComm.Parameters(1).Value = UpdateRow.KodeRute
                _SqlComm.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                _SqlComm.Parameters(2).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                _SqlComm.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                _SqlComm.Parameters(3).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                _SqlComm.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                _SqlComm.Parameters(4).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                _SqlComm.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                _SqlComm.Parameters(5).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                _SqlComm.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                _SqlComm.Parameters(6).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                _SqlComm.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                _SqlComm.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                _SqlComm.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                _SqlComm.Parameters(8).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                _SqlComm.Parameters.Add("@pStatus", SqlDbType.VarChar)
                _SqlComm.Parameters(9).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                _SqlComm.Parameters.Add("@pCB", SqlDbType.VarChar)
                _SqlComm.Parameters(10).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                _SqlComm.Parameters.Add("@pCO", SqlDbType.DateTime)
                _SqlComm.Parameters(11).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                _SqlComm.Parameters.Add("@pMB", SqlDbType.VarChar)
                _SqlComm.Parameters(12).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                _SqlComm.Parameters.Add("@pMO", SqlDbType.DateTime)
                _SqlComm.Parameters(13).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                _SqlComm.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                _SqlComm.Parameters(14).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                _SqlComm.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                _SqlComm.Parameters(15).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                _SqlComm.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                _SqlComm.Parameters(16).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                _SqlComm.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                _SqlComm.Parameters(17).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                _SqlComm.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                _SqlComm.Parameters(18).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                _SqlComm.Parameters.Add("@pHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(19).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                _SqlComm.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                _SqlComm.Parameters(20).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                _SqlComm.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                _SqlComm.Parameters(21).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                _SqlComm.Parameters.Add("@pRN", SqlDbType.VarChar)
                _SqlComm.Parameters(22).Value = IIf(UpdateRow.RN Is Nothing, DBNull.Value, UpdateRow.RN)
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()

                SqlTransObj.SqlCmd.Parameters.Add("@pKodePerjalanan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = UpdateRow.KodePerjalanan
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(UpdateRow.KodeBus Is Nothing, DBNull.Value, UpdateRow.KodeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(UpdateRow.KodeDriver Is Nothing, DBNull.Value, UpdateRow.KodeDriver)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeKenek", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.KodeKenek Is Nothing, DBNull.Value, UpdateRow.KodeKenek)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuKeberangkatan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.WaktuKeberangkatan Is Nothing, DBNull.Value, UpdateRow.WaktuKeberangkatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuSampai", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.WaktuSampai Is Nothing, DBNull.Value, UpdateRow.WaktuSampai)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDriver2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.KodeDriver2 Is Nothing, DBNull.Value, UpdateRow.KodeDriver2)
                SqlTransObj.SqlCmd.Parameters.Add("@pStatus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.Status Is Nothing, DBNull.Value, UpdateRow.Status)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.CB Is Nothing, DBNull.Value, UpdateRow.CB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.CO Is Nothing, DBNull.Value, UpdateRow.CO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                SqlTransObj.SqlCmd.Parameters.Add("@pOpenAPI", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.OpenAPI Is Nothing, DBNull.Value, UpdateRow.OpenAPI)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeJadwalRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.KodeJadwalRute Is Nothing, DBNull.Value, UpdateRow.KodeJadwalRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pTripcode", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(16).Value = IIf(UpdateRow.Tripcode Is Nothing, DBNull.Value, UpdateRow.Tripcode)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRestoran", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(17).Value = IIf(UpdateRow.KodeRestoran Is Nothing, DBNull.Value, UpdateRow.KodeRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pWaktuTibaRestoran", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(18).Value = IIf(UpdateRow.WaktuTibaRestoran Is Nothing, DBNull.Value, UpdateRow.WaktuTibaRestoran)
                SqlTransObj.SqlCmd.Parameters.Add("@pHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(19).Value = IIf(UpdateRow.Harga Is Nothing, DBNull.Value, UpdateRow.Harga)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(20).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pTipeBangku", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(21).Value = IIf(UpdateRow.TipeBangku Is Nothing, DBNull.Value, UpdateRow.TipeBangku)
                SqlTransObj.SqlCmd.Parameters.Add("@pRN", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(22).Value = IIf(UpdateRow.RN Is Nothing, DBNull.Value, UpdateRow.RN)
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' The batch returns no result set, so this call only empties Rows.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function
    ''' <summary>
    ''' Applies a caller-written SET list to every record matching a caller-written predicate. The
    ''' matching records come back in Rows with their pre-update values.
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult

        Dim _Result As New ExecutionResult
        Dim _SqlComm As SqlCommand = Nothing
        Dim _SqlDR As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then

            _SqlComm = New SqlCommand
            _SqlComm.Connection = New SqlConnection(ConnectionString)
            _SqlComm.CommandType = CommandType.Text
            _SqlComm.CommandTimeout = Common.CommandTimeout
            ' Example: Filter "[Status] = 'A'" and SetValues "[Status] = 'B'" give SELECT ...
            ' WHERE [Status] = 'A'; UPDATE [View_Jadwal] SET [Status] = 'B' WHERE [Status] = 'A';.
            ' Swapping the two arguments would place the SET list into both WHERE clauses.
            _SqlComm.CommandText = String.Format(FView_JadwalUF, Filter, SetValues)
            _SqlComm.Connection.Open()

        Else

            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FView_JadwalUF, Filter, SetValues)

        End If

        Try
            If SqlTransObj Is Nothing Then
                _SqlDR = _SqlComm.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                _SqlDR = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Rows holds the records as the SELECT saw them, before SetValues was applied. Seeing
            ' the new values needs another query.
            _Result.IsHasResult = AssignResult(_SqlDR)
            _SqlDR.Close()
            _SqlDR = Nothing
            _Result.Result = RESULTTYPE.SUCCESS
        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try
        If _SqlDR IsNot Nothing Then _SqlDR.Close()
        If SqlTransObj Is Nothing Then
            _SqlComm.Connection.Close()
            _SqlComm.Dispose()
        End If
        LastExecutionResult = _Result

        Return _Result

    End Function
    ''' <summary>
    ''' Copies every entry of InsertRow to [View_Jadwal] in one SqlBulkCopy operation. It neither
    ''' touches Rows nor clears InsertRow, so a second call sends the same rows again.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult

        Dim _Result As New ExecutionResult
        Try
            ' Columns are added without a type, which makes each one a String column. The bulk
            ' copy relies only on their count and order.
            Dim _DataTable As New DataTable("View_Jadwal")
            _DataTable.Columns.Add("KodePerjalanan")
            _DataTable.Columns.Add("KodeRute")
            _DataTable.Columns.Add("KodeBus")
            _DataTable.Columns.Add("KodeDriver")
            _DataTable.Columns.Add("KodeKenek")
            _DataTable.Columns.Add("WaktuKeberangkatan")
            _DataTable.Columns.Add("WaktuSampai")
            _DataTable.Columns.Add("Catatan")
            _DataTable.Columns.Add("KodeDriver2")
            _DataTable.Columns.Add("Status")
            _DataTable.Columns.Add("CB")
            _DataTable.Columns.Add("CO")
            _DataTable.Columns.Add("MB")
            _DataTable.Columns.Add("MO")
            _DataTable.Columns.Add("OpenAPI")
            _DataTable.Columns.Add("KodeJadwalRute")
            _DataTable.Columns.Add("Tripcode")
            _DataTable.Columns.Add("KodeRestoran")
            _DataTable.Columns.Add("WaktuTibaRestoran")
            _DataTable.Columns.Add("Harga")
            _DataTable.Columns.Add("PotonganHarga")
            _DataTable.Columns.Add("TipeBangku")
            _DataTable.Columns.Add("RN")
            Dim _InsertRow As View_JadwalRow
            For Each _InsertRow In InsertRow
                ' RowArray must list its values in this column order, because SqlBulkCopy with no
                ' ColumnMappings matches columns by ordinal position. An array longer than 23
                ' makes Rows.Add throw, which ends in FAILED.
                _DataTable.Rows.Add(_InsertRow.RowArray)
            Next
            If SqlTransObj Is Nothing Then
                ' Unlike the other methods, the connection opens inside the Try, so an open
                ' failure also comes back as FAILED. The Using blocks dispose the bulk copier and
                ' the connection on every exit.
                Using _SqlConn As New SqlConnection(ConnectionString)
                    _SqlConn.Open()
                    Using sqlBulk As New SqlBulkCopy(_SqlConn)
                        'Set the database table name.
                        sqlBulk.DestinationTableName = "View_Jadwal"
                        'Write from the source to the destination.
                        sqlBulk.WriteToServer(_DataTable)
                    End Using
                    _DataTable.Dispose()
                    _Result.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing SqlTransObj.SqlTrn with SqlTransObj.SqlCon makes the bulk copy part of
                ' that external transaction, so it stands or falls with the rest of that work.
                Using sqlBulk As New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    'Set the database table name.
                    sqlBulk.DestinationTableName = "View_Jadwal"
                    'Write from the source to the destination.
                    sqlBulk.WriteToServer(_DataTable)
                End Using
                _DataTable.Dispose()
                _Result.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            _Result.MessageException = ex.Message
            _Result.Result = RESULTTYPE.FAILED
        End Try

        LastExecutionResult = _Result

        Return _Result

    End Function

#End Region


    ''' <summary>
    ''' Reports whether GetDataByKey found at least one record. As side effects it refills Rows and
    ''' replaces LastExecutionResult. Any failure, whether caught inside GetDataByKey or thrown from
    ''' its connection open, yields False.
    ''' </summary>
    Public Function IsKeyAvailable() As Boolean
        Try
            Dim _ER As ExecutionResult = GetDataByKey()
            If _ER.IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces Rows with one new View_JadwalRow per record in the reader's current result set and
    ''' returns whether any were read. NextResult is never called, so in a multi-statement batch
    ''' only the first result set counts. The caller owns the reader and closes it.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        ' Clearing first means an empty reader leaves Rows empty rather than holding the previous
        ' query's records.
        Rows.Clear()
        ' Example: a reader with 3 records gives Rows.Count 3 and returns True, while one with no
        ' records gives 0 and False.
        Do While Dr.Read
            ' A fresh object is created per record, so each Rows entry is independent of the
            ' others and of UpdateRow.
            Dim _Row As New View_JadwalRow

            ' Columns are read by ordinal, so every SELECT list must keep this exact column order.
            ' The first two columns have no DBNull check and are assumed non-NULL.
            _Row.KodePerjalanan = Dr(0)
            _Row.KodeRute = Dr(1)
            ' NULL columns become Nothing on the row, which is the form the Insert and Update
            ' paths turn back into DBNull.Value when writing.
            _Row.KodeBus = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            _Row.KodeDriver = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            _Row.KodeKenek = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
            _Row.WaktuKeberangkatan = IIf(Dr.IsDBNull(5), Nothing, Dr(5))
            _Row.WaktuSampai = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
            _Row.Catatan = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            _Row.KodeDriver2 = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
            _Row.Status = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
            _Row.CB = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
            _Row.CO = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
            _Row.MB = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
            _Row.MO = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
            _Row.OpenAPI = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
            _Row.KodeJadwalRute = IIf(Dr.IsDBNull(15), Nothing, Dr(15))
            _Row.Tripcode = IIf(Dr.IsDBNull(16), Nothing, Dr(16))
            _Row.KodeRestoran = IIf(Dr.IsDBNull(17), Nothing, Dr(17))
            _Row.WaktuTibaRestoran = IIf(Dr.IsDBNull(18), Nothing, Dr(18))
            If Dr.IsDBNull(19) Then
                _Row.Harga = Nothing
            Else
                ' CDbl turns the stored decimal into a Double, so 75000.25 stays 75000.25, but
                ' digits beyond a Double's precision are rounded.
                _Row.Harga = CDbl(Dr(19))
            End If
            If Dr.IsDBNull(20) Then
                _Row.PotonganHarga = Nothing
            Else
                _Row.PotonganHarga = CDbl(Dr(20))
            End If
            _Row.TipeBangku = IIf(Dr.IsDBNull(21), Nothing, Dr(21))
            If Dr.IsDBNull(22) Then
                _Row.RN = Nothing
            Else
                ' CInt narrows the value to Integer. An out-of-range value throws
                ' OverflowException into the calling method's Try, which returns FAILED with Rows
                ' holding the records read before it.
                _Row.RN = CInt(Dr(22))
            End If
            Rows.Add(_Row)

        Loop

        ' The return value equals Rows.Count > 0, which each calling method stores in IsHasResult.
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
