Imports System.Data.SqlClient

''' <summary>
''' Reads and writes rows of the Security_WebUser SQL Server table, either on a connection it opens
''' and closes per call from ConnectionString or on the shared command and transaction of a SqlTrans
''' given to the constructor. Most methods follow one pattern: set up the command, execute a reader,
''' let AssignResult copy the returned rows into the public Rows list, then store the outcome in
''' LastExecutionResult and return it. The insert, delete and update batches also SELECT the
''' affected rows, before the change for deletes and UpdateFilter and after it for Insert and
''' Update, so Rows shows what was touched. A single-row update takes two calls in order:
''' BeginUpdate loads a row into UpdateRow and remembers its key, the caller edits UpdateRow, then
''' Update writes it back. BulkInsert instead sends the InsertRow list through SqlBulkCopy, and
''' Security_WebUserDataTable turns Rows into a DataTable with display column names.
''' </summary>
Public Class Security_WebUser


    ''' <summary>
    ''' Used only when no SqlTrans was given; each call then builds a new SqlConnection from it,
    ''' opens it, and closes it before returning.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Passed to ExecuteReader only on the per-call connection path; with CloseConnection, closing
    ''' the reader also closes that connection, so the later explicit Close finds it already closed,
    ''' which SqlConnection treats as a no-op. The transaction path ignores this field so the
    ''' SqlTrans connection stays open.
    ''' </summary>
    Public CommandBehaviour As CommandBehavior = CommandBehavior.CloseConnection
    ''' <summary>
    ''' Overwritten at the end of every data method with the same object the method returns, so
    ''' callers that drop the return value can still inspect it; Update's early return leaves it
    ''' untouched.
    ''' </summary>
    Public LastExecutionResult As New ExecutionResult

    ''' <summary>
    ''' Result buffer shared by all reads: AssignResult clears and refills it on each call, so it
    ''' only holds the rows of the most recent statement, including after the insert, delete and
    ''' update batches.
    ''' </summary>
    Public Rows As New List(Of Security_WebUserRow)
    ''' <summary>
    ''' Edit buffer for the BeginUpdate and Update pair; BeginUpdate overwrites its fields from the
    ''' database and Update sends every field back as the new column values, so only one row can be
    ''' staged at a time.
    ''' </summary>
    Public UpdateRow As New Security_WebUserRow
    ''' <summary>
    ''' Rows queued by the caller for BulkInsert; nothing in this class adds to the list or clears
    ''' it.
    ''' </summary>
    Public InsertRow As New List(Of Security_WebUserRow)

    ''' <summary>
    ''' Pairs of table column name and display label, rebuilt by PrepareNewColName each time
    ''' Security_WebUserDataTable is read.
    ''' </summary>
    Private SubColNameList As New List(Of SubsColName)

    ''' <summary>
    ''' Clearing first keeps the list from growing by another 24 pairs on every read of the
    ''' DataTable property. Each label is the column name with a space before each inner capital,
    ''' e.g. UserFullName becomes User Full Name and CB becomes C B.
    ''' </summary>
    Sub PrepareNewColName()

        SubColNameList.Clear()
        SubColNameList.Add(New SubsColName("UserId", "User Id"))
        SubColNameList.Add(New SubsColName("UserFullName", "User Full Name"))
        SubColNameList.Add(New SubsColName("BranchCode", "Branch Code"))
        SubColNameList.Add(New SubsColName("EmployeeCode", "Employee Code"))
        SubColNameList.Add(New SubsColName("UserProfileId", "User Profile Id"))
        SubColNameList.Add(New SubsColName("Password", "Password"))
        SubColNameList.Add(New SubsColName("Biometric", "Biometric"))
        SubColNameList.Add(New SubsColName("Email", "Email"))
        SubColNameList.Add(New SubsColName("ForgotPassword", "Forgot Password"))
        SubColNameList.Add(New SubsColName("ForgotPasswordToken", "Forgot Password Token"))
        SubColNameList.Add(New SubsColName("MustChangePassword", "Must Change Password"))
        SubColNameList.Add(New SubsColName("LastPasswordChange", "Last Password Change"))
        SubColNameList.Add(New SubsColName("PreviousPassword1", "Previous Password1"))
        SubColNameList.Add(New SubsColName("PreviousPassword2", "Previous Password2"))
        SubColNameList.Add(New SubsColName("PreviousPassword3", "Previous Password3"))
        SubColNameList.Add(New SubsColName("Suspended", "Suspended"))
        SubColNameList.Add(New SubsColName("Active", "Active"))
        SubColNameList.Add(New SubsColName("IsLoggedOut", "Is Logged Out"))
        SubColNameList.Add(New SubsColName("CurrentFailedLoginAttempt", "Current Failed Login Attempt"))
        SubColNameList.Add(New SubsColName("LastLogin", "Last Login"))
        SubColNameList.Add(New SubsColName("CB", "C B"))
        SubColNameList.Add(New SubsColName("CO", "C O"))
        SubColNameList.Add(New SubsColName("MB", "M B"))
        SubColNameList.Add(New SubsColName("MO", "M O"))
    End Sub

    ''' <summary>
    ''' Returns the first row of the last result; it throws ArgumentOutOfRangeException when Rows is
    ''' empty, so check RowCount or an EMPTY result first.
    ''' </summary>
    Public ReadOnly Property Row() As Security_WebUserRow
        Get
            Return Rows(0)
        End Get

    End Property

    ''' <summary>
    ''' Equals the number of rows the last AssignResult call read, or 0 after BeginUpdate, which
    ''' clears Rows without refilling it.
    ''' </summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            Return Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds a new DataTable on every read, so edits made to the returned table do not flow back
    ''' into Rows.
    ''' </summary>
    Public ReadOnly Property Security_WebUserDataTable() As DataTable
        Get
            Dim DT As New DataTable("Security_WebUser")

            ' Column types mirror the row fields: the three date columns and CO and MO as
            ' DateTime, the failed login counter as Integer, everything else as String.
            DT.Columns.Add("UserId", GetType(String))
            DT.Columns.Add("UserFullName", GetType(String))
            DT.Columns.Add("BranchCode", GetType(String))
            DT.Columns.Add("EmployeeCode", GetType(String))
            DT.Columns.Add("UserProfileId", GetType(String))
            DT.Columns.Add("Password", GetType(String))
            DT.Columns.Add("Biometric", GetType(String))
            DT.Columns.Add("Email", GetType(String))
            DT.Columns.Add("ForgotPassword", GetType(String))
            DT.Columns.Add("ForgotPasswordToken", GetType(String))
            DT.Columns.Add("MustChangePassword", GetType(String))
            DT.Columns.Add("LastPasswordChange", GetType(DateTime))
            DT.Columns.Add("PreviousPassword1", GetType(String))
            DT.Columns.Add("PreviousPassword2", GetType(String))
            DT.Columns.Add("PreviousPassword3", GetType(String))
            DT.Columns.Add("Suspended", GetType(String))
            DT.Columns.Add("Active", GetType(String))
            DT.Columns.Add("IsLoggedOut", GetType(String))
            DT.Columns.Add("CurrentFailedLoginAttempt", GetType(Integer))
            DT.Columns.Add("LastLogin", GetType(DateTime))
            DT.Columns.Add("CB", GetType(String))
            DT.Columns.Add("CO", GetType(DateTime))
            DT.Columns.Add("MB", GetType(String))
            DT.Columns.Add("MO", GetType(DateTime))

            For Each R As Security_WebUserRow In Rows
                ' Values are added by position, so this argument order has to match the column
                ' order declared above; a mismatch either fails the type conversion or puts a
                ' value under the wrong heading.
                DT.Rows.Add(R.UserId, R.UserFullName, R.BranchCode, R.EmployeeCode, R.UserProfileId, R.Password, R.Biometric, R.Email, R.ForgotPassword, R.ForgotPasswordToken, R.MustChangePassword, R.LastPasswordChange, R.PreviousPassword1, R.PreviousPassword2, R.PreviousPassword3, R.Suspended, R.Active, R.IsLoggedOut, R.CurrentFailedLoginAttempt, R.LastLogin, R.CB, R.CO, R.MB, R.MO)
            Next

            ' The column names above are the ones paired in SubColNameList, so renaming a column
            ' here also needs its pair changed in PrepareNewColName.
            PrepareNewColName()
            ' The table and the name pairs are handed to Common.ReplaceColumnName, and its return
            ' value is what callers receive.
            Return Common.ReplaceColumnName(DT, SubColNameList)
        End Get
    End Property

#Region "SQL Statement STANDARD"

    '// Each table you should create one class. In this class the operation focus is select, update, delete and insert. 
    'PrimaryKey(s) is a keyword that the value(s) will be one row if calling select, update and delete.

#Region "Standard SQL Statement Variables"
    ''' <summary>
    ''' Set only by the SqlTrans constructor; every method tests it to choose between the shared
    ''' transaction command and a private connection.
    ''' </summary>
    Private SqlTransObj As SqlTrans

    ''' <summary>
    ''' Key of the row staged by BeginUpdate; Update uses it in the WHERE clause, so it stays the
    ''' key the row had at load time even if UpdateRow.UserId is changed afterwards.
    ''' </summary>
    Private pkUserId As String = Nothing

    ''' <summary>
    ''' The column order in every SELECT template here is the order AssignResult and BeginUpdate
    ''' read by ordinal 0 to 23; adding or reordering a column means changing those readers too.
    ''' </summary>
    Private FSecurity_WebUserSA As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser];"
    ''' <summary>
    ''' {0} is replaced by String.Format with raw SQL text, so the filter is sent exactly as
    ''' written, for example [BranchCode] = 'B1'.
    ''' </summary>
    Private FSecurity_WebUserSAF As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE {0};"
    ''' <summary>
    ''' GetDataFilterTopN passes the filter as {0} and the row count as {1}, so filter [BranchCode]
    ''' = 'B1' with 5 rows gives SELECT TOP 5 ... WHERE [BranchCode] = 'B1'; with no ORDER BY the
    ''' server picks which 5 rows come back.
    ''' </summary>
    Private FSecurity_WebUserSAFTOPN As String = "SELECT TOP {1} [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE {0};"
    Private FSecurity_WebUserSK As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE [UserId] = @pUserId;"
    ''' <summary>
    ''' The trailing SELECT reads back the row just inserted by its UserId, so after Insert the Rows
    ''' list holds the stored row as the database returns it.
    ''' </summary>
    Private FSecurity_WebUserI As String = "INSERT INTO [Security_WebUser] ([UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO]) VALUES (@pUserId, @pUserFullName, @pBranchCode, @pEmployeeCode, @pUserProfileId, @pPassword, @pBiometric, @pEmail, @pForgotPassword, @pForgotPasswordToken, @pMustChangePassword, @pLastPasswordChange, @pPreviousPassword1, @pPreviousPassword2, @pPreviousPassword3, @pSuspended, @pActive, @pIsLoggedOut, @pCurrentFailedLoginAttempt, @pLastLogin, @pCB, @pCO, @pMB, @pMO); SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE [UserId] = @pUserId;"
    ''' <summary>
    ''' The SELECT runs before the DELETE so the reader's first result set, the only one
    ''' AssignResult reads, holds the rows about to be removed; after DeleteByKey, Rows shows what
    ''' was deleted.
    ''' </summary>
    Private FSecurity_WebUserD As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE [UserId] = @pUserId; DELETE FROM [Security_WebUser] WHERE [UserId] = @pUserId;"
    ''' <summary>
    ''' The same filter text fills both {0} places, so the SELECT and the DELETE cover the same
    ''' condition within one batch.
    ''' </summary>
    Private FSecurity_WebUserDF As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE {0}; DELETE FROM [Security_WebUser] WHERE {0};"
    ''' <summary>
    ''' No SELECT follows, so the reader returns no rows and Rows ends up empty.
    ''' </summary>
    Private FSecurity_WebUserT As String = "TRUNCATE TABLE [Security_WebUser];"
    Private FSecurity_WebUserU As String = "UPDATE [Security_WebUser] SET [UserId] = @ppkUserId, [UserFullName] = @pUserFullName, [BranchCode] = @pBranchCode, [EmployeeCode] = @pEmployeeCode, [UserProfileId] = @pUserProfileId, [Password] = @pPassword, [Biometric] = @pBiometric, [Email] = @pEmail, [ForgotPassword] = @pForgotPassword, [ForgotPasswordToken] = @pForgotPasswordToken, [MustChangePassword] = @pMustChangePassword, [LastPasswordChange] = @pLastPasswordChange, [PreviousPassword1] = @pPreviousPassword1, [PreviousPassword2] = @pPreviousPassword2, [PreviousPassword3] = @pPreviousPassword3, [Suspended] = @pSuspended, [Active] = @pActive, [IsLoggedOut] = @pIsLoggedOut, [CurrentFailedLoginAttempt] = @pCurrentFailedLoginAttempt, [LastLogin] = @pLastLogin, [CB] = @pCB, [CO] = @pCO, [MB] = @pMB, [MO] = @pMO WHERE [UserId] = @pkUserId; SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE [UserId] = @ppkUserId;"
    ''' <summary>
    ''' Here the SELECT comes first, so Rows after UpdateFilter shows the matching rows as they were
    ''' before the SET; {1} is raw assignment text such as [UserFullName] = 'X'.
    ''' </summary>
    Private FSecurity_WebUserUF As String = "SELECT [UserId], [UserFullName], [BranchCode], [EmployeeCode], [UserProfileId], [Password], [Biometric], [Email], [ForgotPassword], [ForgotPasswordToken], [MustChangePassword], [LastPasswordChange], [PreviousPassword1], [PreviousPassword2], [PreviousPassword3], [Suspended], [Active], [IsLoggedOut], [CurrentFailedLoginAttempt], [LastLogin], [CB], [CO], [MB], [MO] FROM [Security_WebUser] WHERE {0}; UPDATE [Security_WebUser] SET {1} WHERE {0};"
#End Region

#Region "Standard SQL Statement Functions"

#Region "Constructor"
    ''' <summary>
    ''' Per-call connection mode: each method opens its own connection from this string and closes
    ''' it before returning.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' Transaction mode: methods reuse the SqlCmd of the given SqlTrans, and BulkInsert its SqlCon
    ''' and SqlTrn; no connection is opened or closed here, and commit or rollback is left to the
    ''' owner of the SqlTrans.
    ''' </summary>
    Public Sub New(ByRef pSqlTransaction As SqlTrans)
        SqlTransObj = pSqlTransaction
    End Sub
#End Region

    ''' <summary>
    ''' Loads every row of the table into Rows.
    ''' </summary>
    Public Function GetData() As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserSA
            ' Setup runs before the Try, so a failure to open the connection reaches the caller as
            ' an exception instead of coming back as FAILED; the same holds for every method
            ' except BulkInsert.
            Cmd.Connection.Open()
        Else
            ' The shared command keeps its connection and transaction; only its text, type and
            ' timeout are replaced, which also discards whatever statement the previous call left
            ' on it.
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserSA
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' The shared command still carries the parameters of the last statement run on it;
                ' clearing them keeps stale names out of this batch.
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' AssignResult replaces Rows and reports whether at least one row was read.
            RES.IsHasResult = AssignResult(Dr)
            ' Closing the reader here matters in transaction mode, since a connection without MARS
            ' allows one open reader at a time and the next statement on the SqlTrans could not
            ' run; setting Dr to Nothing stops the close below from running twice.
            Dr.Close()
            Dr = Nothing

            ' For reads an empty result is reported as EMPTY rather than SUCCESS; FAILED is used
            ' only when an exception was caught.
            If Rows.Count = 0 Then
                RES.Result = RESULTTYPE.EMPTY
            Else
                RES.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            ' Only the message is kept; the exception is swallowed and Rows keeps whatever
            ' AssignResult had added before the failure.
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        ' Covers an exception thrown after the reader opened but before it was closed inside the
        ' Try.
        If Dr IsNot Nothing Then Dr.Close()
        ' Only the per-call connection is closed and its command disposed; the SqlTrans connection
        ' must stay open for the rest of the transaction.
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Reads the rows whose UserId equals pUserId through a parameter, so the value needs no SQL
    ''' quoting.
    ''' </summary>
    Public Function GetDataByKey(ByVal pUserId As String) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                ' A Nothing pUserId leaves the parameter without a value, which SqlClient treats
                ' as not supplied, so the statement errors and the result is FAILED.
                Cmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                RES.Result = RESULTTYPE.EMPTY
            Else
                RES.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Reads the rows matching a caller-written condition; Filter must be a complete SQL boolean
    ''' expression, and an empty Filter leaves WHERE with nothing after it, which the server rejects
    ''' as FAILED.
    ''' </summary>
    Public Function GetDataFilter(ByVal Filter As String) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            ' Nothing in Filter is parameterized, so literal values inside it must already be
            ' written in SQL syntax, with string literals quoted.
            Cmd.CommandText = String.Format(FSecurity_WebUserSAF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_WebUserSAF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                RES.Result = RESULTTYPE.EMPTY
            Else
                RES.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function


    ''' <summary>
    ''' Same as GetDataFilter but capped at NumberOfRows; 0 returns no rows and yields EMPTY, while
    ''' a negative count makes TOP fail and yields FAILED.
    ''' </summary>
    Public Function GetDataFilterTopN(ByVal Filter As String, ByVal NumberOfRows As Integer) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_WebUserSAFTOPN, Filter, NumberOfRows)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_WebUserSAFTOPN, Filter, NumberOfRows)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            If Rows.Count = 0 Then
                RES.Result = RESULTTYPE.EMPTY
            Else
                RES.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function


    ''' <summary>
    ''' Inserts one row from 24 loosely typed arguments given in table column order and reads it
    ''' back into Rows; a row the database rejects raises a SQL error that ends as FAILED with its
    ''' message kept.
    ''' </summary>
    Public Function Insert(ByVal pUserId As Object, ByVal pUserFullName As Object, ByVal pBranchCode As Object, ByVal pEmployeeCode As Object, ByVal pUserProfileId As Object, ByVal pPassword As Object, ByVal pBiometric As Object, ByVal pEmail As Object, ByVal pForgotPassword As Object, ByVal pForgotPasswordToken As Object, ByVal pMustChangePassword As Object, ByVal pLastPasswordChange As Object, ByVal pPreviousPassword1 As Object, ByVal pPreviousPassword2 As Object, ByVal pPreviousPassword3 As Object, ByVal pSuspended As Object, ByVal pActive As Object, ByVal pIsLoggedOut As Object, ByVal pCurrentFailedLoginAttempt As Object, ByVal pLastLogin As Object, ByVal pCB As Object, ByVal pCO As Object, ByVal pMB As Object, ByVal pMO As Object) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserI
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserI
        End If

        Try
            If SqlTransObj Is Nothing Then
                ' IIf turns Nothing into DBNull.Value because SqlClient treats a parameter whose
                ' Value is Nothing as missing rather than NULL; IIf evaluates both branches, which
                ' has no effect here since neither has side effects.
                Cmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = IIf(pUserId Is Nothing, DBNull.Value, pUserId)
                Cmd.Parameters.Add("@pUserFullName", SqlDbType.VarChar).Value = IIf(pUserFullName Is Nothing, DBNull.Value, pUserFullName)
                Cmd.Parameters.Add("@pBranchCode", SqlDbType.VarChar).Value = IIf(pBranchCode Is Nothing, DBNull.Value, pBranchCode)
                Cmd.Parameters.Add("@pEmployeeCode", SqlDbType.VarChar).Value = IIf(pEmployeeCode Is Nothing, DBNull.Value, pEmployeeCode)
                Cmd.Parameters.Add("@pUserProfileId", SqlDbType.VarChar).Value = IIf(pUserProfileId Is Nothing, DBNull.Value, pUserProfileId)
                Cmd.Parameters.Add("@pPassword", SqlDbType.VarChar).Value = IIf(pPassword Is Nothing, DBNull.Value, pPassword)
                Cmd.Parameters.Add("@pBiometric", SqlDbType.VarChar).Value = IIf(pBiometric Is Nothing, DBNull.Value, pBiometric)
                Cmd.Parameters.Add("@pEmail", SqlDbType.VarChar).Value = IIf(pEmail Is Nothing, DBNull.Value, pEmail)
                Cmd.Parameters.Add("@pForgotPassword", SqlDbType.VarChar).Value = IIf(pForgotPassword Is Nothing, DBNull.Value, pForgotPassword)
                Cmd.Parameters.Add("@pForgotPasswordToken", SqlDbType.VarChar).Value = IIf(pForgotPasswordToken Is Nothing, DBNull.Value, pForgotPasswordToken)
                Cmd.Parameters.Add("@pMustChangePassword", SqlDbType.VarChar).Value = IIf(pMustChangePassword Is Nothing, DBNull.Value, pMustChangePassword)
                Cmd.Parameters.Add("@pLastPasswordChange", SqlDbType.DateTime).Value = IIf(pLastPasswordChange Is Nothing, DBNull.Value, pLastPasswordChange)
                Cmd.Parameters.Add("@pPreviousPassword1", SqlDbType.VarChar).Value = IIf(pPreviousPassword1 Is Nothing, DBNull.Value, pPreviousPassword1)
                Cmd.Parameters.Add("@pPreviousPassword2", SqlDbType.VarChar).Value = IIf(pPreviousPassword2 Is Nothing, DBNull.Value, pPreviousPassword2)
                Cmd.Parameters.Add("@pPreviousPassword3", SqlDbType.VarChar).Value = IIf(pPreviousPassword3 Is Nothing, DBNull.Value, pPreviousPassword3)
                Cmd.Parameters.Add("@pSuspended", SqlDbType.VarChar).Value = IIf(pSuspended Is Nothing, DBNull.Value, pSuspended)
                Cmd.Parameters.Add("@pActive", SqlDbType.VarChar).Value = IIf(pActive Is Nothing, DBNull.Value, pActive)
                Cmd.Parameters.Add("@pIsLoggedOut", SqlDbType.VarChar).Value = IIf(pIsLoggedOut Is Nothing, DBNull.Value, pIsLoggedOut)
                ' The counter is sent as Int and the date columns as DateTime, so those Object
                ' arguments must convert to the matching type or the execution fails inside the
                ' Try.
                Cmd.Parameters.Add("@pCurrentFailedLoginAttempt", SqlDbType.Int).Value = IIf(pCurrentFailedLoginAttempt Is Nothing, DBNull.Value, pCurrentFailedLoginAttempt)
                Cmd.Parameters.Add("@pLastLogin", SqlDbType.DateTime).Value = IIf(pLastLogin Is Nothing, DBNull.Value, pLastLogin)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                ' The first result set of the batch is the trailing SELECT, since the INSERT
                ' itself returns no rows.
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                ' Same parameters as the branch above, added to the shared command after its old
                ' parameters were cleared.
                SqlTransObj.SqlCmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = IIf(pUserId Is Nothing, DBNull.Value, pUserId)
                SqlTransObj.SqlCmd.Parameters.Add("@pUserFullName", SqlDbType.VarChar).Value = IIf(pUserFullName Is Nothing, DBNull.Value, pUserFullName)
                SqlTransObj.SqlCmd.Parameters.Add("@pBranchCode", SqlDbType.VarChar).Value = IIf(pBranchCode Is Nothing, DBNull.Value, pBranchCode)
                SqlTransObj.SqlCmd.Parameters.Add("@pEmployeeCode", SqlDbType.VarChar).Value = IIf(pEmployeeCode Is Nothing, DBNull.Value, pEmployeeCode)
                SqlTransObj.SqlCmd.Parameters.Add("@pUserProfileId", SqlDbType.VarChar).Value = IIf(pUserProfileId Is Nothing, DBNull.Value, pUserProfileId)
                SqlTransObj.SqlCmd.Parameters.Add("@pPassword", SqlDbType.VarChar).Value = IIf(pPassword Is Nothing, DBNull.Value, pPassword)
                SqlTransObj.SqlCmd.Parameters.Add("@pBiometric", SqlDbType.VarChar).Value = IIf(pBiometric Is Nothing, DBNull.Value, pBiometric)
                SqlTransObj.SqlCmd.Parameters.Add("@pEmail", SqlDbType.VarChar).Value = IIf(pEmail Is Nothing, DBNull.Value, pEmail)
                SqlTransObj.SqlCmd.Parameters.Add("@pForgotPassword", SqlDbType.VarChar).Value = IIf(pForgotPassword Is Nothing, DBNull.Value, pForgotPassword)
                SqlTransObj.SqlCmd.Parameters.Add("@pForgotPasswordToken", SqlDbType.VarChar).Value = IIf(pForgotPasswordToken Is Nothing, DBNull.Value, pForgotPasswordToken)
                SqlTransObj.SqlCmd.Parameters.Add("@pMustChangePassword", SqlDbType.VarChar).Value = IIf(pMustChangePassword Is Nothing, DBNull.Value, pMustChangePassword)
                SqlTransObj.SqlCmd.Parameters.Add("@pLastPasswordChange", SqlDbType.DateTime).Value = IIf(pLastPasswordChange Is Nothing, DBNull.Value, pLastPasswordChange)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword1", SqlDbType.VarChar).Value = IIf(pPreviousPassword1 Is Nothing, DBNull.Value, pPreviousPassword1)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword2", SqlDbType.VarChar).Value = IIf(pPreviousPassword2 Is Nothing, DBNull.Value, pPreviousPassword2)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword3", SqlDbType.VarChar).Value = IIf(pPreviousPassword3 Is Nothing, DBNull.Value, pPreviousPassword3)
                SqlTransObj.SqlCmd.Parameters.Add("@pSuspended", SqlDbType.VarChar).Value = IIf(pSuspended Is Nothing, DBNull.Value, pSuspended)
                SqlTransObj.SqlCmd.Parameters.Add("@pActive", SqlDbType.VarChar).Value = IIf(pActive Is Nothing, DBNull.Value, pActive)
                SqlTransObj.SqlCmd.Parameters.Add("@pIsLoggedOut", SqlDbType.VarChar).Value = IIf(pIsLoggedOut Is Nothing, DBNull.Value, pIsLoggedOut)
                SqlTransObj.SqlCmd.Parameters.Add("@pCurrentFailedLoginAttempt", SqlDbType.Int).Value = IIf(pCurrentFailedLoginAttempt Is Nothing, DBNull.Value, pCurrentFailedLoginAttempt)
                SqlTransObj.SqlCmd.Parameters.Add("@pLastLogin", SqlDbType.DateTime).Value = IIf(pLastLogin Is Nothing, DBNull.Value, pLastLogin)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = IIf(pCB Is Nothing, DBNull.Value, pCB)
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = IIf(pCO Is Nothing, DBNull.Value, pCO)
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(pMB Is Nothing, DBNull.Value, pMB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(pMO Is Nothing, DBNull.Value, pMO)
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            ' SUCCESS is set whenever no exception occurred; IsHasResult tells whether the
            ' read-back actually found the new row.
            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Deletes the row with this UserId and leaves the removed rows in Rows; a key that matches
    ''' nothing still returns SUCCESS, with IsHasResult False and Rows empty.
    ''' </summary>
    Public Function DeleteByKey(ByVal pUserId As String) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserD
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserD
        End If

        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Deletes every row matching the raw filter and keeps copies of them in Rows; an empty filter
    ''' makes the whole batch invalid, so nothing is deleted and the result is FAILED.
    ''' </summary>
    Public Function DeleteFilter(ByVal Filter As String) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_WebUserDF, Filter)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_WebUserDF, Filter)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Empties the whole table with TRUNCATE TABLE and reports SUCCESS when no exception occurred.
    ''' </summary>
    Public Function Truncate() As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserT
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserT
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' The statement returns no result set, so AssignResult only clears Rows and
            ' IsHasResult comes back False even on success.
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' First half of a single-row update: loads the row with this key into UpdateRow and remembers
    ''' the key for Update.
    ''' </summary>
    Public Function BeginUpdate(ByVal pUserId As String) As ExecutionResult
        ' The key is stored before the query runs, so even a failed or empty load leaves Update
        ' pointed at this key.
        pkUserId = pUserId
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserSK
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserSK
        End If

        Try
            If SqlTransObj Is Nothing Then
                Cmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pUserId", SqlDbType.VarChar).Value = pUserId
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If

            'Insert retrieved records into UpdateRows
            Rows.Clear()

            ' Rows was cleared above and is not refilled here; the row goes only into UpdateRow,
            ' so Row and RowCount see nothing after BeginUpdate, and if several rows came back the
            ' last one read would win.
            While Dr.Read
                RES.IsHasResult = True
                ' UserId, UserFullName, UserProfileId, Password, ForgotPassword, Suspended,
                ' Active, IsLoggedOut, CB and CO are read without a DBNull check; a NULL in any of
                ' them throws on conversion and the method returns FAILED.
                UpdateRow.UserId = CType(Dr(0), String)
                UpdateRow.UserFullName = CType(Dr(1), String)
                ' IIf yields Nothing for a NULL column, so these fields of UpdateRow hold Nothing
                ' rather than DBNull; Update maps Nothing back to DBNull.Value.
                UpdateRow.BranchCode = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
                UpdateRow.EmployeeCode = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
                UpdateRow.UserProfileId = CType(Dr(4), String)
                UpdateRow.Password = CType(Dr(5), String)
                UpdateRow.Biometric = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
                UpdateRow.Email = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
                UpdateRow.ForgotPassword = CType(Dr(8), String)
                UpdateRow.ForgotPasswordToken = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
                UpdateRow.MustChangePassword = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
                UpdateRow.LastPasswordChange = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
                UpdateRow.PreviousPassword1 = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
                UpdateRow.PreviousPassword2 = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
                UpdateRow.PreviousPassword3 = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
                UpdateRow.Suspended = CType(Dr(15), String)
                UpdateRow.Active = CType(Dr(16), String)
                UpdateRow.IsLoggedOut = CType(Dr(17), String)
                ' A NULL counter is loaded as 0, so a following Update writes 0 instead of NULL.
                If Dr.IsDBNull(18) = True Then
                    UpdateRow.CurrentFailedLoginAttempt = 0
                Else
                    UpdateRow.CurrentFailedLoginAttempt = CType(Dr(18), Integer)
                End If
                UpdateRow.LastLogin = IIf(Dr.IsDBNull(19), Nothing, Dr(19))
                UpdateRow.CB = CType(Dr(20), String)
                UpdateRow.CO = CType(Dr(21), DateTime?)
                UpdateRow.MB = IIf(Dr.IsDBNull(22), Nothing, Dr(22))
                UpdateRow.MO = IIf(Dr.IsDBNull(23), Nothing, Dr(23))
            End While

            Dr.Close()
            Dr = Nothing

            ' With EMPTY, no field was assigned, so UpdateRow still holds whatever it held before
            ' this call.
            RES.Result = If(RES.IsHasResult, RESULTTYPE.SUCCESS, RESULTTYPE.EMPTY)

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Second half of the update pair: writes every field of UpdateRow to the row whose key
    ''' BeginUpdate stored, then reads the row back under its possibly new UserId.
    ''' </summary>
    Public Function Update() As ExecutionResult
        ' In Visual Basic, = Nothing on a String is also true for an empty string, so an unset or
        ' empty stored key returns a blank ExecutionResult without touching the database or
        ' LastExecutionResult.
        If pkUserId = Nothing Then
            Return New ExecutionResult
        End If

        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = FSecurity_WebUserU
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = FSecurity_WebUserU
        End If

        Try
            If SqlTransObj Is Nothing Then
                ' In per-call mode this opens a separate connection to reload the current row; its
                ' result is not used here, but it replaces Rows and LastExecutionResult until this
                ' method overwrites them. The transaction branch has no such call.
                GetDataByKey(pkUserId)
                ' @pkUserId selects the row by the key stored in BeginUpdate, and @ppkUserId
                ' writes UpdateRow.UserId as the new key.
                Cmd.Parameters.Add("@pkUserId", SqlDbType.VarChar).Value = pkUserId
                Cmd.Parameters.Add("@ppkUserId", SqlDbType.VarChar).Value = UpdateRow.UserId
                ' Fields without the IIf wrap are sent as they are; since SqlClient treats a Value
                ' of Nothing as a missing parameter, UserFullName, UserProfileId, Password,
                ' ForgotPassword, Suspended, Active, IsLoggedOut, CB and CO must be set before
                ' calling Update.
                Cmd.Parameters.Add("@pUserFullName", SqlDbType.VarChar).Value = UpdateRow.UserFullName
                Cmd.Parameters.Add("@pBranchCode", SqlDbType.VarChar).Value = IIf(UpdateRow.BranchCode Is Nothing, DBNull.Value, UpdateRow.BranchCode)
                Cmd.Parameters.Add("@pEmployeeCode", SqlDbType.VarChar).Value = IIf(UpdateRow.EmployeeCode Is Nothing, DBNull.Value, UpdateRow.EmployeeCode)
                Cmd.Parameters.Add("@pUserProfileId", SqlDbType.VarChar).Value = UpdateRow.UserProfileId
                Cmd.Parameters.Add("@pPassword", SqlDbType.VarChar).Value = UpdateRow.Password
                Cmd.Parameters.Add("@pBiometric", SqlDbType.VarChar).Value = IIf(UpdateRow.Biometric Is Nothing, DBNull.Value, UpdateRow.Biometric)
                Cmd.Parameters.Add("@pEmail", SqlDbType.VarChar).Value = IIf(UpdateRow.Email Is Nothing, DBNull.Value, UpdateRow.Email)
                Cmd.Parameters.Add("@pForgotPassword", SqlDbType.VarChar).Value = UpdateRow.ForgotPassword
                Cmd.Parameters.Add("@pForgotPasswordToken", SqlDbType.VarChar).Value = IIf(UpdateRow.ForgotPasswordToken Is Nothing, DBNull.Value, UpdateRow.ForgotPasswordToken)
                Cmd.Parameters.Add("@pMustChangePassword", SqlDbType.VarChar).Value = IIf(UpdateRow.MustChangePassword Is Nothing, DBNull.Value, UpdateRow.MustChangePassword)
                Cmd.Parameters.Add("@pLastPasswordChange", SqlDbType.DateTime).Value = IIf(UpdateRow.LastPasswordChange Is Nothing, DBNull.Value, UpdateRow.LastPasswordChange)
                Cmd.Parameters.Add("@pPreviousPassword1", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword1 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword1)
                Cmd.Parameters.Add("@pPreviousPassword2", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword2 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword2)
                Cmd.Parameters.Add("@pPreviousPassword3", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword3 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword3)
                Cmd.Parameters.Add("@pSuspended", SqlDbType.VarChar).Value = UpdateRow.Suspended
                Cmd.Parameters.Add("@pActive", SqlDbType.VarChar).Value = UpdateRow.Active
                Cmd.Parameters.Add("@pIsLoggedOut", SqlDbType.VarChar).Value = UpdateRow.IsLoggedOut
                Cmd.Parameters.Add("@pCurrentFailedLoginAttempt", SqlDbType.Int).Value = UpdateRow.CurrentFailedLoginAttempt
                Cmd.Parameters.Add("@pLastLogin", SqlDbType.DateTime).Value = IIf(UpdateRow.LastLogin Is Nothing, DBNull.Value, UpdateRow.LastLogin)
                Cmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = UpdateRow.CB
                Cmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = UpdateRow.CO
                Cmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                Cmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                ' Same parameters as the branch above, on the cleared shared command; no reload
                ' through GetDataByKey happens in this mode.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlTransObj.SqlCmd.Parameters.Add("@pkUserId", SqlDbType.VarChar).Value = pkUserId
                SqlTransObj.SqlCmd.Parameters.Add("@ppkUserId", SqlDbType.VarChar).Value = UpdateRow.UserId
                SqlTransObj.SqlCmd.Parameters.Add("@pUserFullName", SqlDbType.VarChar).Value = UpdateRow.UserFullName
                SqlTransObj.SqlCmd.Parameters.Add("@pBranchCode", SqlDbType.VarChar).Value = IIf(UpdateRow.BranchCode Is Nothing, DBNull.Value, UpdateRow.BranchCode)
                SqlTransObj.SqlCmd.Parameters.Add("@pEmployeeCode", SqlDbType.VarChar).Value = IIf(UpdateRow.EmployeeCode Is Nothing, DBNull.Value, UpdateRow.EmployeeCode)
                SqlTransObj.SqlCmd.Parameters.Add("@pUserProfileId", SqlDbType.VarChar).Value = UpdateRow.UserProfileId
                SqlTransObj.SqlCmd.Parameters.Add("@pPassword", SqlDbType.VarChar).Value = UpdateRow.Password
                SqlTransObj.SqlCmd.Parameters.Add("@pBiometric", SqlDbType.VarChar).Value = IIf(UpdateRow.Biometric Is Nothing, DBNull.Value, UpdateRow.Biometric)
                SqlTransObj.SqlCmd.Parameters.Add("@pEmail", SqlDbType.VarChar).Value = IIf(UpdateRow.Email Is Nothing, DBNull.Value, UpdateRow.Email)
                SqlTransObj.SqlCmd.Parameters.Add("@pForgotPassword", SqlDbType.VarChar).Value = UpdateRow.ForgotPassword
                SqlTransObj.SqlCmd.Parameters.Add("@pForgotPasswordToken", SqlDbType.VarChar).Value = IIf(UpdateRow.ForgotPasswordToken Is Nothing, DBNull.Value, UpdateRow.ForgotPasswordToken)
                SqlTransObj.SqlCmd.Parameters.Add("@pMustChangePassword", SqlDbType.VarChar).Value = IIf(UpdateRow.MustChangePassword Is Nothing, DBNull.Value, UpdateRow.MustChangePassword)
                SqlTransObj.SqlCmd.Parameters.Add("@pLastPasswordChange", SqlDbType.DateTime).Value = IIf(UpdateRow.LastPasswordChange Is Nothing, DBNull.Value, UpdateRow.LastPasswordChange)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword1", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword1 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword1)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword2", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword2 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword2)
                SqlTransObj.SqlCmd.Parameters.Add("@pPreviousPassword3", SqlDbType.VarChar).Value = IIf(UpdateRow.PreviousPassword3 Is Nothing, DBNull.Value, UpdateRow.PreviousPassword3)
                SqlTransObj.SqlCmd.Parameters.Add("@pSuspended", SqlDbType.VarChar).Value = UpdateRow.Suspended
                SqlTransObj.SqlCmd.Parameters.Add("@pActive", SqlDbType.VarChar).Value = UpdateRow.Active
                SqlTransObj.SqlCmd.Parameters.Add("@pIsLoggedOut", SqlDbType.VarChar).Value = UpdateRow.IsLoggedOut
                SqlTransObj.SqlCmd.Parameters.Add("@pCurrentFailedLoginAttempt", SqlDbType.Int).Value = UpdateRow.CurrentFailedLoginAttempt
                SqlTransObj.SqlCmd.Parameters.Add("@pLastLogin", SqlDbType.DateTime).Value = IIf(UpdateRow.LastLogin Is Nothing, DBNull.Value, UpdateRow.LastLogin)
                SqlTransObj.SqlCmd.Parameters.Add("@pCB", SqlDbType.VarChar).Value = UpdateRow.CB
                SqlTransObj.SqlCmd.Parameters.Add("@pCO", SqlDbType.DateTime).Value = UpdateRow.CO
                SqlTransObj.SqlCmd.Parameters.Add("@pMB", SqlDbType.VarChar).Value = IIf(UpdateRow.MB Is Nothing, DBNull.Value, UpdateRow.MB)
                SqlTransObj.SqlCmd.Parameters.Add("@pMO", SqlDbType.DateTime).Value = IIf(UpdateRow.MO Is Nothing, DBNull.Value, UpdateRow.MO)
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' The first result set is the trailing SELECT by the new key, so Rows gets the row as
            ' stored; an UPDATE that matched no row still reports SUCCESS, and IsHasResult then
            ' only says whether a row with the new UserId exists.
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Applies raw SET text to every row matching the raw filter, keeping the pre-update values of
    ''' those rows in Rows; an empty Filter or SetValues makes the batch invalid and yields FAILED.
    ''' </summary>
    Public Function UpdateFilter(ByVal Filter As String, ByVal SetValues As String) As ExecutionResult
        Dim RES As New ExecutionResult
        Dim Cmd As SqlCommand = Nothing
        Dim Dr As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            Cmd = New SqlCommand
            Cmd.Connection = New SqlConnection(ConnectionString)
            Cmd.CommandType = CommandType.Text
            Cmd.CommandTimeout = CommandTimeout
            Cmd.CommandText = String.Format(FSecurity_WebUserUF, Filter, SetValues)
            Cmd.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = String.Format(FSecurity_WebUserUF, Filter, SetValues)
        End If

        Try
            If SqlTransObj Is Nothing Then
                Dr = Cmd.ExecuteReader(CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                Dr = SqlTransObj.SqlCmd.ExecuteReader
            End If
            RES.IsHasResult = AssignResult(Dr)
            Dr.Close()
            Dr = Nothing

            RES.Result = RESULTTYPE.SUCCESS

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        If Dr IsNot Nothing Then Dr.Close()
        If SqlTransObj Is Nothing Then
            Cmd.Connection.Close()
            Cmd.Dispose()
        End If

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Sends every row queued in InsertRow to the table in one SqlBulkCopy operation; Rows is not
    ''' touched and IsHasResult is not set.
    ''' </summary>
    Public Function BulkInsert() As ExecutionResult
        Dim RES As New ExecutionResult
        Try
            ' Columns added by name only default to String, so every value goes out as text and
            ' SqlBulkCopy converts it to the destination column type.
            Dim DT As New DataTable("Security_WebUser")

            ' With no ColumnMappings, SqlBulkCopy matches columns by position, so this order must
            ' match both RowArray and the column order of the Security_WebUser table.
            DT.Columns.Add("UserId")
            DT.Columns.Add("UserFullName")
            DT.Columns.Add("BranchCode")
            DT.Columns.Add("EmployeeCode")
            DT.Columns.Add("UserProfileId")
            DT.Columns.Add("Password")
            DT.Columns.Add("Biometric")
            DT.Columns.Add("Email")
            DT.Columns.Add("ForgotPassword")
            DT.Columns.Add("ForgotPasswordToken")
            DT.Columns.Add("MustChangePassword")
            DT.Columns.Add("LastPasswordChange")
            DT.Columns.Add("PreviousPassword1")
            DT.Columns.Add("PreviousPassword2")
            DT.Columns.Add("PreviousPassword3")
            DT.Columns.Add("Suspended")
            DT.Columns.Add("Active")
            DT.Columns.Add("IsLoggedOut")
            DT.Columns.Add("CurrentFailedLoginAttempt")
            DT.Columns.Add("LastLogin")
            DT.Columns.Add("CB")
            DT.Columns.Add("CO")
            DT.Columns.Add("MB")
            DT.Columns.Add("MO")

            ' InsertRow is not cleared afterwards, so calling BulkInsert twice sends the same rows
            ' twice; an empty list copies nothing and still returns SUCCESS.
            For Each R As Security_WebUserRow In InsertRow
                ' RowArray is expected to give the values in the order of the columns above; an
                ' array longer than 24 makes Rows.Add throw, which ends as FAILED.
                DT.Rows.Add(R.RowArray)
            Next

            ' Unlike the other methods, the connection here is opened inside the Try, so a
            ' connection failure comes back as FAILED instead of an exception.
            If SqlTransObj Is Nothing Then
                Using Cn As New SqlConnection(ConnectionString)
                    Cn.Open()
                    Using BC As New SqlBulkCopy(Cn)
                        BC.DestinationTableName = "Security_WebUser"
                        BC.WriteToServer(DT)
                    End Using
                    DT.Dispose()
                    RES.Result = RESULTTYPE.SUCCESS
                End Using

            Else
                ' In transaction mode the copy runs inside the SqlTrans transaction, so a later
                ' rollback also removes the copied rows.
                Using BC As New SqlBulkCopy(SqlTransObj.SqlCon, SqlBulkCopyOptions.Default, SqlTransObj.SqlTrn)
                    BC.DestinationTableName = "Security_WebUser"
                    BC.WriteToServer(DT)
                End Using
                DT.Dispose()
                RES.Result = RESULTTYPE.SUCCESS
            End If

        Catch ex As Exception
            RES.MessageException = ex.Message
            RES.Result = RESULTTYPE.FAILED
        End Try

        LastExecutionResult = RES
        Return RES
    End Function

    ''' <summary>
    ''' Returns True when GetDataByKey finds a row with this UserId, meaning the key is already in
    ''' use; any failure, including one to open the connection, returns False just like a missing
    ''' key. Rows and LastExecutionResult are replaced as a side effect.
    ''' </summary>
    Public Function IsKeyAvailable(ByVal pUserId As String) As Boolean
        Try
            If GetDataByKey(pUserId).IsHasResult Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies every row of the reader's current result set into a fresh Rows list and returns
    ''' whether any row was read. Only the first result set is read, which is why each write batch
    ''' places its SELECT where it does; a caller reusing this on its own command must select the
    ''' same 24 columns in the same order.
    ''' </summary>
    Public Function AssignResult(ByVal Dr As SqlDataReader) As Boolean
        Rows.Clear()
        While Dr.Read
            Dim R As New Security_WebUserRow
            ' Ordinals follow the column order of the SELECT templates; CType reads assume the
            ' column is never NULL and throw on a NULL, which the calling method's Catch turns
            ' into FAILED with Rows holding only the rows read before it.
            R.UserId = CType(Dr(0), String)
            R.UserFullName = CType(Dr(1), String)
            ' IIf maps NULL to Nothing; a non-NULL value keeps the column's own .NET type and is
            ' converted to the field type on assignment.
            R.BranchCode = IIf(Dr.IsDBNull(2), Nothing, Dr(2))
            R.EmployeeCode = IIf(Dr.IsDBNull(3), Nothing, Dr(3))
            R.UserProfileId = CType(Dr(4), String)
            R.Password = CType(Dr(5), String)
            R.Biometric = IIf(Dr.IsDBNull(6), Nothing, Dr(6))
            R.Email = IIf(Dr.IsDBNull(7), Nothing, Dr(7))
            R.ForgotPassword = CType(Dr(8), String)
            R.ForgotPasswordToken = IIf(Dr.IsDBNull(9), Nothing, Dr(9))
            R.MustChangePassword = IIf(Dr.IsDBNull(10), Nothing, Dr(10))
            R.LastPasswordChange = IIf(Dr.IsDBNull(11), Nothing, Dr(11))
            R.PreviousPassword1 = IIf(Dr.IsDBNull(12), Nothing, Dr(12))
            R.PreviousPassword2 = IIf(Dr.IsDBNull(13), Nothing, Dr(13))
            R.PreviousPassword3 = IIf(Dr.IsDBNull(14), Nothing, Dr(14))
            R.Suspended = CType(Dr(15), String)
            R.Active = CType(Dr(16), String)
            R.IsLoggedOut = CType(Dr(17), String)
            ' NULL failed-login counts become 0, so readers of Rows cannot tell a NULL from zero.
            If Dr.IsDBNull(18) = True Then
                R.CurrentFailedLoginAttempt = 0
            Else
                R.CurrentFailedLoginAttempt = CType(Dr(18), Integer)
            End If
            R.LastLogin = IIf(Dr.IsDBNull(19), Nothing, Dr(19))
            R.CB = CType(Dr(20), String)
            ' CO is cast to a nullable DateTime but has no DBNull check, so a NULL in that column
            ' still throws like the other CType reads.
            R.CO = CType(Dr(21), DateTime?)
            R.MB = IIf(Dr.IsDBNull(22), Nothing, Dr(22))
            R.MO = IIf(Dr.IsDBNull(23), Nothing, Dr(23))

            Rows.Add(R)
        End While

        ' An empty result returns False and leaves Rows empty, which the Get methods report as
        ' EMPTY.
        If Rows.Count > 0 Then Return True Else Return False
    End Function
#End Region

#End Region

End Class
