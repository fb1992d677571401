Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' One instance holds both its settings and the last result set. Every query method replaces Rows,
''' so rows from an earlier call are gone once another call runs.
''' </summary>
Public Class Administration_PickupPoint
    ''' <summary>
    ''' Only read when no SqlTrans was supplied. The first constructor sets it, and each call then
    ''' opens and closes its own connection with it.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader only on the own-connection path. CloseConnection makes closing the
    ''' reader also close that connection. The transaction path ignores this setting.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Overwritten at the end of every SQL-running method, so it always reflects the most recent
    ''' call rather than the first failure.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult
    ''' <summary>
    ''' Shortcut to the first entry of Rows. With Rows empty, the List indexer throws
    ''' ArgumentOutOfRangeException, so check RowCount or the returned result first.
    ''' </summary>
    Public ReadOnly Property Row() As Administration_PickupPointRow
        Get
            Return Rows(0)
        End Get
    End Property
    ''' <summary>
    ''' Filled only by AssignResult, which clears it first. BeginUpdate clears it without refilling
    ''' it.
    ''' </summary>
    Public Rows As New List(Of Administration_PickupPointRow)
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property
    ''' <summary>
    ''' Builds a new DataTable from Rows on every read, so later changes to Rows show up on the next
    ''' read. The Add order of the columns must match the indices used in the object array below.
    ''' </summary>
    Public ReadOnly Property Administration_PickupPointDataTable() As DataTable
        Get
            Dim dt As New DataTable("Administration_PickupPoint")

            dt.Columns.Add("KodePickup", GetType(String))
            dt.Columns.Add("PickupPoint", GetType(String))
            dt.Columns.Add("AlamatPickupPoint", GetType(String))
            dt.Columns.Add("DetailKontak", GetType(String))
            dt.Columns.Add("NamaPIC", GetType(String))
            dt.Columns.Add("CB", GetType(String))
            dt.Columns.Add("CO", GetType(Date))
            dt.Columns.Add("MB", GetType(String))
            dt.Columns.Add("MO", GetType(Date))

            For Each dr In Rows

                ' A VB array bound of 8 gives nine slots, 0 through 8, one for each of the nine
                ' columns added above.
                Dim row As Object() = New Object(8) {} '//Sesuaikan Jumlah Kolom
                row(0) = dr.KodePickup
                row(1) = dr.PickupPoint
                row(2) = dr.AlamatPickupPoint
                row(3) = dr.DetailKontak
                row(4) = dr.NamaPIC
                row(5) = dr.CB
                row(6) = dr.CO
                row(7) = dr.MB
                row(8) = dr.MO

                dt.Rows.Add(row)
            Next

            ' Rebuilds SubColNameList just before the rename, so repeated reads of this property
            ' never pile up duplicate entries.
            PrepareNewColName() '//Call subroutine'

            ' Common.ReplaceColumnName receives the raw-name to display-name pairs from
            ' PrepareNewColName. For example, the caller sees the column "Alamat Pickup Point"
            ' instead of "AlamatPickupPoint".
            Return Common.ReplaceColumnName(dt, SubColNameList)

        End Get
    End Property
    ''' <summary>
    ''' Filled by BeginUpdate, edited by the caller, and read by Update to supply the new column
    ''' values.
    ''' </summary>
    Public UpdateRow As New Administration_PickupPointRow
    ''' <summary>
    ''' Only BulkInsert reads this list. Nothing here clears it, so a second BulkInsert sends the
    ''' same rows again unless the caller empties it.
    ''' </summary>
    Public InsertRow As New List(Of Administration_PickupPointRow)

    ''' <summary>
    ''' Shared between PrepareNewColName and the DataTable property. It is cleared and refilled on
    ''' each use.
    ''' </summary>
    Dim SubColNameList As New List(Of SubsColName)
    ''' <summary>
    ''' Pairs each raw column name with a spaced label. For example, "NamaPIC" becomes "Nama P I C"
    ''' and "CO" becomes "C O".
    ''' </summary>
    Sub PrepareNewColName()
        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("KodePickup", "Kode Pickup"))
        SubColNameList.Add(New SubsColName("PickupPoint", "Pickup Point"))
        SubColNameList.Add(New SubsColName("AlamatPickupPoint", "Alamat Pickup Point"))
        SubColNameList.Add(New SubsColName("DetailKontak", "Detail Kontak"))
        SubColNameList.Add(New SubsColName("NamaPIC", "Nama P I C"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
    End Sub

    ''' <summary>
    ''' When set, every command runs on its SqlCmd, and BulkInsert uses its SqlCon and SqlTrn. This
    ''' class never opens, closes or disposes that connection.
    ''' </summary>
    Private SqlTransObj As SqlTrans

    ''' <summary>
    ''' Key remembered by BeginUpdate. Update places it in the WHERE clause, so the key column
    ''' itself can be changed through UpdateRow.KodePickup.
    ''' </summary>
    Private pkKodePickup As String = Nothing

    ''' <summary>
    ''' All SELECT templates list the nine columns in the same order, because AssignResult and
    ''' BeginUpdate read them by position 0 to 8.
    ''' </summary>
    Private FAdministration_PickupPointSA As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint];"
    ''' <summary>
    ''' String.Format inserts the caller's filter text verbatim at {0}, so it must be a complete SQL
    ''' condition.
    ''' </summary>
    Private FAdministration_PickupPointSAF As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE {0};"
    ''' <summary>
    ''' Arguments are filled by position, so the row count from {1} lands after TOP, ahead of the
    ''' filter from {0}, even though it is the second argument.
    ''' </summary>
    Private FAdministration_PickupPointSAFTOPN As String = "SELECT TOP {1} [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE {0};"
    Private FAdministration_PickupPointSK As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE [KodePickup] = @pKodePickup;"
    ''' <summary>
    ''' The SELECT after the INSERT reads the row back by the same key, so the reader returns the
    ''' row as stored.
    ''' </summary>
    Private FAdministration_PickupPointI As String = "INSERT INTO [Administration_PickupPoint] ([KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO]) VALUES (@pKodePickup, @pPickupPoint, @pAlamatPickupPoint, @pDetailKontak, @pNamaPIC, @pCB, @pCO, @pMB, @pMO); SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE [KodePickup] = @pKodePickup;"
    ''' <summary>
    ''' The SELECT runs before the DELETE, so the reader returns the row as it was before removal.
    ''' </summary>
    Private FAdministration_PickupPointD As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE [KodePickup] = @pKodePickup; DELETE FROM [Administration_PickupPoint] WHERE [KodePickup] = @pKodePickup;"
    ''' <summary>
    ''' {0} appears twice, so the same condition picks the rows that are returned and the rows that
    ''' are deleted.
    ''' </summary>
    Private FAdministration_PickupPointDF As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE {0}; DELETE FROM [Administration_PickupPoint] WHERE {0};"
    ''' <summary>
    ''' Produces no result set, so AssignResult reads nothing and leaves Rows empty.
    ''' </summary>
    Private FAdministration_PickupPointT As String = "TRUNCATE TABLE [Administration_PickupPoint];"
    Private FAdministration_PickupPointU As String = "UPDATE [Administration_PickupPoint] SET [KodePickup] = @ppkKodePickup, [PickupPoint] = @pPickupPoint, [AlamatPickupPoint] = @pAlamatPickupPoint, [DetailKontak] = @pDetailKontak, [NamaPIC] = @pNamaPIC, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodePickup] = @pkKodePickup; SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE [KodePickup] = @ppkKodePickup;"
    ''' <summary>
    ''' The SELECT runs before the UPDATE, so the returned rows show values from before the change.
    ''' {1} receives the raw SET list text.
    ''' </summary>
    Private FAdministration_PickupPointUF As String = "SELECT [KodePickup], [PickupPoint], [AlamatPickupPoint], [DetailKontak], [NamaPIC], [CB], [CO], [MB], [MO] FROM [Administration_PickupPoint] WHERE {0}; UPDATE [Administration_PickupPoint] SET {1} WHERE {0};"

    ''' <summary>
    ''' Own-connection mode: SqlTransObj stays Nothing, so each method creates a connection per
    ''' call.
    ''' </summary>
    Sub New(ByVal pConnectionString As String)
        MyBase.New()
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' Transaction mode: the reference is only stored, and ConnectionString stays empty. All work
    ''' then goes through the caller's open connection and transaction.
    ''' </summary>
    Sub New(ByRef pSqlTransaction As SqlTrans)
        MyBase.New()
        SqlTransObj = pSqlTransaction
    End Sub

    ''' <summary>
    ''' Reads the whole table into Rows. The result is EMPTY when the table has no rows and SUCCESS
    ''' otherwise.
    ''' </summary>
    Public Function GetData() As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        ' The setup, including Connection.Open, happens before the Try, so an exception from
        ' opening the connection reaches the caller instead of becoming a FAILED result.
        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointSA
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointSA
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command may still hold parameters from a previous call on the same
                ' SqlTrans. The query here takes none, so they are cleared.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Replaces Rows with whatever the reader returns. IsHasResult is True when at least
            ' one row was read.
            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            ' Set to Nothing so the cleanup after the Try does not close the reader a second time.
            Dr = Nothing

            If Rows.Count = 0 Then
                result.Result = RESULTTYPE.EMPTY
            Else
                result.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            ' If the exception came from ExecuteReader, Rows still holds the previous call's rows.
            ' If it came while reading, Rows holds the rows read so far.
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        ' Closes a reader left open by an exception. Only the connection created by this call is
        ' closed; a SqlTrans connection stays open for the caller.
        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Loads the row whose KodePickup equals the argument. The key goes in as a VarChar parameter,
    ''' not as spliced text.
    ''' </summary>
    Public Function GetDataByKey(ByVal pKodePickup As String) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointSK
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointSK
        End If

        Try

            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodePickup

                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePickup

                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                result.Result = RESULTTYPE.EMPTY
            Else
                result.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Example: the filter "[KodePickup] LIKE 'A%'" produces "... WHERE [KodePickup] LIKE 'A%';".
    ''' An empty filter leaves a bare WHERE, which the server rejects, and the call returns FAILED.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = String.Format(FAdministration_PickupPointSAF, Filter)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_PickupPointSAF, Filter)
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                result.Result = RESULTTYPE.EMPTY
            Else
                result.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Example: the filter "1=1" with NumberOfRows 5 produces "SELECT TOP 5 ... WHERE 1=1;".
    ''' Without an ORDER BY, the server decides which five rows come back.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = String.Format(FAdministration_PickupPointSAFTOPN, Filter, NumberOfRows)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_PickupPointSAFTOPN, Filter, NumberOfRows)
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                result.Result = RESULTTYPE.EMPTY
            Else
                result.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Each argument is an Object, and Nothing becomes DBNull.Value, so that column is stored as
    ''' NULL. On success, Rows holds the inserted row as read back from the table.
    ''' </summary>
    Public Function Insert(ByVal pKodePickup As Object, ByVal pPickupPoint As Object, ByVal pAlamatPickupPoint As Object, ByVal pDetailKontak As Object, ByVal pNamaPIC As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointI
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointI
        End If

        Try

            If SqlTransObj Is Nothing Then

                ' Values are set by index, so each index must follow the order of the Add calls;
                ' inserting a new parameter in the middle shifts every later index.
                cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                cmd.Parameters(0).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                cmd.Parameters.Add("@pPickupPoint", SqlDbType.VarChar)
                cmd.Parameters(1).Value = IIf(pPickupPoint Is Nothing, DBNull.Value, pPickupPoint)
                cmd.Parameters.Add("@pAlamatPickupPoint", SqlDbType.VarChar)
                cmd.Parameters(2).Value = IIf(pAlamatPickupPoint Is Nothing, DBNull.Value, pAlamatPickupPoint)
                cmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                cmd.Parameters(3).Value = IIf(pDetailKontak Is Nothing, DBNull.Value, pDetailKontak)
                cmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                cmd.Parameters(4).Value = IIf(pNamaPIC Is Nothing, DBNull.Value, pNamaPIC)
                cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                cmd.Parameters(5).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                ' CO and MO go in as DateTime. Any other argument types are converted by SqlClient
                ' when the command runs.
                cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                cmd.Parameters(6).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                cmd.Parameters(7).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                cmd.Parameters(8).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)

                ' The INSERT returns no result set, so the reader opens directly on the trailing
                ' SELECT.
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else

                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = IIf(pKodePickup Is Nothing, DBNull.Value, pKodePickup)
                SqlTransObj.SqlCmd.Parameters.Add("@pPickupPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = IIf(pPickupPoint Is Nothing, DBNull.Value, pPickupPoint)
                SqlTransObj.SqlCmd.Parameters.Add("@pAlamatPickupPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = IIf(pAlamatPickupPoint Is Nothing, DBNull.Value, pAlamatPickupPoint)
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

                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            ' Any run without an exception counts as SUCCESS, never EMPTY. A database error such
            ' as a constraint violation lands in the Catch and gives FAILED.
            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' On success, Rows holds the row as it was before deletion, and IsHasResult shows whether such
    ''' a row existed. A key with no match still gives SUCCESS, with IsHasResult False.
    ''' </summary>
    Public Function DeleteByKey(ByVal pKodePickup As String) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointD
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointD
        End If

        Try

            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodePickup

                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePickup

                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Example: the filter "[CB] = 'x'" selects and then deletes every row where CB is 'x'. Rows
    ''' ends up holding exactly the removed rows.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = String.Format(FAdministration_PickupPointDF, Filter)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_PickupPointDF, Filter)
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Empties the whole table. Because no rows come back, Rows is cleared and IsHasResult is False
    ''' even on SUCCESS.
    ''' </summary>
    Public Function Truncate() As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointT
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointT
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Stores the key before running any SQL, so a later Update uses this key even if the lookup
    ''' below finds nothing or fails.
    ''' </summary>
    Public Function BeginUpdate(ByVal pKodePickup As String) As ExecutionResult

        pkKodePickup = pKodePickup

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = FAdministration_PickupPointSK
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointSK
        End If

        Try

            If SqlTransObj Is Nothing Then
                cmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pKodePickup
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pKodePickup
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' Rows is emptied but not refilled; this method loads only UpdateRow, so RowCount
            ' reads 0 afterwards.
            Rows.Clear()
            ' The lookup is by key, so at most one row is expected. If more came back, the last
            ' one read would win. With no rows, UpdateRow keeps whatever it held before.
            While Dr.Read
                result.IsHasResult = True

                UpdateRow.KodePickup = Dr(0)
                UpdateRow.PickupPoint = Dr(1)
                UpdateRow.AlamatPickupPoint = Dr(2)
                ' Only DetailKontak, NamaPIC, MB and MO are mapped from NULL to Nothing. The other
                ' five columns are assigned directly from the reader.
                UpdateRow.DetailKontak = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
                UpdateRow.NamaPIC = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
                UpdateRow.CB = Dr(5)
                UpdateRow.CO = Dr(6)
                UpdateRow.MB = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
                UpdateRow.MO = IIf(Dr.IsDBNull(8), Nothing, Dr(8))
            End While

            Dr.Close()
            Dr = Nothing

            ' At least one row read gives SUCCESS, and none gives EMPTY.
            result.Result = If(result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Writes UpdateRow back to the row found by the key from BeginUpdate, then reloads that row by
    ''' its new key into Rows.
    ''' </summary>
    Public Function Update() As ExecutionResult

        ' Without a prior BeginUpdate, this returns a new ExecutionResult without touching the
        ' database, Rows or LastExecutionResult.
        If pkKodePickup = Nothing Then
            Return New ExecutionResult
        End If

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout

            cmd.CommandText = FAdministration_PickupPointU
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout

            SqlTransObj.SqlCmd.CommandText = FAdministration_PickupPointU
        End If

        Try

            If SqlTransObj Is Nothing Then
                ' Runs only on the own-connection path, on a separate connection. It refills Rows
                ' and sets LastExecutionResult before the update runs, and AssignResult below
                ' later replaces Rows again.
                GetDataByKey(pkKodePickup) 'Cek apakah data ada

                ' Index 0 holds the stored key for the WHERE clause and index 1 holds the new key
                ' value. Every later index depends on this Add order.
                cmd.Parameters.Add("@pkKodePickup", SqlDbType.VarChar)
                cmd.Parameters(0).Value = pkKodePickup
                cmd.Parameters.Add("@ppkKodePickup", SqlDbType.VarChar)
                cmd.Parameters(1).Value = UpdateRow.KodePickup
                cmd.Parameters.Add("@pPickupPoint", SqlDbType.VarChar)
                cmd.Parameters(2).Value = UpdateRow.PickupPoint
                cmd.Parameters.Add("@pAlamatPickupPoint", SqlDbType.VarChar)
                cmd.Parameters(3).Value = UpdateRow.AlamatPickupPoint
                cmd.Parameters.Add("@pDetailKontak", SqlDbType.VarChar)
                cmd.Parameters(4).Value = IIf(UpdateRow.DetailKontak Is Nothing, DBNull.Value, UpdateRow.DetailKontak)
                cmd.Parameters.Add("@pNamaPIC", SqlDbType.VarChar)
                cmd.Parameters(5).Value = IIf(UpdateRow.NamaPIC Is Nothing, DBNull.Value, UpdateRow.NamaPIC)
                cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
                ' CB and CO are passed as they are, with no Nothing-to-DBNull mapping, unlike the
                ' four nullable fields.
                cmd.Parameters(6).Value = UpdateRow.CB
                cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
                cmd.Parameters(7).Value = UpdateRow.CO
                cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
                cmd.Parameters(8).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
                cmd.Parameters(9).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)

                ' The UPDATE returns no result set, so the reader opens on the SELECT by
                ' @ppkKodePickup.
                Dr = cmd.ExecuteReader(CommandBehaviour)

            Else

                SqlTransObj.SqlCmd.Parameters.Clear()

                SqlTransObj.SqlCmd.Parameters.Add("@pkKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(0).Value = pkKodePickup
                SqlTransObj.SqlCmd.Parameters.Add("@ppkKodePickup", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(1).Value = UpdateRow.KodePickup
                SqlTransObj.SqlCmd.Parameters.Add("@pPickupPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(2).Value = UpdateRow.PickupPoint
                SqlTransObj.SqlCmd.Parameters.Add("@pAlamatPickupPoint", SqlDbType.VarChar)
                SqlTransObj.SqlCmd.Parameters(3).Value = UpdateRow.AlamatPickupPoint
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

                Dr = SqlTransObj.SqlCmd.ExecuteReader

            End If

            ' If the stored key no longer matches any row, nothing is updated, Rows is empty and
            ' IsHasResult is False, yet the result is still SUCCESS.
            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Example: the filter "[KodePickup] = 'P1'" with the SetValues "[NamaPIC] = 'Y'" produces a
    ''' SELECT and then "UPDATE ... SET [NamaPIC] = 'Y' WHERE [KodePickup] = 'P1';". Both pieces of
    ''' text are inserted verbatim.
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult

        Dim result As New ExecutionResult
        Dim cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            cmd = New SqlCommand
            cmd.Connection = New SqlConnection(ConnectionString)
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = CommandTimeout
            cmd.CommandText = String.Format(FAdministration_PickupPointUF, Filter, SetValues)
            cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_PickupPointUF, Filter, SetValues)
        End If

        Try

            If SqlTransObj Is Nothing Then
                Dr = cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            ' The SELECT runs before the UPDATE, so Rows holds the matched rows with their old
            ' values.
            result.IsHasResult = AssignResult(Dr)

            Dr.Close()
            Dr = Nothing

            result.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            cmd.Connection.Close()
            cmd.Dispose()
        End If

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Sends every entry of InsertRow in one SqlBulkCopy pass. Rows is left untouched, and
    ''' IsHasResult is not set.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult

        Dim result As New ExecutionResult

        Try
            Dim dt As New DataTable("Administration_PickupPoint")

            ' The columns are untyped, so each defaults to String and the server converts values
            ' such as CO and MO on write. With no ColumnMappings, SqlBulkCopy matches columns by
            ' position, so this order must follow the table's column order.
            dt.Columns.Add("KodePickup")
            dt.Columns.Add("PickupPoint")
            dt.Columns.Add("AlamatPickupPoint")
            dt.Columns.Add("DetailKontak")
            dt.Columns.Add("NamaPIC")
            dt.Columns.Add("CB")
            dt.Columns.Add("CO")
            dt.Columns.Add("MB")
            dt.Columns.Add("MO")

            For Each r In InsertRow
                ' RowArray supplies each entry's values, which must line up with the nine columns
                ' above. An empty InsertRow produces an empty table, and nothing is written.
                dt.Rows.Add(r.RowArray)
            Next

            If SqlTransObj Is Nothing Then

                Using sqlCon As New SqlClient.SqlConnection(ConnectionString)
                    sqlCon.Open()
                    Using bulkCopy As New SqlClient.SqlBulkCopy(sqlCon)
                        bulkCopy.DestinationTableName = "Administration_PickupPoint"
                        bulkCopy.WriteToServer(dt)
                    End Using
                    dt.Dispose()
                    result.Result = RESULTTYPE.SUCCESS
                End Using

            Else

                ' Passing SqlTrn enlists the copy in the caller's transaction, so the copied rows
                ' commit or roll back together with that transaction's other work.
                Using bulkCopy As New SqlClient.SqlBulkCopy(SqlTransObj.SqlCon, SqlClient.SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    bulkCopy.DestinationTableName = "Administration_PickupPoint"
                    bulkCopy.WriteToServer(dt)
                End Using
                dt.Dispose()
                result.Result = RESULTTYPE.SUCCESS

            End If

        Catch ex As Exception
            result.MessageException = ex.Message
            result.Result = RESULTTYPE.FAILED
        End Try

        LastExecutionResult = result

        Return result

    End Function

    ''' <summary>
    ''' Returns True when a row with this key already exists. It goes through GetDataByKey, so it
    ''' also replaces Rows and LastExecutionResult.
    ''' </summary>
    Public Function IsKeyAvailable(ByVal pKodePickup As String) As Boolean
        Try
            If GetDataByKey(pKodePickup).IsHasResult = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' An exception from opening the connection in GetDataByKey is caught here and reported
            ' as False, the same answer as a missing key.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads only the first result set. For the INSERT and UPDATE templates, that set is the
    ''' trailing SELECT, because those statements return none of their own. For DELETE and filtered
    ''' UPDATE, it is the leading SELECT.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlClient.SqlDataReader) As Boolean

        Rows.Clear()
        While Dr.Read

            Dim row As New Administration_PickupPointRow

            ' Positions 0 to 8 follow the column order of every SELECT template. Reordering a
            ' template's column list would put values into the wrong fields.
            row.KodePickup = Dr(0)
            row.PickupPoint = Dr(1)
            row.AlamatPickupPoint = Dr(2)
            row.DetailKontak = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            row.NamaPIC = IIf(Dr.IsDBNull(4), Nothing, Dr(4))
            row.CB = Dr(5)
            row.CO = Dr(6)
            row.MB = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            row.MO = IIf(Dr.IsDBNull(8), Nothing, Dr(8))

            Rows.Add(row)

        End While

        ' True when at least one row was read. Callers copy this value into IsHasResult.
        If Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
