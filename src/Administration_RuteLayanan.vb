Option Strict Off
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Reads and writes the Administration_RuteLayanan SQL Server table and keeps fetched rows in the
''' Rows list. Each database method either opens its own connection from ConnectionString or, when
''' built with a SqlTrans, reuses that object's SqlCmd and leaves the connection open for the
''' caller. Every method that executes through a reader passes the reader to AssignResult, which
''' replaces Rows. The one exception is BeginUpdate, which fills UpdateRow instead. Single-row
''' updates need a fixed call order: BeginUpdate loads the row and remembers its key, the caller
''' edits UpdateRow, then Update writes it back. BulkInsert streams the InsertRow list through
''' SqlBulkCopy instead.
''' </summary>
Public Class Administration_RuteLayanan
    ''' <summary>
    ''' Used only on the path without a SqlTrans. In that case every database method creates, opens
    ''' and closes its own SqlConnection from this string, so no connection is kept open between
    ''' calls.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader only on the own-connection path. With CloseConnection, closing the
    ''' reader also closes the connection. The transaction path ignores this field, so the shared
    ''' connection stays open after each call.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Each database method overwrites this with the same object it returns, so it reflects only
    ''' the most recent call. That includes internal calls: after IsKeyAvailable it holds the
    ''' GetDataByKey result. Update's early exit leaves the previous value in place.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult
    ''' <summary>
    ''' AssignResult clears and refills this list on every reader-based call. BeginUpdate clears it
    ''' without refilling it. Row, RowCount and the DataTable property all read from this list.
    ''' </summary>
    Public Rows As List(Of Administration_RuteLayananRow) = New List(Of Administration_RuteLayananRow)
    ''' <summary>
    ''' A single reused object. BeginUpdate overwrites its fields from the database, and Update
    ''' reads them back as parameter values. When BeginUpdate finds no row, the fields keep whatever
    ''' they held before.
    ''' </summary>
    Public UpdateRow As Administration_RuteLayananRow = New Administration_RuteLayananRow 'Digunakan Pada Saat Update
    ''' <summary>
    ''' Staging list that only BulkInsert consumes. Callers add rows here beforehand. Nothing in
    ''' this class clears it afterwards, so a second BulkInsert sends the same rows again.
    ''' </summary>
    Public InsertRow As List(Of Administration_RuteLayananRow) = New List(Of Administration_RuteLayananRow)
    
    ''' <summary>
    ''' Pairs of original and display column names. PrepareNewColName rebuilds this list from
    ''' scratch each time the DataTable property is read.
    ''' </summary>
    Private SubColNameList As List(Of SubsColName) = New List(Of SubsColName)
    ''' <summary>
    ''' Set only by the second constructor. When it is present, every database method runs on its
    ''' SqlCmd (or, for BulkInsert, on its SqlCon and SqlTrn) instead of opening a connection.
    ''' </summary>
    Private SqlTransObj As SqlTrans
    ''' <summary>
    ''' Key captured by BeginUpdate. Update uses it in its WHERE clause, so the row is still found
    ''' after UpdateRow.KodeRute has been changed. While this is still Nothing, Update returns
    ''' without touching the database.
    ''' </summary>
    Private pkKodeRute As String = Nothing
    
    
    ''' <summary>
    ''' Every SELECT in these strings lists the columns in the same fixed order, and AssignResult
    ''' and BeginUpdate read them by ordinal 0 to 14. Adding, removing or reordering a column
    ''' therefore has to be done in all these strings and in both readers together.
    ''' </summary>
    Private FAdministration_RuteLayananSA As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan];"
    ''' <summary>
    ''' String.Format puts the caller's Filter text into {0} verbatim, so the text must be a
    ''' complete SQL condition such as [Origin] = 'X'. There is no ORDER BY, so the order of rows is
    ''' left to the server.
    ''' </summary>
    Private FAdministration_RuteLayananSAF As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE {0};"
    ''' <summary>
    ''' {0} is the filter and {1} the row count. With the filter 1=1 and NumberOfRows 5, the text
    ''' becomes SELECT TOP 5 ... WHERE 1=1. Without an ORDER BY, the server decides which five rows
    ''' come back.
    ''' </summary>
    Private FAdministration_RuteLayananSAFTOPN As String = "SELECT TOP {1} [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE {0};"
    Private FAdministration_RuteLayananSK As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE [KodeRute] = @pKodeRute;"
    ''' <summary>
    ''' The trailing SELECT reads the row back by the same key in the same batch. Insert's reader
    ''' therefore yields the row as stored, and AssignResult leaves it in Rows.
    ''' </summary>
    Private FAdministration_RuteLayananI As String = "INSERT INTO [Administration_RuteLayanan] ([KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO]) VALUES (@pKodeRute, @pKodeTipeBus, @pOrigin, @pDestination, @pHargaRekomendasi, @pPotonganHarga, @pCatatan, @pCatatan2, @pLamaPerjalanan, @pUangMakan, @pUangBekal, @pCB, @pCO, @pMB, @pMO); SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE [KodeRute] = @pKodeRute;"
    ''' <summary>
    ''' The SELECT runs before the DELETE in one batch. The reader returns the rows as they were
    ''' just before removal, so Rows ends up holding what was deleted.
    ''' </summary>
    Private FAdministration_RuteLayananD As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE [KodeRute] = @pKodeRute; DELETE FROM [Administration_RuteLayanan] WHERE [KodeRute] = @pKodeRute;"
    ''' <summary>
    ''' {0} appears twice, so the same Filter text both selects the rows to report and deletes them.
    ''' </summary>
    Private FAdministration_RuteLayananDF As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE {0}; DELETE FROM [Administration_RuteLayanan] WHERE {0};"
    Private FAdministration_RuteLayananT As String = "TRUNCATE TABLE [Administration_RuteLayanan];"
    Private FAdministration_RuteLayananU As String = "UPDATE [Administration_RuteLayanan] SET [KodeRute] = @ppkKodeRute, [KodeTipeBus] = @pKodeTipeBus, [Origin] = @pOrigin, [Destination] = @pDestination, [HargaRekomendasi] = @pHargaRekomendasi, [PotonganHarga] = @pPotonganHarga, [Catatan] = @pCatatan, [Catatan2] = @pCatatan2, [LamaPerjalanan] = @pLamaPerjalanan, [UangMakan] = @pUangMakan, [UangBekal] = @pUangBekal, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodeRute] = @pkKodeRute; SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE [KodeRute] = @ppkKodeRute;"
    ''' <summary>
    ''' {0} is the filter and {1} the SET list, for example [Catatan] = 'A'. Because the SELECT
    ''' comes first, Rows receives the matching rows with the values they had before the update.
    ''' </summary>
    Private FAdministration_RuteLayananUF As String = "SELECT [KodeRute], [KodeTipeBus], [Origin], [Destination], [HargaRekomendasi], [PotonganHarga], [Catatan], [Catatan2], [LamaPerjalanan], [UangMakan], [UangBekal], [CB], [CO], [MB], [MO] FROM [Administration_RuteLayanan] WHERE {0}; UPDATE [Administration_RuteLayanan] SET {1} WHERE {0};"
    ' Constructor
    Public Sub New(ByVal pConnectionString As String)
        ' Own-connection mode. SqlTransObj stays Nothing, and every method checks it to choose
        ' between a fresh connection and the shared command.
        Me.ConnectionString = pConnectionString
    End Sub
    
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        ' Transaction mode. ConnectionString keeps its default value. Methods execute on the
        ' SqlTrans object's SqlCmd without opening, closing or disposing anything, so the
        ' connection's lifetime stays with the caller.
        Me.SqlTransObj = pSqlTransaction
    End Sub
    
    
    Public ReadOnly Property Row() As Administration_RuteLayananRow
        Get
            ' Returns the first row of the last result. It throws ArgumentOutOfRangeException when
            ' Rows is empty, so check RowCount or the EMPTY result first.
            Return Rows(0)
        End Get
    End Property
    
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property
    
    ' Get DataTable, Digunakan Pada Saat GetData
    Public ReadOnly Property Administration_RuteLayananDataTable() As DataTable
        Get
            ' A new table is built on every read, so edits made to the returned DataTable are not
            ' reflected back into Rows.
            Dim dt As New DataTable("Administration_RuteLayanan")
            dt.Columns.Add("KodeRute", GetType(String))
            dt.Columns.Add("KodeTipeBus", GetType(String))
            dt.Columns.Add("Origin", GetType(String))
            dt.Columns.Add("Destination", GetType(String))
            dt.Columns.Add("HargaRekomendasi", GetType(Decimal))
            dt.Columns.Add("PotonganHarga", GetType(Decimal))
            dt.Columns.Add("Catatan", GetType(String))
            dt.Columns.Add("Catatan2", GetType(String))
            dt.Columns.Add("LamaPerjalanan", GetType(DateTime))
            dt.Columns.Add("UangMakan", GetType(Decimal))
            dt.Columns.Add("UangBekal", GetType(Decimal))
            dt.Columns.Add("CB", GetType(String))
            dt.Columns.Add("CO", GetType(DateTime))
            dt.Columns.Add("MB", GetType(String))
            dt.Columns.Add("MO", GetType(DateTime))
            ' Values are added by position, so the array order must match the fifteen Columns.Add
            ' calls above.
            For Each Row As Administration_RuteLayananRow In Rows
                Dim NewRow() As Object = New Object() { _
                        Row.KodeRute, _
                        Row.KodeTipeBus, _
                        Row.Origin, _
                        Row.Destination, _
                        Row.HargaRekomendasi, _
                        Row.PotonganHarga, _
                        Row.Catatan, _
                        Row.Catatan2, _
                        Row.LamaPerjalanan, _
                        Row.UangMakan, _
                        Row.UangBekal, _
                        Row.CB, _
                        Row.CO, _
                        Row.MB, _
                        Row.MO}
                dt.Rows.Add(NewRow)
            Next
            ' The pair list is rebuilt just before renaming. The table and the pairs then go to
            ' Common.ReplaceColumnName, and its return value is what callers receive.
            PrepareNewColName()
            Return Common.ReplaceColumnName(dt, SubColNameList)
        End Get
    End Property
    
    ''' <summary>
    ''' The list is cleared first so that repeated DataTable reads do not pile up duplicate pairs.
    ''' Each entry maps a database column name to a spaced label, for example HargaRekomendasi to
    ''' Harga Rekomendasi.
    ''' </summary>
    Public Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodeRute", "Kode Rute"))
        SubColNameList.Add(New SubsColName("KodeTipeBus", "Kode Tipe Bus"))
        SubColNameList.Add(New SubsColName("Origin", "Origin"))
        SubColNameList.Add(New SubsColName("Destination", "Destination"))
        SubColNameList.Add(New SubsColName("HargaRekomendasi", "Harga Rekomendasi"))
        SubColNameList.Add(New SubsColName("PotonganHarga", "Potongan Harga"))
        SubColNameList.Add(New SubsColName("Catatan", "Catatan"))
        SubColNameList.Add(New SubsColName("Catatan2", "Catatan2"))
        SubColNameList.Add(New SubsColName("LamaPerjalanan", "Lama Perjalanan"))
        SubColNameList.Add(New SubsColName("UangMakan", "Uang Makan"))
        SubColNameList.Add(New SubsColName("UangBekal", "Uang Bekal"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
    End Sub
    
    
    ''' <summary>
    ''' Loads every row of the table into Rows. The other reader-based methods repeat this pattern:
    ''' pick a connection or the shared command, execute, map through AssignResult, classify the
    ''' outcome, clean up only what was opened, and record LastExecutionResult.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        ' Without a SqlTrans, a command with its own connection is created. Otherwise only the
        ' shared command's type, timeout and text are replaced, overwriting whatever the previous
        ' call left there.
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananSA _
            }
            ' Open sits outside the Try. A connection failure therefore reaches the caller as an
            ' exception instead of a FAILED result, and LastExecutionResult is not updated.
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' CommandBehaviour (CloseConnection by default) ties the closing of the connection
                ' to the closing of the reader.
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command keeps parameters from the previous call, so they are cleared
                ' even though this query takes none.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult replaces Rows. Its Boolean return means at least one row was read.
            Result.IsHasResult = AssignResult(Dr)
            Dr.Close()
            ' Setting the reader to Nothing after closing it stops the cleanup after the Try from
            ' closing it again. If an exception happens mid-read, Dr stays set and is closed there
            ' instead.
            Dr = Nothing
            ' When no exception occurs but zero rows come back, the result is EMPTY rather than
            ' SUCCESS, so callers can tell an empty table apart from a failure.
            If Rows.Count = 0 Then
                Result.Result = RESULTTYPE.EMPTY
            Else
                Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch e As Exception
            ' Errors during execution or mapping end up in the result: only the message text is
            ' kept, and Result becomes FAILED. By this point AssignResult may already have cleared
            ' or partly filled Rows.
            Result.MessageException = e.Message
            Result.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        ' Only the connection this call opened is closed, and only its command is disposed. In
        ' transaction mode the shared command and connection are left for the caller.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If
        ' This is stored after cleanup, so the field and the return value are the same object.
        LastExecutionResult = Result
        Return Result
    End Function
    
    Public Function GetDataByKey(ByVal pKodeRute As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananSK _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' The parameter is added first and its value is then set through index 0, so the
                ' Add order decides which index refers to which parameter.
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeRute
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                ' The parameters were cleared just above, so this one is again at index 0 on the
                ' shared command.
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRute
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Same flow as GetData, but String.Format pastes the caller's Filter text in as the WHERE
    ''' condition. No parameters are used, so any literal values must already be quoted inside
    ''' Filter.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = String.Format(FAdministration_RuteLayananSAF, Filter) _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_RuteLayananSAF, Filter)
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Like GetDataFilter, but SELECT TOP limits the result to NumberOfRows rows. The number is
    ''' formatted into the text as {1}.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = String.Format(FAdministration_RuteLayananSAFTOPN, Filter, NumberOfRows) _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_RuteLayananSAFTOPN, Filter, NumberOfRows)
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Inserts one row from fifteen loosely typed arguments. Any argument left as Nothing is sent
    ''' as DBNull, so that column is stored as NULL. Because the SQL reads the row back, Rows
    ''' afterwards holds the stored row, and IsHasResult reports whether it was found.
    ''' </summary>
    Public Function Insert( _
            ByVal pKodeRute As Object, _
            ByVal pKodeTipeBus As Object, _
            ByVal pOrigin As Object, _
            ByVal pDestination As Object, _
            ByVal pHargaRekomendasi As Object, _
            ByVal pPotonganHarga As Object, _
            ByVal pCatatan As Object, _
            ByVal pCatatan2 As Object, _
            ByVal pLamaPerjalanan As Object, _
            ByVal pUangMakan As Object, _
            ByVal pUangBekal As Object, _
            ByVal pCB As Object, _
            ByVal pCO As Object, _
            ByVal pMB As Object, _
            ByVal pMO As Object _
            ) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananI _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananI
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                ' IIf chooses DBNull.Value for Nothing and otherwise passes the Object as it is. A
                ' value that cannot be converted to the declared SqlDbType fails when the command
                ' executes, which is inside the Try, so it is reported as FAILED.
                Cmd.Parameters(0).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(1).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                Cmd.Parameters.Add("@pOrigin", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = IIf(pOrigin Is Nothing, DBNull.Value, pOrigin)
                Cmd.Parameters.Add("@pDestination", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = IIf(pDestination Is Nothing, DBNull.Value, pDestination)
                Cmd.Parameters.Add("@pHargaRekomendasi", SqlDbType.Decimal)
                Cmd.Parameters(4).Value = IIf(pHargaRekomendasi Is Nothing, DBNull.Value, pHargaRekomendasi)
                Cmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                Cmd.Parameters(5).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                Cmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                Cmd.Parameters(6).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                Cmd.Parameters.Add("@pCatatan2", SqlDbType.VarChar)
                Cmd.Parameters(7).Value = IIf(pCatatan2 Is Nothing, DBNull.Value, pCatatan2)
                Cmd.Parameters.Add("@pLamaPerjalanan", SqlDbType.DateTime)
                Cmd.Parameters(8).Value = IIf(pLamaPerjalanan Is Nothing, DBNull.Value, pLamaPerjalanan)
                Cmd.Parameters.Add("@pUangMakan", SqlDbType.Decimal)
                Cmd.Parameters(9).Value = IIf(pUangMakan Is Nothing, DBNull.Value, pUangMakan)
                Cmd.Parameters.Add("@pUangBekal", SqlDbType.Decimal)
                Cmd.Parameters(10).Value = IIf(pUangBekal Is Nothing, DBNull.Value, pUangBekal)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                Cmd.Parameters(11).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                Cmd.Parameters(12).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                Cmd.Parameters(13).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                Cmd.Parameters(14).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The transaction branch repeats the same fifteen parameters, in the same order,
                ' on the cleared shared command. A column change must be made in both branches.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeRute Is Nothing, DBNull.Value, pKodeRute)
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pKodeTipeBus Is Nothing, DBNull.Value, pKodeTipeBus)
                SqlTransObj.SqlCmd.Parameters.Add("@pOrigin", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pOrigin Is Nothing, DBNull.Value, pOrigin)
                SqlTransObj.SqlCmd.Parameters.Add("@pDestination", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pDestination Is Nothing, DBNull.Value, pDestination)
                SqlTransObj.SqlCmd.Parameters.Add("@pHargaRekomendasi", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pHargaRekomendasi Is Nothing, DBNull.Value, pHargaRekomendasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pPotonganHarga Is Nothing, DBNull.Value, pPotonganHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pCatatan Is Nothing, DBNull.Value, pCatatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pCatatan2 Is Nothing, DBNull.Value, pCatatan2)
                SqlTransObj.SqlCmd.Parameters.Add("@pLamaPerjalanan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pLamaPerjalanan Is Nothing, DBNull.Value, pLamaPerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pUangMakan", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(pUangMakan Is Nothing, DBNull.Value, pUangMakan)
                SqlTransObj.SqlCmd.Parameters.Add("@pUangBekal", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(pUangBekal Is Nothing, DBNull.Value, pUangBekal)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(12).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(13).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            Result.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            ' SUCCESS is set whenever no exception occurred, even if the read-back SELECT returned
            ' nothing. Check IsHasResult to find out whether the row came back.
            Result.Result = RESULTTYPE.SUCCESS
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Deletes the rows with the given key. The combined SQL reads them first, so Rows holds the
    ''' deleted rows, and IsHasResult is True only if something matched. Result is SUCCESS even when
    ''' nothing was deleted.
    ''' </summary>
    Public Function DeleteByKey(ByVal pKodeRute As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananD _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananD
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeRute
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRute
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            Result.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            Result.Result = RESULTTYPE.SUCCESS
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Deletes every row matching Filter after selecting them, and leaves the removed rows in Rows.
    ''' With the filter 1=1, the whole table is selected and then emptied.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = String.Format(FAdministration_RuteLayananDF, Filter) _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_RuteLayananDF, Filter)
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Empties the table with TRUNCATE TABLE. The statement returns no rows, so AssignResult only
    ''' clears Rows, IsHasResult comes back False, and Result is SUCCESS.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananT _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananT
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' First half of the update protocol. It records the key in pkKodeRute, then reads the matching
    ''' row into UpdateRow rather than into Rows, which is cleared and left empty. The result is
    ''' SUCCESS when a row was found and EMPTY otherwise.
    ''' </summary>
    Public Function BeginUpdate(ByVal pKodeRute As String) As ExecutionResult
        ' The key is stored before any database work. It is therefore kept even when the read
        ' fails or finds nothing, and a following Update will still run against it.
        Me.pkKodeRute = pKodeRute
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananSK _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pKodeRute
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeRute
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Rows is cleared even though this method fills UpdateRow, so any earlier query result
            ' is discarded.
            Rows.Clear()
            ' If several rows come back, each one overwrites UpdateRow in turn, and the last row
            ' wins.
            While Dr.Read
                Result.IsHasResult = True
                UpdateRow.KodeRute = Dr.Item(0)
                UpdateRow.KodeTipeBus = Dr.Item(1)
                UpdateRow.Origin = Dr.Item(2)
                UpdateRow.Destination = Dr.Item(3)
                If Not Dr.IsDBNull(4) Then
                    ' Numeric columns are converted with CDbl when present and set to Nothing when
                    ' NULL, mirroring the mapping in AssignResult.
                    UpdateRow.HargaRekomendasi = CDbl(Dr.Item(4))
                Else
                    UpdateRow.HargaRekomendasi = Nothing
                End If
                If Not Dr.IsDBNull(5) Then
                    UpdateRow.PotonganHarga = CDbl(Dr.Item(5))
                Else
                    UpdateRow.PotonganHarga = Nothing
                End If
                UpdateRow.Catatan = IIf(Dr.IsDBNull(6), Nothing, Dr.Item(6))
                UpdateRow.Catatan2 = IIf(Dr.IsDBNull(7), Nothing, Dr.Item(7))
                UpdateRow.LamaPerjalanan = IIf(Dr.IsDBNull(8), Nothing, Dr.Item(8))
                If Not Dr.IsDBNull(9) Then
                    UpdateRow.UangMakan = CDbl(Dr.Item(9))
                Else
                    UpdateRow.UangMakan = Nothing
                End If
                If Not Dr.IsDBNull(10) Then
                    UpdateRow.UangBekal = CDbl(Dr.Item(10))
                Else
                    UpdateRow.UangBekal = Nothing
                End If
                ' CB and CO are copied directly from the reader, while MB and MO below go through
                ' the DBNull check.
                UpdateRow.CB = Dr.Item(11)
                UpdateRow.CO = Dr.Item(12)
                UpdateRow.MB = IIf(Dr.IsDBNull(13), Nothing, Dr.Item(13))
                UpdateRow.MO = IIf(Dr.IsDBNull(14), Nothing, Dr.Item(14))
            End While
            Dr.Close()
            Dr = Nothing
            ' IsHasResult is set only inside the loop. When no row was read it keeps its initial
            ' value, and EMPTY is chosen.
            Result.Result = If(Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Second half of the protocol. It writes UpdateRow's current values to the row whose key
    ''' BeginUpdate recorded. The trailing SELECT reads the row back under its possibly new key into
    ''' Rows.
    ''' </summary>
    Public Function Update() As ExecutionResult
        Dim Result As New ExecutionResult
        ' Without a prior BeginUpdate the key is still Nothing. A fresh ExecutionResult is then
        ' returned at once, without touching the database or LastExecutionResult.
        If pkKodeRute = Nothing Then
            Return Result
        End If
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = FAdministration_RuteLayananU _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_RuteLayananU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' In own-connection mode, the currently stored row is read again first, on a
                ' separate connection. This replaces Rows and LastExecutionResult but does not
                ' change UpdateRow, whose values are what gets written. The transaction branch
                ' skips this read.
                GetDataByKey(pkKodeRute)
                ' SqlClient binds the parameters by name, but the values are assigned by index.
                ' Each Add therefore has to stay paired with its indexed Value line in this order:
                ' old key at 0, new key at 1, then the fourteen remaining columns.
                Cmd.Parameters.Add("@pkKodeRute", SqlDbType.VarChar)
                Cmd.Parameters(0).Value = pkKodeRute
                Cmd.Parameters.Add("@ppkKodeRute", SqlDbType.VarChar)
                ' Changing UpdateRow.KodeRute between BeginUpdate and Update renames the key. For
                ' example, BeginUpdate("R1"), then KodeRute = "R2", then Update() runs SET
                ' KodeRute = 'R2' WHERE KodeRute = 'R1' and reads back the row R2.
                Cmd.Parameters(1).Value = UpdateRow.KodeRute
                Cmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                Cmd.Parameters(2).Value = UpdateRow.KodeTipeBus
                Cmd.Parameters.Add("@pOrigin", SqlDbType.VarChar)
                Cmd.Parameters(3).Value = UpdateRow.Origin
                Cmd.Parameters.Add("@pDestination", SqlDbType.VarChar)
                Cmd.Parameters(4).Value = UpdateRow.Destination
                Cmd.Parameters.Add("@pHargaRekomendasi", SqlDbType.Decimal)
                Cmd.Parameters(5).Value = IIf(UpdateRow.HargaRekomendasi Is Nothing, DBNull.Value, UpdateRow.HargaRekomendasi)
                Cmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                Cmd.Parameters(6).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                Cmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                Cmd.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                Cmd.Parameters.Add("@pCatatan2", SqlDbType.VarChar)
                Cmd.Parameters(8).Value = IIf(UpdateRow.Catatan2 Is Nothing, DBNull.Value, UpdateRow.Catatan2)
                Cmd.Parameters.Add("@pLamaPerjalanan", SqlDbType.DateTime)
                Cmd.Parameters(9).Value = IIf(UpdateRow.LamaPerjalanan Is Nothing, DBNull.Value, UpdateRow.LamaPerjalanan)
                Cmd.Parameters.Add("@pUangMakan", SqlDbType.Decimal)
                Cmd.Parameters(10).Value = IIf(UpdateRow.UangMakan Is Nothing, DBNull.Value, UpdateRow.UangMakan)
                Cmd.Parameters.Add("@pUangBekal", SqlDbType.Decimal)
                Cmd.Parameters(11).Value = IIf(UpdateRow.UangBekal Is Nothing, DBNull.Value, UpdateRow.UangBekal)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                ' CB and CO are passed as they are, without the Nothing-to-DBNull mapping used for
                ' the optional columns.
                Cmd.Parameters(12).Value = UpdateRow.CB
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                Cmd.Parameters(13).Value = UpdateRow.CO
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                Cmd.Parameters(14).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                Cmd.Parameters(15).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' Transaction branch: the same sixteen parameters in the same order on the cleared
                ' shared command, without the preliminary GetDataByKey read.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeRute", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeRute
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeTipeBus", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.KodeTipeBus
                SqlTransObj.SqlCmd.Parameters.Add("@pOrigin", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.Origin
                SqlTransObj.SqlCmd.Parameters.Add("@pDestination", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = UpdateRow.Destination
                SqlTransObj.SqlCmd.Parameters.Add("@pHargaRekomendasi", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.HargaRekomendasi Is Nothing, DBNull.Value, UpdateRow.HargaRekomendasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pPotonganHarga", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(UpdateRow.PotonganHarga Is Nothing, DBNull.Value, UpdateRow.PotonganHarga)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(UpdateRow.Catatan Is Nothing, DBNull.Value, UpdateRow.Catatan)
                SqlTransObj.SqlCmd.Parameters.Add("@pCatatan2", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.Catatan2 Is Nothing, DBNull.Value, UpdateRow.Catatan2)
                SqlTransObj.SqlCmd.Parameters.Add("@pLamaPerjalanan", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.LamaPerjalanan Is Nothing, DBNull.Value, UpdateRow.LamaPerjalanan)
                SqlTransObj.SqlCmd.Parameters.Add("@pUangMakan", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(10).Value = IIf(UpdateRow.UangMakan Is Nothing, DBNull.Value, UpdateRow.UangMakan)
                SqlTransObj.SqlCmd.Parameters.Add("@pUangBekal", SqlDbType.Decimal)
                SqlTransObj.SqlCmd.Parameters(11).Value = IIf(UpdateRow.UangBekal Is Nothing, DBNull.Value, UpdateRow.UangBekal)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(12).Value = UpdateRow.CB
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(13).Value = UpdateRow.CO
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(14).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(15).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            Result.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing
            ' SUCCESS means only that no exception occurred. If no row matched the old key, the
            ' result is still SUCCESS, and IsHasResult is False because the read-back found
            ' nothing.
            Result.Result = RESULTTYPE.SUCCESS
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Updates rows by condition. Filter goes into both WHERE clauses and SetValues becomes the SET
    ''' list, both as raw SQL text. The SELECT runs first, so Rows holds the matching rows as they
    ''' were before the change, not their new values.
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim Result As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand With { _
                .Connection = New SqlConnection(ConnectionString), _
                .CommandType = CommandType.Text, _
                .CommandTimeout = Common.CommandTimeout, _
                .CommandText = String.Format(FAdministration_RuteLayananUF, Filter, SetValues) _
            }
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_RuteLayananUF, Filter, SetValues)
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
        Catch e As Exception
            Result.MessageException = e.Message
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
    ''' Copies every row in InsertRow into the table with SqlBulkCopy in one operation instead of
    ''' separate INSERTs. It does not touch Rows, and there is no read-back like the one Insert
    ''' performs.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim Result As New ExecutionResult
        Try
            ' The columns are added without a type, so they default to String. SqlBulkCopy without
            ' column mappings matches columns by ordinal, so this column order and the order
            ' inside Row.RowArray must both match the table's column order.
            Dim DtInsert As New DataTable("Administration_RuteLayanan")
            DtInsert.Columns.Add("KodeRute")
            DtInsert.Columns.Add("KodeTipeBus")
            DtInsert.Columns.Add("Origin")
            DtInsert.Columns.Add("Destination")
            DtInsert.Columns.Add("HargaRekomendasi")
            DtInsert.Columns.Add("PotonganHarga")
            DtInsert.Columns.Add("Catatan")
            DtInsert.Columns.Add("Catatan2")
            DtInsert.Columns.Add("LamaPerjalanan")
            DtInsert.Columns.Add("UangMakan")
            DtInsert.Columns.Add("UangBekal")
            DtInsert.Columns.Add("CB")
            DtInsert.Columns.Add("CO")
            DtInsert.Columns.Add("MB")
            DtInsert.Columns.Add("MO")
            For Each Row As Administration_RuteLayananRow In InsertRow
                ' Each RowArray is added by position. An array with more than fifteen values makes
                ' Rows.Add throw, and the Catch reports that as FAILED.
                DtInsert.Rows.Add(Row.RowArray)
            Next
            If SqlTransObj Is Nothing Then
                ' Own-connection mode opens a connection only for the copy. The Using blocks close
                ' it and release the bulk copy even if WriteToServer throws.
                Using SqlCon As SqlConnection = New SqlConnection(ConnectionString)
                    SqlCon.Open()
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(SqlCon)
                        bulkCopy.DestinationTableName = "Administration_RuteLayanan"
                        bulkCopy.WriteToServer(DtInsert)
                    End Using
                    DtInsert.Dispose()
                    Result.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Transaction mode passes the SqlTrans object's connection and transaction, so the
                ' copied rows commit or roll back together with the caller's other work in that
                ' transaction.
                Using bulkCopy As SqlBulkCopy = New SqlBulkCopy( _
                        SqlTransObj.SqlCon,
                        SqlBulkCopyOptions.Default,
                        SqlTransObj.SqlTrn)
                    bulkCopy.DestinationTableName = "Administration_RuteLayanan"
                    bulkCopy.WriteToServer(DtInsert)
                End Using
                DtInsert.Dispose()
                Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch e As Exception
            Result.MessageException = e.Message
            Result.Result = RESULTTYPE.FAILED
        End Try
        LastExecutionResult = Result
        Return Result
    End Function
    
    ' Check is Key Available
    Public Function IsKeyAvailable(ByVal pKodeRute As String) As Boolean
        ' Returns True when GetDataByKey reads at least one row with this key, so True means the
        ' key is already present. The call replaces Rows and LastExecutionResult. The Catch covers
        ' exceptions GetDataByKey does not absorb, such as a failed Connection.Open, and those
        ' count as False.
        Try
            If GetDataByKey(pKodeRute).IsHasResult Then
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' Mapper shared by the query and write methods. It clears Rows, then appends one
    ''' Administration_RuteLayananRow per reader row, reading columns by ordinal in the fixed SELECT
    ''' order. It returns True when at least one row was added. The caller owns the reader and
    ''' closes it.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        ' Clearing first means Rows never mixes the results of two calls. If an exception occurs
        ' mid-read, Rows keeps the rows added so far.
        Rows.Clear()
        While Dr.Read
            Dim Row As Administration_RuteLayananRow = New Administration_RuteLayananRow
            ' Ordinals 0 to 3, 11 and 12 are assigned directly from the reader. The other columns
            ' are checked for DBNull first.
            Row.KodeRute = Dr.Item(0)
            Row.KodeTipeBus = Dr.Item(1)
            Row.Origin = Dr.Item(2)
            Row.Destination = Dr.Item(3)
            If Not Dr.IsDBNull(4) Then
                ' Decimal values are converted with CDbl; for example, a stored 12500.75 becomes
                ' the Double 12500.75.
                Row.HargaRekomendasi = CDbl(Dr.Item(4))
            Else
                Row.HargaRekomendasi = Nothing
            End If
            If Not Dr.IsDBNull(5) Then
                Row.PotonganHarga = CDbl(Dr.Item(5))
            Else
                Row.PotonganHarga = Nothing
            End If
            ' IIf evaluates both branches, so Dr.Item(6) is read even when the value is NULL. That
            ' read simply returns DBNull.Value, which IIf then discards.
            Row.Catatan = IIf(Dr.IsDBNull(6), Nothing, Dr.Item(6))
            Row.Catatan2 = IIf(Dr.IsDBNull(7), Nothing, Dr.Item(7))
            Row.LamaPerjalanan = IIf(Dr.IsDBNull(8), Nothing, Dr.Item(8))
            If Not Dr.IsDBNull(9) Then
                Row.UangMakan = CDbl(Dr.Item(9))
            Else
                Row.UangMakan = Nothing
            End If
            If Not Dr.IsDBNull(10) Then
                Row.UangBekal = CDbl(Dr.Item(10))
            Else
                Row.UangBekal = Nothing
            End If
            Row.CB = Dr.Item(11)
            Row.CO = Dr.Item(12)
            Row.MB = IIf(Dr.IsDBNull(13), Nothing, Dr.Item(13))
            Row.MO = IIf(Dr.IsDBNull(14), Nothing, Dr.Item(14))
            Rows.Add(Row)
        End While
        ' This Boolean becomes each caller's IsHasResult.
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    
End Class
