Option Strict On
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient

Public Class Administration_City

	''' <summary>
	''' Used only when no SqlTrans was supplied; each data method then opens and closes its own
	''' connection from this string.
	''' </summary>
	Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader on the own-connection path only. With CloseConnection, closing the
    ''' reader also closes the connection that the method opened.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
	''' <summary>
	''' Every public data method overwrites this with the result it returns, so it always reflects
	''' the most recent call.
	''' </summary>
	Public LastExecutionResult As ExecutionResult  = New ExecutionResult()
    
	''' <summary>
	''' Refilled from scratch by AssignResult after each select, insert, delete or update statement.
	''' Any earlier contents are discarded.
	''' </summary>
	Public Rows As List(Of Administration_CityRow) = New List(Of Administration_CityRow)
	''' <summary>
	''' BeginUpdate fills this from the database and Update reads it, so callers change its fields
	''' between those two calls.
	''' </summary>
	Public UpdateRow As Administration_CityRow = New Administration_CityRow()
    ''' <summary>
    ''' Staging list read only by BulkInsert. Nothing in this class clears it, so rows stay queued
    ''' after a bulk copy.
    ''' </summary>
    Public InsertRow As List(Of Administration_CityRow) = New List(Of Administration_CityRow)
	''' <summary>
	''' Old-to-new column name pairs, rebuilt by PrepareNewColName each time the DataTable property
	''' is read.
	''' </summary>
	Private SubColNameList As List(Of SubsColName) = New List(Of SubsColName)	
    ''' <summary>
    ''' When set, every statement runs on this object's shared SqlCmd, and opening, closing and
    ''' disposing are left to its owner.
    ''' </summary>
    Private SqlTransObj As SqlTrans
 	
 	'Primary properties
 	Private pkKodeKota As String = Nothing
    
    #Region "T-SQL"
    ''' <summary>
    ''' The column order here (KodeKota, NamaKota, CB, CO, MB, MO) is the ordinal order that
    ''' AssignResult and BeginUpdate read, so every select must keep it.
    ''' </summary>
    private FAdministration_CitySA As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City];" 
    ''' <summary>
    ''' {0} is pasted verbatim after WHERE, so the filter must be a complete SQL condition.
    ''' </summary>
    private FAdministration_CitySAF As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE {0};" 
    ''' <summary>
    ''' {0} is the condition and {1} the row limit, filled by String.Format in GetDataFilterTopN.
    ''' </summary>
    private FAdministration_CitySAFTOPN As String = "SELECT TOP {1} [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE {0};" 
    private FAdministration_CitySK As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE [KodeKota] = @pKodeKota;" 
    ''' <summary>
    ''' After inserting, the same batch selects the new row back, so the reader returns the stored
    ''' row and AssignResult puts it in Rows.
    ''' </summary>
    private FAdministration_CityI As String = "INSERT INTO [Administration_City] ([KodeKota], [NamaKota], [CB], [CO], [MB], [MO]) VALUES (@pKodeKota, @pNamaKota, @pCB, @pCO, @pMB, @pMO); SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE [KodeKota] = @pKodeKota;"
    ''' <summary>
    ''' The select runs before the delete, so Rows ends up holding the rows as they were just before
    ''' removal.
    ''' </summary>
    private FAdministration_CityD As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE [KodeKota] = @pKodeKota; DELETE FROM [Administration_City] WHERE [KodeKota] = @pKodeKota;" 
    ''' <summary>
    ''' The same {0} condition drives both statements; the select comes first so the deleted rows
    ''' can be captured.
    ''' </summary>
    private FAdministration_CityDF As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE {0}; DELETE FROM [Administration_City] WHERE {0};"
    ''' <summary>
    ''' Returns no result set, so AssignResult finds no rows after a truncate.
    ''' </summary>
    private FAdministration_CityT As String = "TRUNCATE TABLE [Administration_City];" 
    private FAdministration_CityU As String = "UPDATE [Administration_City] SET [KodeKota] = @ppkKodeKota, [NamaKota] = @pNamaKota, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [KodeKota] = @pkKodeKota; SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE [KodeKota] = @ppkKodeKota;" 
    ''' <summary>
    ''' {0} is used by both statements and {1} is the raw SET list. Because the select runs first,
    ''' Rows holds pre-update values.
    ''' </summary>
    private FAdministration_CityUF As String = "SELECT [KodeKota], [NamaKota], [CB], [CO], [MB], [MO] FROM [Administration_City] WHERE {0}; UPDATE [Administration_City] SET {1} WHERE {0};" 
    #End Region

    Public ReadOnly Property Row() As Administration_CityRow
        Get
            ' Requires at least one loaded row; on an empty list, List indexing throws
            ' ArgumentOutOfRangeException.
            Return Me.Rows(0)
        End Get
    End Property
 
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Me.Rows.Count
        End Get
    End Property
    
    ''' <summary>
    ''' Builds a new DataTable on every read by copying Rows in the same column order as the select
    ''' statements, then hands it with the rename list to Common.ReplaceColumnName and returns that
    ''' call's result.
    ''' </summary>
    Public ReadOnly Property Administration_CityDataTable As DataTable
      Get
          Dim Dt As DataTable = New DataTable("Administration_City")
          Dt.Columns.Add("KodeKota", GetType(String))
          Dt.Columns.Add("NamaKota", GetType(String))
          Dt.Columns.Add("CB", GetType(String))
          Dt.Columns.Add("CO", GetType(DateTime))
          Dt.Columns.Add("MB", GetType(String))
          Dt.Columns.Add("MO", GetType(DateTime))
          
          For Each Row As Administration_CityRow In Me.Rows
				' Upper bound 5 gives six slots, one per column added above.
				Dim NewRow(5) As Object
                NewRow(0) = Row.KodeKota
                NewRow(1) = Row.NamaKota
                NewRow(2) = Row.CB
                NewRow(3) = Row.CO
                NewRow(4) = Row.MB
                NewRow(5) = Row.MO
				Dt.Rows.Add(NewRow)
		  Next
          
          ' Must run before ReplaceColumnName because the list it fills is the second argument.
          Call PrepareNewColName()
          Return Common.ReplaceColumnName(Dt, Me.SubColNameList)
      End get
    End Property
    
    Public Sub PrepareNewColName()
    ' Clearing first keeps repeated reads of the DataTable property from piling up duplicate
    ' pairs.
    SubColNameList.Clear()
    SubColNameList.Add(new subsColName("KodeKota", "Kode Kota"))
    SubColNameList.Add(new subsColName("NamaKota", "Nama Kota"))
    SubColNameList.Add(new subsColName("CB", "C B"))
    SubColNameList.Add(new subsColName("CO", "C O"))
    SubColNameList.Add(new subsColName("MB", "M B"))
    SubColNameList.Add(new subsColName("MO", "M O"))
    End Sub
 	
    #Region "Constructors"
	''' <summary>
	''' Standalone mode: each data method opens a new connection from this string and closes it
	''' before returning.
	''' </summary>
	Public Sub New(pConnectionString As String)
		ConnectionString = pConnectionString
	End Sub

    	''' <summary>
    	''' Transactional mode: ConnectionString stays unset, and every method reuses the given
    	''' object's SqlCmd, connection and transaction.
    	''' </summary>
    	Public Sub New(ByRef pSqlTransaction As SqlTrans)
		SqlTransObj = pSqlTransaction
	End Sub
    #End Region

    #Region "Additional Function"
    ''' <summary>
    ''' Loads the whole table into Rows and reports EMPTY or SUCCESS by row count. The other data
    ''' methods follow the same pattern: set up a command, execute, hand the reader to AssignResult,
    ''' then clean up.
    ''' </summary>
    public Function GetData()As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand = Nothing    
		Dim Dr As SqlDataReader = Nothing    
        
		' On the own-connection path a fresh command and connection are built. On the
		' transactional path only the shared command's text and timeout are replaced.
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CitySA
			' Opening happens before the Try, so a connection failure propagates to the caller as
			' an exception rather than coming back as a FAILED result.
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CitySA
		End If
		
		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				' The shared command may still carry parameters from an earlier call, so they are
				' cleared before this parameterless statement runs.
				SqlTransObj.SqlCmd.Parameters.Clear()
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			' AssignResult replaces Rows with whatever the reader returns and reports whether
			' anything came back.
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			' An empty table is EMPTY, not FAILED. FAILED is set only when an exception is caught.
			if Me.Rows.Count = 0 Then
				Result.Result = RESULTTYPE.EMPTY
			Else
				Result.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		' Reached with an open reader only when an exception interrupted the Try before the reader
		' was closed.
		If Dr IsNot Nothing Then Dr.Close()
		' Only the connection this method opened is closed; the transactional connection must stay
		' open for later statements.
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		' Recorded on both success and failure so callers can inspect the outcome afterwards.
		Me.LastExecutionResult = Result
		Return Result
    End Function
    
    ''' <summary>
    ''' Selects the single row with this key into Rows, giving EMPTY when no row matches.
    ''' </summary>
    public Function GetDataByKey(pKodeKota as String)As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand = Nothing    
		Dim Dr As SqlDataReader = Nothing    
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CitySK
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CitySK
		End If
		
		Try
			If SqlTransObj Is Nothing
				' Parameters are added to a fresh command, so index 0 is always the key parameter
				' here.
				Cmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				Cmd.Parameters(0).Value = pKodeKota
            
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeKota
            
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			if Me.Rows.Count = 0 Then
				Result.Result = RESULTTYPE.EMPTY
			Else
				Result.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
    End Function
    
    ''' <summary>
    ''' Loads every row matching a raw SQL condition into Rows, for example "NamaKota LIKE 'B%'".
    ''' </summary>
    public Function GetDataFilter(Filter As String)As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand = Nothing
		Dim Dr As SqlDataReader = Nothing 
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			' The filter becomes part of the command text and is not a parameter. With Filter "CB
			' = 'x'", the command ends "WHERE CB = 'x';".
			Cmd.CommandText = String.Format(FAdministration_CitySAF, Filter)
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_CitySAF, Filter)
		End If
        
		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()					
				Dr = SqlTransObj.SqlCmd.ExecuteReader()			
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			if Me.Rows.Count = 0 Then
				Result.Result = RESULTTYPE.EMPTY
			Else
				Result.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
    End Function
    
    ''' <summary>
    ''' Like GetDataFilter but limited to the first NumberOfRows rows. For example, Filter "MO IS
    ''' NULL" with 10 gives "SELECT TOP 10 ... WHERE MO IS NULL;".
    ''' </summary>
    public Function GetDataFilterTopN(Filter As String, NumberOfRows As Integer)As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand = Nothing    
		Dim Dr As SqlDataReader = Nothing     
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			' Argument order matters: Filter fills {0} and NumberOfRows fills {1}, matching the
			' template.
			Cmd.CommandText = String.Format(FAdministration_CitySAFTOPN,Filter, NumberOfRows)
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_CitySAFTOPN, Filter, NumberOfRows)
		End If
       
		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()					
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			if Me.Rows.Count = 0 Then
				Result.Result = RESULTTYPE.EMPTY
			Else
				Result.Result = RESULTTYPE.SUCCESS
			End If
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
    End Function
	
    ''' <summary>
    ''' Inserts one row and, through the batch's trailing select, loads the stored row into Rows.
    ''' Parameters are Object so that Nothing can be passed for any column.
    ''' </summary>
    public Function Insert(pKodeKota as Object, pNamaKota as Object, pCB as Object, pCO as Object, pMB as Object, pMO as Object)As ExecutionResult
		Dim Result As ExecutionResult = new ExecutionResult()
		Dim Cmd As SqlCommand = Nothing
		Dim Dr As SqlDataReader = Nothing  
		
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CityI
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CityI
		End If

		Try
			If SqlTransObj Is Nothing
		        Cmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
		        ' Nothing becomes DBNull.Value so the column is written as SQL NULL. The
		        ' positional indexes 0 to 5 must follow the Add order.
		        Cmd.Parameters(0).Value = Iif(pKodeKota is nothing,DBNull.Value, pKodeKota)        
		        Cmd.Parameters.Add("@pNamaKota", SqlDbType.VarChar)
		        Cmd.Parameters(1).Value = Iif(pNamaKota is nothing,DBNull.Value, pNamaKota)        
		        Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
		        Cmd.Parameters(2).Value = Iif(pCB is nothing,DBNull.Value, pCB)        
		        Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
		        Cmd.Parameters(3).Value = Iif(pCO is nothing,DBNull.Value, pCO)        
		        Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
		        Cmd.Parameters(4).Value = Iif(pMB is nothing,DBNull.Value, pMB)        
		        Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
		        Cmd.Parameters(5).Value = Iif(pMO is nothing,DBNull.Value, pMO)        
            
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				' Clears leftovers from the previous statement on the shared command before adding
				' this statement's six parameters.
				SqlTransObj.SqlCmd.Parameters.Clear()
				
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = Iif(pKodeKota is nothing,DBNull.Value, pKodeKota)
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = Iif(pNamaKota is nothing,DBNull.Value, pNamaKota)
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = Iif(pCB is nothing,DBNull.Value, pCB)
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(3).Value = Iif(pCO is nothing,DBNull.Value, pCO)
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(4).Value = Iif(pMB is nothing,DBNull.Value, pMB)
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(5).Value = Iif(pMO is nothing,DBNull.Value, pMO)
				
				Dr = SqlTransObj.SqlCmd.ExecuteReader()			
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
            
			' SUCCESS is set whether or not the select returned a row; IsHasResult shows whether
			' the inserted row was read back.
			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
	End Function
    
    ''' <summary>
    ''' Deletes the row with this key after first selecting it, so Rows and IsHasResult reveal what
    ''' was removed. A missing key still gives SUCCESS, with IsHasResult False.
    ''' </summary>
    public Function DeleteByKey(pKodeKota as String)As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand =  Nothing  
		Dim Dr As SqlDataReader = Nothing   
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CityD
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CityD
		End If
		
		Try
			If SqlTransObj Is Nothing
				Cmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				Cmd.Parameters(0).Value = pKodeKota
            
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()

				SqlTransObj.SqlCmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeKota
            
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			' Deletes report SUCCESS even when nothing matched; check IsHasResult or RowCount to
			' see whether anything was removed.
			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try
		
		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If 

		Me.LastExecutionResult = Result
		Return Result
	End Function
    
    ''' <summary>
    ''' Deletes every row matching the raw condition; the preceding select leaves those rows in
    ''' Rows.
    ''' </summary>
    public Function DeleteFilter(Filter as String)As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim cmd As SqlCommand =  Nothing  
        Dim dr As SqlDataReader = Nothing   
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = String.Format(FAdministration_CityDF, Filter)
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_CityDF, Filter)
		End If

		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()	
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			' SUCCESS here only means no exception was raised; the number of removed rows equals
			' RowCount.
			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try
        
		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
    End Function
   
    ''' <summary>
    ''' Empties the table. Since the statement returns no rows, Rows is cleared and IsHasResult is
    ''' False on success.
    ''' </summary>
    public Function Truncate()As ExecutionResult
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim cmd As SqlCommand = Nothing    
		Dim dr As SqlDataReader = Nothing     
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CityT
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CityT
		End If

		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()	
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			' Called even though TRUNCATE returns nothing, which has the side effect of clearing
			' Rows.
			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing

			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try

		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
    End Function
    
    ''' <summary>
    ''' First step of a keyed update. It remembers the key and copies the current row into
    ''' UpdateRow, not Rows, for the caller to edit before calling Update.
    ''' </summary>
    Public Function BeginUpdate(pKodeKota as String)As ExecutionResult
        ' Stored before any database work, so Update uses this key even if the lookup below fails.
        Me.pkKodeKota = pKodeKota
        Dim Result As ExecutionResult = new ExecutionResult()
        Dim Cmd As SqlCommand = Nothing    
		Dim Dr As SqlDataReader = Nothing     
        
        If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CitySK
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CitySK
		End If
		
		Try
			If SqlTransObj Is Nothing
				Cmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				Cmd.Parameters(0).Value = pKodeKota
            
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				
				SqlTransObj.SqlCmd.Parameters.Add("@pKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pKodeKota
            
				Dr = SqlTransObj.SqlCmd.ExecuteReader()
			End If
            
			' Rows is emptied and not refilled here; the loaded data lives only in UpdateRow.
			Me.Rows.Clear()
            
			' The same UpdateRow object is overwritten in place; if the key matched several rows,
			' the last row read would remain. With no match, UpdateRow keeps whatever values it
			' held before.
			While Dr.Read()
				Result.IsHasResult = True
				UpdateRow.KodeKota  = CType(Dr(0), String)
				UpdateRow.NamaKota  = CType(Iif(Dr.IsDBNull(1),Nothing,Dr(1)), String)
				UpdateRow.CB  = CType(Dr(2), String)
				UpdateRow.CO  = CType(Dr(3), DateTime?)
				UpdateRow.MB  = CType(Iif(Dr.IsDBNull(4),Nothing,Dr(4)), String)
				UpdateRow.MO  = CType(Iif(Dr.IsDBNull(5),Nothing,Dr(5)), DateTime?)
          
			End While 
			Dr.Close()
			Dr = Nothing
        
			' IsHasResult is set only inside the loop, so no matching row yields EMPTY.
			Result.Result = If(Result.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try
        
		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
	End Function
       
	''' <summary>
	''' Writes UpdateRow back to the row located by the key stored in BeginUpdate, then reloads the
	''' row under its possibly new key into Rows.
	''' </summary>
	public Function Update()As ExecutionResult
		' Without a key stored by BeginUpdate, a blank ExecutionResult is returned and
		' LastExecutionResult is left unchanged.
		If pkKodeKota = Nothing Then Return New ExecutionResult()
    
		Dim Result As ExecutionResult = new ExecutionResult()
		Dim Cmd As SqlCommand = Nothing    
		Dim Dr As SqlDataReader = Nothing     
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			Cmd.CommandText = FAdministration_CityU
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = FAdministration_CityU
		End If

		Try
			If SqlTransObj Is Nothing
				' Runs on its own connection and refills Rows and LastExecutionResult before the
				' update. Both are replaced again by the end of this method.
				GetdataByKey(pkKodeKota)
				
				' Parameters are matched by name in the SQL, but these indexes must follow the Add
				' order because values are set positionally.
				Cmd.Parameters.Add("@pkKodeKota", SqlDbType.VarChar)
				Cmd.Parameters(0).Value = pkKodeKota
                     
				' Taking the new key from UpdateRow.KodeKota lets a key change. For example,
				' BeginUpdate("A") followed by setting UpdateRow.KodeKota to "B" updates the row
				' WHERE KodeKota = 'A' and then selects the row with key 'B'.
				Cmd.Parameters.Add("@ppkKodeKota", SqlDbType.VarChar)
				Cmd.Parameters(1).Value = Me.UpdateRow.KodeKota         
				Cmd.Parameters.Add("@pNamaKota", SqlDbType.VarChar)
				Cmd.Parameters(2).Value = Iif(UpdateRow.NamaKota is nothing,DBNull.Value, UpdateRow.NamaKota)        
				Cmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				Cmd.Parameters(3).Value = Me.UpdateRow.CB         
				Cmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				' Unlike NamaKota, MB and MO, this value and CB are passed without mapping Nothing
				' to DBNull.
				Cmd.Parameters(4).Value = Me.UpdateRow.CO         
				Cmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				Cmd.Parameters(5).Value = Iif(UpdateRow.MB is nothing,DBNull.Value, UpdateRow.MB)        
				Cmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				Cmd.Parameters(6).Value = Iif(UpdateRow.MO is nothing,DBNull.Value, UpdateRow.MO)        
				
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
			Else
				SqlTransObj.SqlCmd.Parameters.Clear()
				SqlTransObj.SqlCmd.Parameters.Add("@pkKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(0).Value = pkKodeKota
                     
				SqlTransObj.SqlCmd.Parameters.Add("@ppkKodeKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(1).Value = Me.UpdateRow.KodeKota
				SqlTransObj.SqlCmd.Parameters.Add("@pNamaKota", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(2).Value = Iif(UpdateRow.NamaKota is nothing,DBNull.Value, UpdateRow.NamaKota)        
				SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(3).Value = Me.UpdateRow.CB
				SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(4).Value = Me.UpdateRow.CO
				SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar)
				SqlTransObj.SqlCmd.Parameters(5).Value = Iif(UpdateRow.MB is nothing,DBNull.Value, UpdateRow.MB)        
				SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime)
				SqlTransObj.SqlCmd.Parameters(6).Value = Iif(UpdateRow.MO is nothing,DBNull.Value, UpdateRow.MO)        
				
				Dr = SqlTransObj.SqlCmd.ExecuteReader()			
			End If

			Result.IsHasResult = AssignResult(Dr)
			Dr.Close()
			Dr = Nothing
        
			' SUCCESS whenever no exception is raised; if the old key matched nothing, Rows is
			' simply empty.
			Result.Result = RESULTTYPE.SUCCESS
		Catch ex As Exception
			Result.MessageException = ex.Message
			Result.Result = RESULTTYPE.FAILED
		End Try
            
		If Dr IsNot Nothing Then Dr.Close()
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
	End Function
	
	''' <summary>
	''' Runs a raw SET list against every row matching the raw condition. For example, Filter "CB =
	''' 'x'" with SetValues "[MB] = 'y'" updates those rows, and Rows holds their values from before
	''' the change.
	''' </summary>
	public Function UpdateFilter(Filter As String, SetValues As String)As ExecutionResult
		Dim Result As ExecutionResult = new ExecutionResult()
		Dim Cmd As SqlCommand =  Nothing    
		Dim Dr As SqlDataReader =  Nothing     
        
		If SqlTransObj Is Nothing
			Cmd = new SqlCommand()
			Cmd.Connection = New SqlConnection(Me.ConnectionString)
			Cmd.CommandType = CommandType.Text
			Cmd.CommandTimeout = Common.CommandTimeout
			' Filter fills {0}, used by both statements; SetValues fills {1}, after SET.
			Cmd.CommandText = String.Format(FAdministration_CityUF, Filter, SetValues)
			Cmd.Connection.Open()
		Else
			SqlTransObj.SqlCmd.CommandType = CommandType.Text
			SqlTransObj.SqlCmd.CommandTimeout = Common.CommandTimeout
			SqlTransObj.SqlCmd.CommandText = String.Format(FAdministration_CityUF, Filter, SetValues)
		End If

		Try
			If SqlTransObj Is Nothing
				Dr = Cmd.ExecuteReader(Me.CommandBehaviour)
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
		If SqlTransObj Is Nothing
			Cmd.Connection.Close()
			Cmd.Dispose()
		End If

		Me.LastExecutionResult = Result
		Return Result
	End Function
	
	''' <summary>
	''' Copies every row queued in InsertRow into the table with SqlBulkCopy. It does not touch
	''' Rows, and a failure is reported as FAILED.
	''' </summary>
	Public Function BulkInsert() As ExecutionResult
        Dim Result As ExecutionResult = New ExecutionResult()
        Try
            Dim Dt As DataTable = new DataTable("Administration_City")
            'Harus Disesuaikan dengan kolom tabel Administration_City pada SQL Server         
            Dt.Columns.Add("KodeKota")
            Dt.Columns.Add("NamaKota")
            Dt.Columns.Add("CB")
            Dt.Columns.Add("CO")
            Dt.Columns.Add("MB")
            Dt.Columns.Add("MO")

            For Each Row As Administration_CityRow in Me.InsertRow
                ' RowArray must supply values in the same order as the columns added above,
                ' because rows are added positionally.
                Dt.Rows.Add(Row.RowArray)
            Next

            If SqlTransObj Is Nothing 
                ' No column mappings are set, so SqlBulkCopy maps the DataTable columns to the
                ' destination table by position.
                Using DbConnection As SqlConnection = New SqlConnection(Me.ConnectionString)
                    DbConnection.Open()
                    Using BlC As SqlBulkCopy = New SqlBulkCopy(DbConnection)
                        BlC.DestinationTableName = "Administration_City"
                        BlC.WriteToServer(Dt)                
                    End Using
                    Dt.dispose()
                    Result.Result = RESULTTYPE.SUCCESS                
                End Using
            Else
                ' Passing the shared connection and transaction makes the copy commit or roll back
                ' together with the caller's other statements.
                Using BlC As SqlBulkCopy = new SqlBulkCopy(SqlTransObj.SqlCon,SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    BlC.DestinationTableName = "Administration_City"
                    BlC.WriteToServer(Dt)                        
                End Using      
                Dt.dispose()
                Result.Result = RESULTTYPE.SUCCESS                
            End If         
        Catch Ex As Exception
            Result.MessageException = Ex.Message
            Result.Result = RESULTTYPE.FAILED                
        End Try 
        Me.LastExecutionResult = Result
        Return Result
	End Function

	''' <summary>
	''' Reports whether a row with this key exists by running GetDataByKey. As a side effect it
	''' replaces Rows and LastExecutionResult.
	''' </summary>
	Public Function IsKeyAvailable(pKodeKota as String) As Boolean
		Try
			' IsHasResult is False both when no row matches and when the lookup failed, so either
			' case returns False.
			Dim IsAvail As ExecutionResult = Me.GetDataByKey(pKodeKota)
			If IsAvail.IsHasResult Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function    

    #End Region


    ''' <summary>
    ''' Shared reader-to-list step used by every statement method. It converts each row of the first
    ''' result set, by column position, into a new Administration_CityRow in Rows.
    ''' </summary>
    Public Function AssignResult(Dr As SqlDataReader) As Boolean        
		' Cleared before reading, so a statement that returns no rows, such as TRUNCATE, leaves
		' Rows empty.
		Me.Rows.Clear()
           
        While Dr.Read()
				Dim Row As Administration_CityRow = New Administration_CityRow()
				' KodeKota, CB and CO are converted without a DBNull check, so a NULL in one of
				' them throws a cast exception, which the calling method reports as FAILED.
				Row.KodeKota  = CType(Dr(0), String)
				Row.NamaKota  = CType(Iif(Dr.IsDBNull(1),Nothing,Dr(1)), String)
				Row.CB  = CType(Dr(2), String)
				Row.CO  = CType(Dr(3), DateTime?)
				Row.MB  = CType(Iif(Dr.IsDBNull(4),Nothing,Dr(4)), String)
				Row.MO  = CType(Iif(Dr.IsDBNull(5),Nothing,Dr(5)), DateTime?)
	
				Me.Rows.Add(Row)
			End While 

        ' True means at least one row was loaded; every caller stores this value as IsHasResult.
        If Me.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
