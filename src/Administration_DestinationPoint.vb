Option Strict On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic


''' <summary>
''' Wraps the Administration_DestinationPoint SQL Server table. It can read rows into the Rows list,
''' insert, delete, update and bulk-copy them, and truncate the table. Every data call returns an
''' ExecutionResult and also stores it in LastExecutionResult. Each method picks its path by whether
''' a SqlTrans was supplied: with a connection string it opens, uses and closes its own connection,
''' and with a SqlTrans it reuses that object's shared command and leaves the connection open. Most
''' methods end in AssignResult, which replaces Rows with what the batch's first SELECT returned, so
''' Rows reflects only the latest call. Updating by key takes three steps in order: BeginUpdate
''' loads the row into UpdateRow and remembers its key, the caller edits UpdateRow, then Update
''' writes it back.
''' </summary>
Public Class Administration_DestinationPoint
	''' <summary>
	''' Used only when no SqlTrans was supplied; each data method builds a new connection from it
	''' and closes that connection before returning.
	''' </summary>
	Public ConnectionString As String = ""
	''' <summary>
	''' Passed to ExecuteReader only on the connection-string path. With CloseConnection, closing
	''' the reader also closes its connection, so the later explicit Close finds it already closed.
	''' The transaction path calls ExecuteReader without it, so the shared connection stays open.
	''' </summary>
	Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
	
	''' <summary>
	''' Overwritten by every data method with the same object it returns, except Update's early exit
	''' when no key was captured.
	''' </summary>
	Public LastExecutionResult As ExecutionResult = New ExecutionResult()
	
    ''' <summary>
    ''' Replaced in full by AssignResult on each read or write. After BeginUpdate it is empty,
    ''' because that method clears it and fills UpdateRow instead.
    ''' </summary>
    Public Rows As List(Of Administration_DestinationPointRow) = New List(Of Administration_DestinationPointRow)
    ''' <summary>
    ''' A single instance reused for the object's lifetime: BeginUpdate overwrites its fields and
    ''' Update reads them, so any edits made between the two calls are what gets written.
    ''' </summary>
    Public UpdateRow As Administration_DestinationPointRow = New Administration_DestinationPointRow
    ''' <summary>
    ''' Staging list read by BulkInsert. Nothing in this class clears it, so rows stay queued after
    ''' a successful copy and a second call sends them again.
    ''' </summary>
    Public InsertRow As List(Of Administration_DestinationPointRow) = New List(Of Administration_DestinationPointRow)
    ''' <summary>
    ''' Rebuilt from scratch by PrepareNewColName each time the DataTable property is read.
    ''' </summary>
    Private SubColNameList As List(Of SubsColName) = New List(Of SubsColName)

    ''' <summary>
    ''' Shortcut to the first loaded row. With Rows empty, the List indexer throws
    ''' ArgumentOutOfRangeException, so check RowCount or an EMPTY status first.
    ''' </summary>
    Public ReadOnly Property Row As Administration_DestinationPointRow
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
    ''' Builds a fresh table from the current Rows on every read. It then passes the table and the
    ''' rename list to Common.ReplaceColumnName and returns whatever that gives back.
    ''' </summary>
    Public ReadOnly Property Administration_DestinationPointDataTable As DataTable
        Get
            Dim Result As DataTable = New DataTable("Administration_DestinationPoint")
            Result.Columns.Add("KodeDestinasi", GetType(String))
            Result.Columns.Add("DestinationPoint", GetType(String))
            Result.Columns.Add("AlamatDestinationPoint", GetType(String))
            Result.Columns.Add("DetailKontak", GetType(String))
            Result.Columns.Add("NamaPIC", GetType(String))
            Result.Columns.Add("CB", GetType(String))
            Result.Columns.Add("CO", GetType(DateTime))
            Result.Columns.Add("MB", GetType(String))
            Result.Columns.Add("MO", GetType(DateTime))
            For Each Row As Administration_DestinationPointRow In Rows
                ' Dim NewRow(8) sets the upper bound to 8, giving nine slots, one for each column
                ' added above and in the same order.
                Dim NewRow(8) As Object
                NewRow(0) = Row.KodeDestinasi
                NewRow(1) = Row.DestinationPoint
                NewRow(2) = Row.AlamatDestinationPoint
                NewRow(3) = Row.DetailKontak
                NewRow(4) = Row.NamaPIC
                NewRow(5) = Row.CB
                NewRow(6) = Row.CO
                NewRow(7) = Row.MB
                NewRow(8) = Row.MO
                Result.Rows.Add(NewRow)
            Next
            ' The rename list must be filled before ReplaceColumnName reads it. Calling
            ' PrepareNewColName here keeps the list current without relying on the caller.
            Call PrepareNewColName()
            Return Common.ReplaceColumnName(Result, SubColNameList)
        End Get
    End Property

    ''' <summary>
    ''' Clears the list first, so repeated reads of the DataTable property do not pile up duplicate
    ''' pairs. Each pair links one raw column name from that property to a spaced heading.
    ''' </summary>
    Public Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodeDestinasi", "Kode Destinasi"))
        SubColNameList.Add(New SubsColName("DestinationPoint", "Destination Point"))
        SubColNameList.Add(New SubsColName("AlamatDestinationPoint", "Alamat Destination Point"))
        SubColNameList.Add(New SubsColName("DetailKontak", "Detail Kontak"))
        SubColNameList.Add(New SubsColName("NamaPIC", "Nama P I C"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
    End Sub

    ''' <summary>
    ''' Connection-string mode: every data method creates, opens and closes its own connection.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub
	
	Private SqlTransObj as SqlTrans
    ''' <summary>
    ''' Transaction mode: all commands run on the SqlTrans object's shared SqlCmd, and BulkInsert
    ''' uses its SqlCon and SqlTrn. This class never closes that connection. ConnectionString is not
    ''' set by this constructor.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub

#Region "Generated Code"
    ''' <summary>
    ''' Key captured by BeginUpdate and bound by Update as the WHERE value. It stays set after
    ''' Update, so another Update without a new BeginUpdate targets the same old key.
    ''' </summary>
    Private pkKodeDestinasi As String = Nothing

    ''' <summary>
    ''' Every SELECT template lists the nine columns in this order. AssignResult and BeginUpdate
    ''' read them by ordinal 0 to 8, so a change in order or count must be made in every template
    ''' and in both readers.
    ''' </summary>
    Private FAdministration_DestinationPointSA As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint];"
    ''' <summary>
    ''' {0} receives the caller's filter text unchanged through String.Format, so it must be a
    ''' complete T-SQL condition, for example [NamaPIC] IS NULL.
    ''' </summary>
    Private FAdministration_DestinationPointSAF As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE {0};"
    ''' <summary>
    ''' {0} is the filter and {1} the row limit. For example, GetDataFilterTopN("[NamaPIC] IS NULL",
    ''' 5) produces SELECT TOP 5 ... WHERE [NamaPIC] IS NULL;.
    ''' </summary>
    Private FAdministration_DestinationPointSAFTOPN As String = "SELECT TOP {1} [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE {0};"

    ''' <summary>
    ''' Exact-match lookup on KodeDestinasi with a bound parameter. It is shared by GetDataByKey and
    ''' BeginUpdate.
    ''' </summary>
    Private FAdministration_DestinationPointSK As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE [KodeDestinasi] = @pKodeDestinasi;"
    ''' <summary>
    ''' The trailing SELECT reads the just-inserted row back by its key in the same batch, so
    ''' AssignResult leaves Rows holding the row as the table stored it.
    ''' </summary>
    Private FAdministration_DestinationPointI As String = "INSERT INTO [Administration_DestinationPoint] ([KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO]) VALUES (@pKodeDestinasi, @pDestinationPoint, @pAlamatDestinationPoint, @pDetailKontak, @pNamaPIC, @pCB, @pCO, @pMB, @pMO); SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE [KodeDestinasi] = @pKodeDestinasi;"
    ''' <summary>
    ''' The SELECT runs before the DELETE, so the reader's first result set holds the rows being
    ''' removed. With the order reversed, the SELECT would find nothing.
    ''' </summary>
    Private FAdministration_DestinationPointD As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE [KodeDestinasi] = @pKodeDestinasi; DELETE FROM [Administration_DestinationPoint] WHERE [KodeDestinasi] = @pKodeDestinasi;"
    ''' <summary>
    ''' {0} appears twice, so one filter string scopes both the SELECT and the DELETE to the same
    ''' rows.
    ''' </summary>
    Private FAdministration_DestinationPointDF As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE {0}; DELETE FROM [Administration_DestinationPoint] WHERE {0};"
    ''' <summary>
    ''' Produces no result set, so a Truncate call always leaves Rows empty.
    ''' </summary>
    Private FAdministration_DestinationPointT As String = "TRUNCATE TABLE [Administration_DestinationPoint];"

    Private FAdministration_DestinationPointU As String = "UPDATE [Administration_DestinationPoint] SET [KodeDestinasi] = @ppkKodeDestinasi, [DestinationPoint] = @pDestinationPoint, [AlamatDestinationPoint] = @pAlamatDestinationPoint, [DetailKontak] = @pDetailKontak, [NamaPIC] = @pNamaPIC, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodeDestinasi] = @pkKodeDestinasi; SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE [KodeDestinasi] = @ppkKodeDestinasi;"
    ''' <summary>
    ''' The SELECT runs before the UPDATE, so Rows receives the matched rows with their values
    ''' before the change. {1} is the SET list text, for example [NamaPIC] = NULL.
    ''' </summary>
    Private FAdministration_DestinationPointUF As String = "SELECT [KodeDestinasi], [DestinationPoint], [AlamatDestinationPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_DestinationPoint] WHERE {0}; UPDATE [Administration_DestinationPoint] SET {1} WHERE {0};"

    ''' <summary>
    ''' Loads every row of the table into Rows. The status is EMPTY when the table has no rows,
    ''' SUCCESS otherwise, and FAILED with the exception message if execution throws.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        ' Command setup and Open run before the Try, so an invalid connection string or a failed
        ' Open throws to the caller instead of producing a FAILED result.
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointSA
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointSA
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command keeps the parameters of whatever ran on it before. Clearing
                ' them stops stale values from being sent with this statement.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult replaces Rows before the status is chosen from Rows.Count below.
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
        ' Dr is non-null here only when an exception struck after the reader opened. Closing it
        ' releases the connection for later commands or for the Close below.
        If Dr IsNot Nothing Then Dr.Close()
        ' On the transaction path the shared connection stays open for later commands. Only a
        ' connection this method created is closed here.
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Follows the same flow as GetData, but binds the key as a VarChar parameter, so Rows ends
    ''' with only the rows whose KodeDestinasi equals it.
    ''' </summary>
    Public Function GetDataByKey(pKodeDestinasi As String) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointSK
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodeDestinasi
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeDestinasi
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Filter goes into the SQL text rather than into a parameter, so it may use any columns and
    ''' operators but must be well-formed. A syntax error in it ends as FAILED with the server's
    ''' message.
    ''' </summary>
    Public Function GetDataFilter(Filter As String) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = String.Format(FAdministration_DestinationPointSAF, Filter)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_DestinationPointSAF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                ' No parameters are used by this text, but the shared list is still cleared so
                ' leftovers from an earlier statement are not sent.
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' NumberOfRows is formatted into the TOP clause as a plain integer. A value of 0 returns no
    ''' rows and gives EMPTY; a negative value is rejected by the server and gives FAILED.
    ''' </summary>
    Public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = String.Format(FAdministration_DestinationPointSAFTOPN, Filter, NumberOfRows)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_DestinationPointSAFTOPN, Filter, NumberOfRows)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Every argument is Object, so callers can pass Nothing for any column; each Nothing becomes
    ''' DBNull.Value and reaches the table as NULL. The status is SUCCESS whenever no exception
    ''' occurs, whether or not the read-back found the row.
    ''' </summary>
    Public Function Insert(pKodeDestinasi As Object, pDestinationPoint As Object, pAlamatDestinationPoint As Object, pDetailKontak As Object, pNamaPIC As Object, pCB As Object, pCO As Object, pMB As Object, pMO As Object) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointI
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointI
        End If
        Try
            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                ' IIf evaluates both branches and returns Object. Here that has no side effect,
                ' since both branches are plain values.
                cmd.Parameters(0).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                cmd.Parameters.Add("@pDestinationPoint", SqlDbType.VarChar)
                cmd.Parameters(1).Value = IIf(pDestinationPoint Is Nothing, DBNull.Value, pDestinationPoint)
                cmd.Parameters.Add("@pAlamatDestinationPoint", SqlDbType.VarChar)
                cmd.Parameters(2).Value = IIf(pAlamatDestinationPoint Is Nothing, DBNull.Value, pAlamatDestinationPoint)
                cmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                cmd.Parameters(3).Value = IIf(pDetailKontak Is Nothing, DBNull.Value, pDetailKontak)
                cmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                cmd.Parameters(4).Value = IIf(pNamaPIC Is Nothing, DBNull.Value, pNamaPIC)
                cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                cmd.Parameters(5).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                ' CO and MO are bound as DateTime and every other column as VarChar. SqlClient
                ' converts the supplied Object to that type when the command runs, and a value it
                ' cannot convert makes the call FAILED.
                cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                cmd.Parameters(6).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                cmd.Parameters(7).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                cmd.Parameters(8).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodeDestinasi Is Nothing, DBNull.Value, pKodeDestinasi)
                SqlTransObj.SqlCmd.Parameters.Add("@pDestinationPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pDestinationPoint Is Nothing, DBNull.Value, pDestinationPoint)
                SqlTransObj.SqlCmd.Parameters.Add("@pAlamatDestinationPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pAlamatDestinationPoint Is Nothing, DBNull.Value, pAlamatDestinationPoint)
                SqlTransObj.SqlCmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = IIf(pDetailKontak Is Nothing, DBNull.Value, pDetailKontak)
                SqlTransObj.SqlCmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(pNamaPIC Is Nothing, DBNull.Value, pNamaPIC)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(6).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(7).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult reads the batch's SELECT, so IsHasResult is True when the new row can
            ' be read back by its key. A Nothing key inserts NULL, and under the default
            ' ANSI_NULLS setting the lookup by NULL matches nothing, so IsHasResult is then False.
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Removes the row with the given key and leaves the removed rows in Rows, so IsHasResult shows
    ''' whether anything matched. The status is SUCCESS even when no row matched.
    ''' </summary>
    Public Function DeleteByKey(pKodeDestinasi As String) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointD
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointD
        End If
        Try
            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodeDestinasi
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeDestinasi
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult reads only the first result set, which is the SELECT that runs before
            ' the DELETE.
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Deletes every row matching the raw filter text. Rows holds the rows as they were just before
    ''' removal, and the status is SUCCESS even when nothing matched.
    ''' </summary>
    Public Function DeleteFilter(Filter As String) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = String.Format(FAdministration_DestinationPointDF, Filter)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_DestinationPointDF, Filter)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Empties the table with TRUNCATE TABLE. The batch returns no rows, so Rows is cleared and
    ''' IsHasResult is False even on SUCCESS.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointT
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointT
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    Public Function BeginUpdate(pKodeDestinasi As String) As ExecutionResult
        ' The key is stored before the query runs, so it is kept even when the lookup returns
        ' EMPTY or FAILED. A later Update then targets this key with whatever UpdateRow already
        ' held.
        pkKodeDestinasi = pKodeDestinasi
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointSK
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointSK
        End If
        Try
            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodeDestinasi
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodeDestinasi
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' Rows is emptied but not refilled; the found row goes into UpdateRow instead, so
            ' RowCount is 0 after this call.
            Rows.Clear()
            ' Each record read overwrites the same UpdateRow object, so if several records came
            ' back, the last one read is what remains.
            While Dr.Read()
                Result.IsHasResult = True
                ' Columns 0, 1, 2, 5 and 6 are cast without a DBNull check. A NULL in any of them
                ' throws InvalidCastException, which the Catch turns into FAILED.
                UpdateRow.KodeDestinasi = CType(Dr(0),String)
                UpdateRow.DestinationPoint = CType(Dr(1),String)
                UpdateRow.AlamatDestinationPoint = CType(Dr(2),String)
                ' For a NULL cell IIf yields Nothing, and CType of Nothing to String gives
                ' Nothing, so the field is cleared rather than left over from an earlier load.
                UpdateRow.DetailKontak = CType(IIf(Dr.IsDBNull(3), Nothing, Dr(3)),String)
                UpdateRow.NamaPIC = CType(IIf(Dr.IsDBNull(4), Nothing, Dr(4)),String)
                UpdateRow.CB = CType(Dr(5),String)
                UpdateRow.CO = CType(Dr(6),DateTime?)
                UpdateRow.MB = CType(IIf(Dr.IsDBNull(7), Nothing, Dr(7)),String)
                UpdateRow.MO = CType(IIf(Dr.IsDBNull(8), Nothing, Dr(8)),DateTime?)
            End While
            Dr.Close()
            Dr = Nothing
            ' IsHasResult is assigned only inside the loop; once any record is read it is True and
            ' the status becomes SUCCESS.
            Result.Result = If(Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
        Catch ex As Exception
            Result.MessageException = ex.Message
            Result.Result = RESULTTYPE.FAILED
        End Try
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    Public Function Update() As ExecutionResult
        ' Without a prior BeginUpdate the key is Nothing; VB's = also treats an empty string as
        ' equal to Nothing. In that case a new ExecutionResult is returned without any database
        ' call and without changing LastExecutionResult.
        If pkKodeDestinasi = Nothing Then
            Return New ExecutionResult
        End If
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = FAdministration_DestinationPointU
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_DestinationPointU
        End If
        Try
            If SqlTransObj Is Nothing Then
                ' On the connection-string path this lookup reloads Rows and LastExecutionResult
                ' with the stored row before the update. It uses its own connection, not cmd, and
                ' its result is not checked.
                GetDataByKey(pkKodeDestinasi)
                
                ' SqlClient matches parameters to the SQL text by name, so their order in the
                ' collection does not matter. Only the indexes used to set values must follow the
                ' order of the Add calls.
                cmd.Parameters.Add("@pkKodeDestinasi", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pkKodeDestinasi
                cmd.Parameters.Add("@ppkKodeDestinasi", SqlDbType.VarChar)
                ' UpdateRow.KodeDestinasi supplies the new key value. Leave it equal to the old
                ' key to update the row in place.
                cmd.Parameters(1).Value = UpdateRow.KodeDestinasi
                cmd.Parameters.Add("@pDestinationPoint", SqlDbType.VarChar)
                cmd.Parameters(2).Value = UpdateRow.DestinationPoint
                cmd.Parameters.Add("@pAlamatDestinationPoint", SqlDbType.VarChar)
                cmd.Parameters(3).Value = UpdateRow.AlamatDestinationPoint
                cmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                cmd.Parameters(4).Value = IIf(UpdateRow.DetailKontak Is Nothing, DBNull.Value, UpdateRow.DetailKontak)
                cmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                cmd.Parameters(5).Value = IIf(UpdateRow.NamaPIC Is Nothing, DBNull.Value, UpdateRow.NamaPIC)
                cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                ' CB and CO are passed without a Nothing-to-DBNull conversion, unlike the other
                ' nullable fields.
                cmd.Parameters(6).Value = UpdateRow.CB
                cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                cmd.Parameters(7).Value = UpdateRow.CO
                cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                cmd.Parameters(8).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                cmd.Parameters(9).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeDestinasi
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeDestinasi", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodeDestinasi
                SqlTransObj.SqlCmd.Parameters.Add("@pDestinationPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.DestinationPoint
                SqlTransObj.SqlCmd.Parameters.Add("@pAlamatDestinationPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.AlamatDestinationPoint
                SqlTransObj.SqlCmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(4).Value = IIf(UpdateRow.DetailKontak Is Nothing, DBNull.Value, UpdateRow.DetailKontak)
                SqlTransObj.SqlCmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(5).Value = IIf(UpdateRow.NamaPIC Is Nothing, DBNull.Value, UpdateRow.NamaPIC)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(6).Value = UpdateRow.CB
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(7).Value = UpdateRow.CO
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(8).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                SqlTransObj.SqlCmd.Parameters(9).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                
                Dr = SqlTransObj.SqlCmd.ExecuteReader()
            End If
            ' AssignResult reads the trailing SELECT by the new key, so Rows holds the row as
            ' saved. IsHasResult is False when no row carries that key afterwards.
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Both Filter and SetValues are placed into the SQL text exactly as given. Rows receives the
    ''' matched rows as they were before the change, and the status is SUCCESS even if nothing
    ''' matched.
    ''' </summary>
    Public Function UpdateFilter(Filter As String, SetValues As String) As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand()
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = Common.CommandTimeout
            cmd.CommandText = String.Format(FAdministration_DestinationPointUF, Filter, SetValues)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_DestinationPointUF, Filter, SetValues)
        End If
        Try
            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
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
            cmd.Connection.Close()
            cmd.Dispose()
        End If
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Copies every row queued in InsertRow to the table with SqlBulkCopy. It does not read or
    ''' change Rows.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Try
            Dim TempTable As DataTable = New DataTable("Administration_DestinationPoint")
            ' Columns added by name only get the String type; SqlBulkCopy converts the values to
            ' the table's column types on write. With no ColumnMappings set, SqlBulkCopy maps by
            ' ordinal, so these columns must follow the table's column order.
            TempTable.Columns.Add("KodeDestinasi")
            TempTable.Columns.Add("DestinationPoint")
            TempTable.Columns.Add("AlamatDestinationPoint")
            TempTable.Columns.Add("DetailKontak")
            TempTable.Columns.Add("NamaPIC")
            TempTable.Columns.Add("CB")
            TempTable.Columns.Add("CO")
            TempTable.Columns.Add("MB")
            TempTable.Columns.Add("MO")
            For Each Row As Administration_DestinationPointRow In InsertRow
                ' RowArray supplies the values for one row. Its values must match the nine columns
                ' above in count and order; an array with more values than columns makes Rows.Add
                ' throw, giving FAILED.
                TempTable.Rows.Add(Row.RowArray)
            Next
            If SqlTransObj Is Nothing Then
                ' Opens a separate connection with no transaction; the Using blocks close it and
                ' release the bulk copier even if WriteToServer throws.
                Using SqlConn As SqlConnection = New SqlConnection(ConnectionString)
                    SqlConn.Open()
                    Using BulkCopy As SqlBulkCopy = New SqlBulkCopy(SqlConn)
                        BulkCopy.DestinationTableName = "Administration_DestinationPoint"
                        BulkCopy.WriteToServer(TempTable)
                    End Using
                    TempTable.Dispose()
                    Result.Result = RESULTTYPE.SUCCESS
                End Using
            Else
                ' Passing SqlTrn enlists the copy in that transaction, so it commits or rolls back
                ' together with the other commands run on this SqlTrans.
                Using BulkCopy As SqlBulkCopy = New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    BulkCopy.DestinationTableName = "Administration_DestinationPoint"
                    BulkCopy.WriteToServer(TempTable)
                End Using
                TempTable.Dispose()
                Result.Result = RESULTTYPE.SUCCESS
            End If
        Catch ex As Exception
            Result.MessageException = ex.Message
            Result.Result = RESULTTYPE.FAILED
        End Try
        ' The row count is never checked, so an empty InsertRow copies nothing and still reports
        ' SUCCESS.
        LastExecutionResult = Result
        Return Result
    End Function

    ''' <summary>
    ''' Returns True when a row with this key exists. It delegates to GetDataByKey, so it also
    ''' replaces Rows and LastExecutionResult. Connection setup in GetDataByKey runs outside its
    ''' Try, so an open failure throws up to here and the Catch returns False.
    ''' </summary>
    Public Function IsKeyAvailable(pKodeDestinasi As String) As Boolean
        Try
            If GetDataByKey(pKodeDestinasi).IsHasResult Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called directly by every data method except BeginUpdate and BulkInsert. It clears Rows, adds
    ''' one entry per record in the reader's current result set, and returns whether any were added.
    ''' Fields are read by ordinal, so it relies on the column order of the SELECT templates.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As boolean
        Rows.Clear()
        While Dr.Read()
            ' A new object is created for each record, so every entry in Rows is independent,
            ' unlike the single reused UpdateRow.
            Dim NewRow as New Administration_DestinationPointRow
            NewRow.KodeDestinasi = CType(Dr(0),String)
            NewRow.DestinationPoint = CType(Dr(1),String)
            NewRow.AlamatDestinationPoint = CType(Dr(2),String)
            ' DetailKontak, NamaPIC, MB and MO may be NULL; IIf maps a NULL cell to Nothing before
            ' the cast, so the field ends as Nothing instead of throwing.
            NewRow.DetailKontak = CType(IIf(Dr.IsDBNull(3), Nothing, Dr(3)),String)
            NewRow.NamaPIC = CType(IIf(Dr.IsDBNull(4), Nothing, Dr(4)),String)
            ' CB and CO, like columns 0 to 2, are cast directly. A NULL there throws
            ' InvalidCastException, and the calling method reports it as FAILED.
            NewRow.CB = CType(Dr(5),String)
            NewRow.CO = CType(Dr(6),DateTime?)
            NewRow.MB = CType(IIf(Dr.IsDBNull(7), Nothing, Dr(7)),String)
            NewRow.MO = CType(IIf(Dr.IsDBNull(8), Nothing, Dr(8)),DateTime?)
            Rows.Add(NewRow)
        End While
        ' For example, a reader with no records leaves Rows empty and returns False, while three
        ' records give three entries and True.
        If Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
