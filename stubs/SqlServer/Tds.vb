' Part of the SQL Server stand-in: one client connection, spoken in TDS 7.4 (PRELOGIN, LOGIN7,
' SQL batches and sp_executesql requests), answered with the results SQLite gives.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions

Public Class TdsSession
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream
    Private PacketSize As Integer = 4096
    Private Output As New MemoryStream

    Private Enum ColumnType
        NVarChar
        NVarCharMax
        Int4
        Int8
        Float
        [Decimal]
        DateTime
    End Enum

    Public Sub New(pClient As TcpClient)
        Client = pClient
        Stream = pClient.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim Type As Byte
                Dim Message = ReadMessage(Type)
                If Message Is Nothing Then Exit Do
                Try
                    Select Case Type
                        Case &H12 : PreLogin()
                        Case &H10 : Login(Message)
                        Case &H1 : Respond(Function() Program.Execute(Encoding.Unicode.GetString(Message, CInt(BitConverter.ToUInt32(Message, 0)), Message.Length - CInt(BitConverter.ToUInt32(Message, 0))), New Dictionary(Of String, Object)), False)
                        Case &H3 : Rpc(Message)
                        Case &H6 : WriteDone(&HFD, &H20, 0, 0) : Flush()
                        Case Else : SendError("The SQL Server stand-in does not take requests of type " & Type)
                    End Select
                Catch ex As Exception When TypeOf ex IsNot IOException
                    Output = New MemoryStream
                    SendError(ex.Message)
                End Try
            Loop
        Catch ex As IOException
        Finally
            Client.Close()
        End Try
    End Sub

    ' A message is one or more packets; only status bit 0x01 marks the last.
    Private Function ReadMessage(ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream
        Do
            Dim Header = ReadExactly(8)
            If Header Is Nothing Then Return Nothing
            Type = Header(0)
            Message.Write(ReadExactly((CInt(Header(2)) << 8 Or Header(3)) - 8))
            If (Header(1) And &H1) <> 0 Then Return Message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(Count As Integer) As Byte()
        Dim Buffer(Count - 1) As Byte
        Dim Done = 0
        While Done < Count
            Dim n = Stream.Read(Buffer, Done, Count - Done)
            If n = 0 Then Return Nothing
            Done += n
        End While
        Return Buffer
    End Function

    Private Sub Flush()
        Dim Data = Output.ToArray()
        Output = New MemoryStream
        Dim Offset = 0
        Dim PacketId As Byte = 1
        Do
            Dim Size = Math.Min(PacketSize - 8, Data.Length - Offset)
            Dim Last = Offset + Size >= Data.Length
            Stream.Write({&H4, CByte(If(Last, 1, 0)), CByte((Size + 8) >> 8), CByte((Size + 8) And &HFF), 0, 1, PacketId, 0})
            Stream.Write(Data, Offset, Size)
            Offset += Size
            PacketId = CByte((PacketId + 1) Mod 256)
            If Last Then Exit Do
        Loop
    End Sub

    Private Sub Put(ParamArray Bytes As Byte())
        Output.Write(Bytes)
    End Sub

    Private Sub PutUShort(Value As Integer)
        Put(BitConverter.GetBytes(CUShort(Value)))
    End Sub

    Private Sub PutBVarChar(Text As String)
        Put(CByte(Text.Length))
        Put(Encoding.Unicode.GetBytes(Text))
    End Sub

    Private Sub PutToken(Token As Byte, Body As Byte())
        Put(Token)
        PutUShort(Body.Length)
        Put(Body)
    End Sub

    Private Sub PutEnvChange(Type As Byte, NewValue As String, OldValue As String)
        Dim Body As New List(Of Byte) From {Type, CByte(NewValue.Length)}
        Body.AddRange(Encoding.Unicode.GetBytes(NewValue))
        Body.Add(CByte(OldValue.Length))
        Body.AddRange(Encoding.Unicode.GetBytes(OldValue))
        PutToken(&HE3, Body.ToArray())
    End Sub

    Private Sub WriteDone(Token As Byte, Status As Integer, Command As Integer, Count As Long)
        Put(Token)
        PutUShort(Status)
        PutUShort(Command)
        Put(BitConverter.GetBytes(Count))
    End Sub

    ' Encryption is answered NOT_SUP (2): to this client OFF or ON would mean an encrypted login.
    Private Sub PreLogin()
        Put(0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF)
        Put(15, 0, 7, &HD0, 0, 0, 2)
        Flush()
    End Sub

    Private Sub Login(Message As Byte())
        Dim Requested = BitConverter.ToInt32(Message, 8)
        ' Any login is accepted: the user name and password in the LOGIN7 record are never read,
        ' unlike SQL Server, which checks them.
        Dim Database = Encoding.Unicode.GetString(Message, BitConverter.ToUInt16(Message, 68), BitConverter.ToUInt16(Message, 70) * 2)
        PutEnvChange(1, Database, "")
        PutToken(&HE3, {7, 5, Collation(0), Collation(1), Collation(2), Collation(3), Collation(4), 0})
        If Requested > 0 Then PacketSize = Requested
        PutEnvChange(4, PacketSize.ToString(CultureInfo.InvariantCulture), "4096")
        Dim Ack As New MemoryStream
        Ack.Write({1, &H74, 0, 0, 4})
        Ack.WriteByte(9)
        Ack.Write(Encoding.Unicode.GetBytes("Stand-in "))
        Ack.Write({15, 0, 7, &HD0})
        PutToken(&HAD, Ack.ToArray())
        WriteDone(&HFD, 0, 0, 0)
        Flush()
    End Sub

    Private Sub Rpc(Message As Byte())
        Dim Pos = CInt(BitConverter.ToUInt32(Message, 0))
        Dim NameLength = BitConverter.ToUInt16(Message, Pos)
        Pos += 2
        Dim ProcName As String
        If NameLength = &HFFFF Then
            ProcName = If(BitConverter.ToUInt16(Message, Pos) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(Message, Pos))
            Pos += 2
        Else
            ProcName = Encoding.Unicode.GetString(Message, Pos, NameLength * 2)
            Pos += NameLength * 2
        End If
        Pos += 2
        Dim Names As New List(Of String)
        Dim Values As New List(Of Object)
        While Pos < Message.Length
            Dim ParamName = Encoding.Unicode.GetString(Message, Pos + 1, Message(Pos) * 2)
            ' The parameter status byte is skipped, so output parameters get no value back, unlike
            ' SQL Server, which returns them after the call.
            Pos += 1 + Message(Pos) * 2 + 1
            Names.Add(ParamName)
            Values.Add(ReadValue(Message, Pos))
        End While
        If Not ProcName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            SendError("The SQL Server stand-in runs no procedure but sp_executesql, not " & ProcName)
            Return
        End If
        Dim Bound As New Dictionary(Of String, Object)
        For i = 2 To Names.Count - 1
            Bound(Names(i)) = Values(i)
        Next
        Respond(Function() Program.Execute(CStr(Values(0)), Bound), True)
    End Sub

    Private Function ReadValue(m As Byte(), ByRef Pos As Integer) As Object
        Dim Type = m(Pos)
        Pos += 1
        ' Only these parameter types are decoded. Other types SQL Server takes, such as varbinary,
        ' uniqueidentifier and datetime2, raise an error here.
        Select Case Type
            Case &HE7, &HA7, &HEF, &HAF
                Dim MaxLength = BitConverter.ToUInt16(m, Pos)
                Pos += 2 + 5
                Dim Data As Byte()
                If MaxLength = &HFFFF Then
                    Dim Total = BitConverter.ToUInt64(m, Pos)
                    Pos += 8
                    If Total = ULong.MaxValue Then Return Nothing
                    Dim Chunks As New MemoryStream
                    Do
                        Dim ChunkLength = CInt(BitConverter.ToUInt32(m, Pos))
                        Pos += 4
                        If ChunkLength = 0 Then Exit Do
                        Chunks.Write(m, Pos, ChunkLength)
                        Pos += ChunkLength
                    Loop
                    Data = Chunks.ToArray()
                Else
                    Dim Length = BitConverter.ToUInt16(m, Pos)
                    Pos += 2
                    If Length = &HFFFF Then Return Nothing
                    Data = m.Skip(Pos).Take(Length).ToArray()
                    Pos += Length
                End If
                ' The collation bytes after the maximum length are skipped, so varchar data is
                ' always read as Latin-1, where SQL Server would use the collation's code page.
                Return If(Type = &HE7 OrElse Type = &HEF, Encoding.Unicode.GetString(Data), Encoding.Latin1.GetString(Data))
            Case &H6A, &H6C
                Dim Scale = m(Pos + 2)
                Pos += 3
                Dim Length = m(Pos)
                Pos += 1
                If Length = 0 Then Return Nothing
                Dim Magnitude As New BigInteger(m.Skip(Pos + 1).Take(Length - 1).Concat({CByte(0)}).ToArray())
                Dim Value = CType(Magnitude, Decimal) / CDec(Math.Pow(10, Scale))
                If m(Pos) = 0 Then Value = -Value
                Pos += Length
                Return Value
            Case &H26, &H6F, &H6D, &H68
                Dim Length = m(Pos + 1)
                Pos += 2
                If Length = 0 Then Return Nothing
                Dim Start = Pos
                Pos += Length
                Select Case Type
                    Case &H6F
                        If Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(m, Start)).AddMinutes(BitConverter.ToUInt16(m, Start + 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(m, Start)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(m, Start + 4) * 10 / 3.0))
                    Case &H6D : Return If(Length = 4, CDbl(BitConverter.ToSingle(m, Start)), BitConverter.ToDouble(m, Start))
                    Case &H68 : Return CLng(m(Start))
                    Case Else
                        Select Case Length
                            Case 1 : Return CLng(m(Start))
                            Case 2 : Return CLng(BitConverter.ToInt16(m, Start))
                            Case 4 : Return CLng(BitConverter.ToInt32(m, Start))
                            Case Else : Return BitConverter.ToInt64(m, Start)
                        End Select
                End Select
            Case Else
                Throw New InvalidDataException("The SQL Server stand-in takes no parameter of type 0x" & Type.ToString("X2"))
        End Select
    End Function

    ''' <summary>Runs the statements and answers with each one's rows or row count.</summary>
    Private Sub Respond(Run As Func(Of List(Of StatementResult)), InProcedure As Boolean)
        Dim Results As List(Of StatementResult)
        Try
            Results = Run()
        Catch ex As Exception
            SendError(ex.Message, InProcedure)
            Return
        End Try
        For Each Result In Results
            Dim Status = If(InProcedure OrElse Result IsNot Results.Last(), &H1, 0)
            If Result.Columns IsNot Nothing Then
                WriteRows(Result)
                WriteDone(If(InProcedure, &HFF, &HFD), Status Or &H10, &HC1, Result.Rows.Count)
            ElseIf {"INSERT", "UPDATE", "DELETE"}.Contains(Result.Command) Then
                WriteDone(If(InProcedure, &HFF, &HFD), Status Or &H10, Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, Result.Command) + &HC3, Result.RecordsAffected)
            Else
                WriteDone(If(InProcedure, &HFF, &HFD), Status, 0, 0)
            End If
        Next
        If Results.Count = 0 AndAlso Not InProcedure Then WriteDone(&HFD, 0, 0, 0)
        If InProcedure Then
            Put(&H79, 0, 0, 0, 0)
            WriteDone(&HFE, 0, 0, 0)
        End If
        Flush()
    End Sub

    Private Sub SendError(Text As String, Optional InProcedure As Boolean = False)
        Dim Body As New MemoryStream
        ' Every error goes out with number 50000, state 1 and class 16, whereas SQL Server sends
        ' each error's own number, state and severity.
        Body.Write(BitConverter.GetBytes(50000))
        Body.Write({1, 16})
        Body.Write(BitConverter.GetBytes(CUShort(Text.Length)))
        Body.Write(Encoding.Unicode.GetBytes(Text))
        Body.Write({0, 0})
        Body.Write(BitConverter.GetBytes(1))
        PutToken(&HAA, Body.ToArray())
        WriteDone(If(InProcedure, &HFE, &HFD), &H2, 0, 0)
        Flush()
    End Sub

    Private Shared Function TypeOfColumn(Declared As String, Values As IEnumerable(Of Object)) As ColumnType
        ' Column types are guessed from SQLite's declared type and from the values themselves,
        ' unlike SQL Server, which reports each column's declared type. A column with no non-null
        ' values and no recognised declaration is sent as nvarchar.
        If Regex.IsMatch(Declared, "date|time") Then Return ColumnType.DateTime
        If Regex.IsMatch(Declared, "^(decimal|numeric|money)") Then Return ColumnType.Decimal
        If Declared = "int" Then Return ColumnType.Int4
        Dim Present = Values.Where(Function(v) Not IsDBNull(v)).ToList()
        If Present.Count > 0 AndAlso Present.All(Function(v) TypeOf v Is Long) Then Return ColumnType.Int8
        If Present.Count > 0 AndAlso Present.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then Return ColumnType.Float
        If Present.Count > 0 AndAlso Present.All(Function(v) TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")) Then Return ColumnType.DateTime
        Return If(Present.Any(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture).Length > 4000), ColumnType.NVarCharMax, ColumnType.NVarChar)
    End Function

    Private Sub WriteRows(Result As StatementResult)
        Dim Types As New List(Of ColumnType)
        Dim Scales As New List(Of Integer)
        Put(&H81)
        PutUShort(Result.Columns.Count)
        For c = 0 To Result.Columns.Count - 1
            Dim Index = c
            Dim Declared = Result.DeclaredTypes(c)
            Dim Type = TypeOfColumn(Declared, Result.Rows.Select(Function(r) r(Index)))
            Dim ScaleMatch = Regex.Match(Declared, ",\s*(\d+)\s*\)")
            Types.Add(Type)
            Scales.Add(If(ScaleMatch.Success, CInt(ScaleMatch.Groups(1).Value), 4))
            Put(0, 0, 0, 0, 1, 0)
            Select Case Type
                Case ColumnType.NVarChar : Put(&HE7, &H40, &H1F) : Put(Collation)
                Case ColumnType.NVarCharMax : Put(&HE7, &HFF, &HFF) : Put(Collation)
                Case ColumnType.Int4 : Put(&H26, 4)
                Case ColumnType.Int8 : Put(&H26, 8)
                Case ColumnType.Float : Put(&H6D, 8)
                ' Every decimal column is described with precision 38 and a scale taken from its
                ' declared type, or 4 when none is declared, while SQL Server reports the column's
                ' own precision and scale.
                Case ColumnType.Decimal : Put(&H6A, 17, 38, CByte(Scales(c)))
                Case ColumnType.DateTime : Put(&H6F, 8)
            End Select
            PutBVarChar(Result.Columns(c))
        Next
        For Each Row In Result.Rows
            Put(&HD1)
            For c = 0 To Row.Length - 1
                Dim Value = Row(c)
                If IsDBNull(Value) Then
                    If Types(c) = ColumnType.NVarChar Then PutUShort(&HFFFF) Else If Types(c) = ColumnType.NVarCharMax Then Put(BitConverter.GetBytes(ULong.MaxValue)) Else Put(0)
                    Continue For
                End If
                Select Case Types(c)
                    Case ColumnType.NVarChar
                        Dim Data = Encoding.Unicode.GetBytes(Convert.ToString(Value, CultureInfo.InvariantCulture))
                        PutUShort(Data.Length)
                        Put(Data)
                    Case ColumnType.NVarCharMax
                        Dim Data = Encoding.Unicode.GetBytes(Convert.ToString(Value, CultureInfo.InvariantCulture))
                        Put(BitConverter.GetBytes(CULng(Data.Length)))
                        Put(BitConverter.GetBytes(Data.Length))
                        Put(Data)
                        Put(0, 0, 0, 0)
                    Case ColumnType.Int4 : Put(4) : Put(BitConverter.GetBytes(Convert.ToInt32(Value)))
                    Case ColumnType.Int8 : Put(8) : Put(BitConverter.GetBytes(Convert.ToInt64(Value)))
                    Case ColumnType.Float : Put(8) : Put(BitConverter.GetBytes(Convert.ToDouble(Value, CultureInfo.InvariantCulture)))
                    Case ColumnType.Decimal
                        Dim Scaled = Decimal.Round(Convert.ToDecimal(Value, CultureInfo.InvariantCulture) * CDec(Math.Pow(10, Scales(c))))
                        Dim Magnitude = BigInteger.Abs(New BigInteger(Scaled)).ToByteArray()
                        Put(17, CByte(If(Scaled < 0, 0, 1)))
                        Put(Magnitude.Concat(New Byte(15) {}).Take(16).ToArray())
                    Case ColumnType.DateTime
                        Dim Moment = Date.Parse(Convert.ToString(Value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                        Put(8)
                        Put(BitConverter.GetBytes(CInt((Moment.Date - New Date(1900, 1, 1)).TotalDays)))
                        Put(BitConverter.GetBytes(CUInt(Math.Min(25919999, Math.Round(Moment.TimeOfDay.TotalMilliseconds * 0.3)))))
                End Select
            Next
        Next
    End Sub
End Class
