Option Explicit On
Imports System.Data.SqlClient

''' <summary>
''' Outcome of one runner call; Result starts as NOPROCESS and the runner sets SUCCESS or FAILED,
''' putting the exception text in MessageException on failure.
''' </summary>
Public Class ExecutionResult

    Public MessageText As String = ""
    Public MessageException As String = ""
    Public Result As RESULTTYPE = RESULTTYPE.NOPROCESS
    Public IsHasResult As Boolean = False

End Class

''' <summary>
''' Runs SQL text either on its own short-lived connection or on the shared command of a SqlTrans,
''' chosen by which constructor built it.
''' </summary>
Public Class SqlRunnerEngine

    Public ConnectionString As String = ""
    ''' <summary>
    ''' With CloseConnection, closing the reader also closes the standalone connection; this is not
    ''' applied in transaction mode, so that connection stays open.
    ''' </summary>
    Public CommandBehaviour As System.Data.CommandBehavior = CommandBehavior.CloseConnection
    Public LastExecutionResult As New ExecutionResult
    Public RunnerDataTable As DataTable = Nothing
    ''' <summary>
    ''' Filled only by a successful SelectScript; a failed call leaves the previous DataSet in
    ''' place.
    ''' </summary>
    Public RunnerDataSet As DataSet = Nothing
    Private SubColNameList As New List(Of SubsColName)
    Private SqlTransObj As SqlTrans

    Sub New(pConnectionString As String)
        ConnectionString = pConnectionString
    End Sub

    ''' <summary>
    ''' In this mode ConnectionString stays empty and every command reuses pSqlTransObj.SqlCmd, so
    ''' its connection and transaction must already be open.
    ''' </summary>
    Public Sub New(ByRef pSqlTransObj As SqlTrans)
        SqlTransObj = pSqlTransObj
    End Sub

    Public Function RunScript(pScript As String) As ExecutionResult

        Dim Result As New ExecutionResult
        Dim CmdObj As SqlCommand = Nothing
        Dim SqlDataReader As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            CmdObj = New SqlCommand
            CmdObj.Connection = New SqlConnection(ConnectionString)
            CmdObj.CommandType = CommandType.Text
            CmdObj.CommandTimeout = CommandTimeout
            CmdObj.CommandText = IIf(pScript.EndsWith(";") = True, pScript, pScript & ";")
            ' Opening happens outside the Try, so a connection failure propagates as an exception
            ' instead of coming back as FAILED.
            CmdObj.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = IIf(pScript.EndsWith(";") = True, pScript, pScript & ";")
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlDataReader = CmdObj.ExecuteReader(Me.CommandBehaviour)
            Else
                ' The shared command may still carry parameters from an earlier caller; clearing
                ' them keeps stale values out of this unparameterised script.
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlDataReader = SqlTransObj.SqlCmd.ExecuteReader
            End If
            ' The reader is closed at once because RunScript returns no rows, only SUCCESS or
            ' FAILED.
            SqlDataReader.Close()
            SqlDataReader = Nothing
            Result.Result = RESULTTYPE.SUCCESS
        Catch wx As Exception
            Result.MessageException = wx.Message
            Result.Result = RESULTTYPE.FAILED
        End Try

        If SqlDataReader IsNot Nothing Then SqlDataReader.Close()
        ' Only the standalone connection is closed here; a transaction connection is left open
        ' until Commit or Rollback closes it.
        If SqlTransObj Is Nothing Then CmdObj.Connection.Close()
        If SqlTransObj Is Nothing Then CmdObj.Dispose()

        LastExecutionResult = Result
        Return Result

    End Function

    ''' <summary>
    ''' Copies the first result set into a new DataTable, which becomes the only table of
    ''' RunnerDataSet; unlike RunScript it sends the text unchanged, with no semicolon added.
    ''' </summary>
    Function SelectScript(pScript As String) As ExecutionResult

        Dim Result As New ExecutionResult
        Dim CmdObj As SqlCommand = Nothing
        Dim SqlDataReader As SqlDataReader = Nothing

        If SqlTransObj Is Nothing Then
            CmdObj = New SqlCommand
            CmdObj.Connection = New SqlConnection(ConnectionString)
            CmdObj.CommandType = CommandType.Text
            CmdObj.CommandTimeout = CommandTimeout
            CmdObj.CommandText = pScript
            CmdObj.Connection.Open()
        Else
            SqlTransObj.SqlCmd.CommandType = CommandType.Text
            SqlTransObj.SqlCmd.CommandTimeout = CommandTimeout
            SqlTransObj.SqlCmd.CommandText = pScript
        End If

        Try
            If SqlTransObj Is Nothing Then
                SqlDataReader = CmdObj.ExecuteReader(Me.CommandBehaviour)
            Else
                SqlTransObj.SqlCmd.Parameters.Clear()
                SqlDataReader = SqlTransObj.SqlCmd.ExecuteReader
            End If

            Dim Ds As New DataSet
            Dim Dt As New DataTable
            Dim DtSchema As New DataTable

            DtSchema = SqlDataReader.GetSchemaTable()

            For i = 0 To DtSchema.Rows.Count - 1
                ' Each schema row describes one result column, and its first item is the column
                ' name.
                Dim ColName As String = DtSchema.Rows(i).Item(0).ToString

                ' Duplicate column names in the result make Columns.Add throw, which the Catch
                ' turns into FAILED.
                Dim DataCol As New DataColumn(ColName, SqlDataReader.GetFieldType(i))
                Dt.Columns.Add(DataCol)
            Next

            Ds.Tables.Add(Dt)

            While SqlDataReader.Read

                Dim DataRowToInsert As DataRow = Dt.NewRow()

                ' Values are copied by ordinal, matching the column order built from the schema;
                ' DBNull is stored explicitly.
                For i = 0 To SqlDataReader.FieldCount - 1
                    If Not IsDBNull(SqlDataReader.GetValue(i)) Then
                        DataRowToInsert(i) = SqlDataReader.GetValue(i)
                    Else
                        DataRowToInsert(i) = DBNull.Value
                    End If
                Next

                Dt.Rows.Add(DataRowToInsert)

            End While

            SqlDataReader.Close()
            RunnerDataSet = Ds
            Result.Result = RESULTTYPE.SUCCESS
        Catch wx As Exception
            Result.MessageException = wx.Message
            Result.Result = RESULTTYPE.FAILED
        End Try

        If SqlDataReader IsNot Nothing Then SqlDataReader.Close()
        If SqlTransObj Is Nothing Then CmdObj.Connection.Close()
        If SqlTransObj Is Nothing Then CmdObj.Dispose()
        LastExecutionResult = Result
        Return Result

    End Function

End Class
''' <summary>
''' Owns one connection, one command and one transaction; RunScript and SelectScript run on SqlCmd,
''' and the caller ends the work with Commit or Rollback.
''' </summary>
Public Class SqlTrans

    Public SqlCon As SqlConnection
    Public SqlCmd As SqlCommand
    Public SqlTrn As SqlTransaction
    Public TransactionName As String

    ''' <summary>
    ''' Public Sub New
    ''' </summary>
    Public Sub New(ConnectionString As String, TransactionName As String)
        ' The connection opens and the transaction starts in the constructor, so a bad connection
        ' string throws here.
        SqlCon = New SqlConnection(ConnectionString)
        SqlCmd = New SqlCommand
        Me.TransactionName = TransactionName

        SqlCon.Open()
        ' The name is the given prefix, an underscore and a twelve-digit local timestamp.
        SqlTrn = SqlCon.BeginTransaction(Me.TransactionName & "_" & Now.ToString("yyMMddHHmmss"))

        SqlCmd.Connection = SqlCon
        SqlCmd.Transaction = SqlTrn
    End Sub

    Sub BeginTransaction()
        Try
            ' Only a closed connection, as left by Commit or Rollback, gets a new transaction; on
            ' an open one this does nothing.
            If SqlCon.State = ConnectionState.Closed Then
                SqlCon.Open()
                SqlTrn = SqlCon.BeginTransaction(Me.TransactionName & "_" & Now.ToString("yyMMddHHmmss"))

                SqlCmd.Connection = SqlCon
                SqlCmd.Transaction = SqlTrn
            End If

        Catch wx As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Public Sub Commit
    ''' </summary>
    Public Sub Commit()
        ' The connection closes whether or not the commit succeeds; a commit failure is rethrown
        ' afterwards.
        Try
            SqlTrn.Commit()
            SqlCon.Close()
        Catch wx As Exception
            SqlCon.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Public Sub Rollback
    ''' </summary>
    Public Sub Rollback()
        ' Exceptions from rolling back or closing are discarded, so Rollback never throws.
        Try
            SqlTrn.Rollback()
            SqlCon.Close()
        Catch wx As Exception

        End Try
    End Sub

End Class

''' <summary>
''' One old-to-new column name pair read by CommonGrid.ReplaceColumnName.
''' </summary>
Public Class SubsColName

    Public OldColName As String = ""
    Public NewColName As String = ""

    Public Sub New(pOldColName As String, pNewColName As String)
        OldColName = pOldColName
        NewColName = pNewColName
    End Sub

End Class
