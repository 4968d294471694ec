' Part of the SQL Server stand-in (see Program.vb): one client connection and its MariaDB connection.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector

Public Class Session
    ''' <summary>A result column: its name, the TDS type it is sent as, and a decimal's scale.</summary>
    Private Class Column
        Public Name As String
        Public Kind As String
        Public Scale As Integer
        Public Sub New(ByVal name As String, ByVal kind As String, Optional ByVal scale As Integer = 0)
            Me.Name = name
            Me.Kind = kind
            Me.Scale = scale
        End Sub
    End Class

    Private Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private db As MySqlConnection
    Private out As TdsWriter
    Private ReadOnly savepoints As New List(Of String)
    Private transactionId As Long

    Public Sub New(ByVal client As TcpClient)
        Me.client = client
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim message As Byte() = ReadMessage(type)
                If message Is Nothing Then Exit Do
                out = New TdsWriter
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(message)
                    Case &H1 : Batch(message)
                    Case &H3 : Rpc(message)
                    Case &HE : Transaction(message)
                    ' An attention gets its DONE with the attention bit at once; requests here run
                    ' one at a time on this thread, so nothing is cancelled, whereas SQL Server
                    ' stops the request it is running.
                    Case &H6 : out.Done(&HFD, &H20, 0)
                    Case Else
                        ' Other message types, such as the bulk load that SQL Server takes, end
                        ' here with error 50000.
                        out.Error(50000, "The stand-in does not take messages of type " & type)
                        out.Done(&HFD, DoneError, 0)
                End Select
                Send(out.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

#Region "Packets"
    Private Function ReadFull(ByVal buffer As Byte(), ByVal count As Integer) As Boolean
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>One whole message, which may span packets; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(header, 8) Then Return Nothing
            type = header(0)
            Dim part(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(part, part.Length) Then Return Nothing
            body.Write(part, 0, part.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Sub Send(ByVal data As Byte())
        Dim pos As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(4088, data.Length - pos)
            Dim last As Boolean = pos + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = (n + 8) >> 8
            packet(3) = (n + 8) And &HFF
            packet(6) = id And &HFF
            Array.Copy(data, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
    End Sub
#End Region

#Region "Login"
    Private Sub PreLogin()
        ' Options VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID and MARS, offsets big-endian.
        Dim lengths As Integer() = {6, 1, 1, 4, 1}
        Dim offset As Integer = lengths.Length * 5 + 1
        For i As Integer = 0 To lengths.Length - 1
            out.B(i)
            out.B(offset >> 8)
            out.B(offset And &HFF)
            out.B(0)
            out.B(lengths(i))
            offset += lengths(i)
        Next
        out.B(&HFF)
        ' With encryption answered as not supported, a client that requires encryption cannot
        ' connect, whereas SQL Server can offer TLS.
        out.Bytes(New Byte() {15, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
    End Sub

    Private Shared Function LoginText(ByVal message As Byte(), ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, at), BitConverter.ToUInt16(message, at + 2) * 2)
    End Function

    Private Sub Login(ByVal message As Byte())
        Dim secret(BitConverter.ToUInt16(message, 46) * 2 - 1) As Byte
        Dim start As Integer = BitConverter.ToUInt16(message, 44)
        For i As Integer = 0 To secret.Length - 1
            ' LOGIN7 sends each password byte with its nibbles swapped, then XOR A5.
            Dim b As Integer = message(start + i) Xor &HA5
            secret(i) = ((b << 4) Or (b >> 4)) And &HFF
        Next
        Dim database As String = LoginText(message, 68)
        ' Nothing is checked here: the LOGIN7 user, password and database go to MariaDB, and
        ' MariaDB's refusal is sent as SQL Server's login-failure number 18456 with MariaDB's
        ' message.
        Dim settings As New MySqlConnectionStringBuilder
        settings.Server = Setting("MariaDbServer", "127.0.0.1")
        settings.Port = CUInt(Setting("MariaDbPort", "3306"))
        settings.UserID = LoginText(message, 40)
        settings.Password = Encoding.Unicode.GetString(secret)
        settings.Database = database
        settings.AllowUserVariables = True
        Try
            db = New MySqlConnection(settings.ConnectionString)
            db.Open()
        Catch ex As MySqlException
            out.Error(18456, ex.Message)
            out.Done(&HFD, DoneError, 0)
            Return
        End Try
        Dim ack As New TdsWriter
        ack.B(1)
        ack.Bytes(New Byte() {&H74, 0, 0, 4})
        ack.BText("SQL Server stand-in")
        ack.Bytes(New Byte() {15, 0, 7, &HD0})
        out.Token(&HAD, ack)
        EnvChange(1, Text(database), Text(""))
        ' The packet size is fixed at 4096, the size Send writes, whatever the client asked for,
        ' whereas SQL Server answers with the size the client requested.
        EnvChange(4, Text("4096"), Text("4096"))
        EnvChange(7, Collation, New Byte() {})
        out.Done(&HFD, 0, 0)
    End Sub

    Private Shared Function Text(ByVal value As String) As Byte()
        Return Encoding.Unicode.GetBytes(value)
    End Function

    ''' <summary>ENVCHANGE; the new and old values go as B_VARCHAR (text: a count of characters) or B_VARBYTE.</summary>
    Private Sub EnvChange(ByVal type As Integer, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Dim isText As Boolean = type = 1 OrElse type = 4
        Dim body As New TdsWriter
        body.B(type)
        body.B(If(isText, newValue.Length \ 2, newValue.Length))
        body.Bytes(newValue)
        body.B(If(isText, oldValue.Length \ 2, oldValue.Length))
        body.Bytes(oldValue)
        out.Token(&HE3, body)
    End Sub
#End Region

#Region "Batches, procedures and transactions"
    ''' <summary>SQL Server's [name] quoting turned into MariaDB's.</summary>
    Private Shared Function ForMariaDb(ByVal sql As String) As String
        Return Regex.Replace(sql, "\[([^\]]*)\]", "`$1`")
    End Function

    Private Sub Batch(ByVal message As Byte())
        Dim skip As Integer = BitConverter.ToInt32(message, 0)
        Dim sql As String = Encoding.Unicode.GetString(message, skip, message.Length - skip)
        Try
            ' SqlCommandBuilder asks for the base table and key of a SELECT between FMTONLY ON and OFF.
            Dim fmt As Match = Regex.Match(sql, "SET FMTONLY ON;(.*?)SET FMTONLY OFF", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If fmt.Success Then
                SchemaOf(fmt.Groups(1).Value)
            Else
                ' Apart from [ ] quoting, the batch reaches MariaDB as it is, so T-SQL outside
                ' MariaDB's dialect fails here though SQL Server would run it.
                Execute(New MySqlCommand(ForMariaDb(sql), db), False)
            End If
        Catch ex As Exception
            Fail(ex, &HFD)
        End Try
    End Sub

    ''' <summary>Runs cmd and writes each result set; an RPC's answer ends with RETURNSTATUS and DONEPROC.</summary>
    Private Sub Execute(ByVal cmd As MySqlCommand, ByVal isRpc As Boolean)
        Dim inner As Integer = If(isRpc, &HFF, &HFD)
        Using cmd
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then
                        Dim columns As List(Of Column) = ColumnsOf(reader)
                        Metadata(columns)
                        Dim rows As Long = 0
                        Dim values(reader.FieldCount - 1) As Object
                        While reader.Read()
                            reader.GetValues(values)
                            Row(columns, values)
                            rows += 1
                        End While
                        out.Done(inner, DoneMore Or DoneCount, rows)
                    End If
                Loop While reader.NextResult()
                Dim affected As Integer = reader.RecordsAffected
                If isRpc Then
                    If affected >= 0 Then out.Done(&HFF, DoneMore Or DoneCount, affected, 0)
                    out.B(&H79)
                    ' The return status is always 0; SQL Server sends the value that the procedure
                    ' returns.
                    out.I4(0)
                    out.Done(&HFE, 0, 0)
                Else
                    out.Done(&HFD, If(affected >= 0, DoneCount, 0), Math.Max(affected, 0), 0)
                End If
            End Using
        End Using
    End Sub

    Private Sub SchemaOf(ByVal sql As String)
        Using cmd As New MySqlCommand(ForMariaDb(sql), db)
            Using reader As MySqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                Metadata(ColumnsOf(reader))
                Dim schema = reader.GetColumnSchema()
                Dim tables As New List(Of String)
                For Each col In schema
                    If Not tables.Contains(col.BaseTableName) Then tables.Add(col.BaseTableName)
                Next
                Dim names As New TdsWriter
                For Each table As String In tables
                    names.B(1)
                    names.UsText(table)
                Next
                out.Token(&HA4, names)
                Dim info As New TdsWriter
                For i As Integer = 0 To schema.Count - 1
                    info.B(i + 1)
                    info.B(tables.IndexOf(schema(i).BaseTableName) + 1)
                    info.B(If(schema(i).IsKey.GetValueOrDefault(), &H8, 0))
                Next
                out.Token(&HA5, info)
            End Using
        End Using
        out.Done(&HFD, 0, 0)
    End Sub

    Private Sub Rpc(ByVal message As Byte())
        Dim p As Integer = BitConverter.ToInt32(message, 0)
        Dim name As String
        Dim length As Integer = BitConverter.ToUInt16(message, p)
        p += 2
        If length = &HFFFF Then
            ' Of the numbered system procedures only 10 gets a name; any other number becomes a
            ' '#' name that is called as a MariaDB procedure, whereas SQL Server runs that system
            ' procedure.
            name = If(BitConverter.ToUInt16(message, p) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(message, p))
            p += 2
        Else
            name = Encoding.Unicode.GetString(message, p, length * 2)
            p += length * 2
        End If
        p += 2
        Dim names As New List(Of String), values As New List(Of Object)
        While p < message.Length
            Dim n As Integer = message(p)
            names.Add(Encoding.Unicode.GetString(message, p + 1, n * 2).TrimStart("@"c))
            p += 2 + n * 2
            values.Add(ReadValue(message, p))
        End While
        name = Bare(name)
        Try
            If name.Equals("sp_procedure_params_100_managed", StringComparison.OrdinalIgnoreCase) Then
                ProcedureParameters(CStr(values(0)))
            ElseIf name = "sp_executesql" Then
                Dim cmd As New MySqlCommand(ForMariaDb(CStr(values(0))), db)
                For i As Integer = 2 To values.Count - 1
                    cmd.Parameters.AddWithValue("@" & names(i), values(i))
                Next
                Execute(cmd, True)
            Else
                CallProcedure(name, names, values)
            End If
        Catch ex As Exception
            Fail(ex, &HFE)
        End Try
    End Sub

    ''' <summary>A procedure's name without its database, schema and [ ] quoting.</summary>
    Private Shared Function Bare(ByVal name As String) As String
        name = name.Replace("[", "").Replace("]", "")
        Return name.Substring(name.LastIndexOf("."c) + 1)
    End Function

    ''' <summary>The procedure's declared parameters: name, mode, type, length, precision and scale.</summary>
    Private Function Declared(ByVal procedure As String) As List(Of Object())
        Dim found As New List(Of Object())
        Using cmd As New MySqlCommand("SELECT PARAMETER_NAME, PARAMETER_MODE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION", db)
            cmd.Parameters.AddWithValue("@name", procedure)
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dim values(5) As Object
                    reader.GetValues(values)
                    found.Add(values)
                End While
            End Using
        End Using
        Return found
    End Function

    Private Function ProcedureExists(ByVal procedure As String) As Boolean
        Using cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE'", db)
            cmd.Parameters.AddWithValue("@name", procedure)
            Return CLng(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>DeriveParameters' question, answered from information_schema.PARAMETERS.</summary>
    Private Sub ProcedureParameters(ByVal procedure As String)
        procedure = Bare(procedure)
        Dim columns As New List(Of Column) From {
            New Column("PARAMETER_NAME", "S"), New Column("PARAMETER_TYPE", "I2"), New Column("MANAGED_DATA_TYPE", "I2"),
            New Column("CHARACTER_MAXIMUM_LENGTH", "I4"), New Column("NUMERIC_PRECISION", "I2"), New Column("NUMERIC_SCALE", "I2")}
        Metadata(columns)
        Dim rows As Integer = 0
        If ProcedureExists(procedure) Then
            Row(columns, New Object() {"@RETURN_VALUE", 4, 8, DBNull.Value, 10, 0})
            rows = 1
            For Each parameter As Object() In Declared(procedure)
                Dim mode As Integer = If(CStr(parameter(1)) = "OUT", 3, If(CStr(parameter(1)) = "INOUT", 2, 1))
                Dim type As Integer = 12, size As Object = DBNull.Value, precision As Object = DBNull.Value, scale As Object = DBNull.Value
                Select Case CStr(parameter(2)).ToLowerInvariant()
                    Case "int", "smallint", "tinyint", "mediumint" : type = 8
                    Case "bigint" : type = 0
                    Case "decimal" : type = 5 : precision = parameter(4) : scale = parameter(5)
                    Case "double", "float" : type = 6
                    Case "date", "datetime", "timestamp" : type = 4
                    Case "bit" : type = 2
                    Case Else : size = If(IsDBNull(parameter(3)), 4000, Math.Min(CLng(parameter(3)), 4000))
                End Select
                Row(columns, New Object() {"@" & CStr(parameter(0)), mode, type, size, precision, scale})
                rows += 1
            Next
        End If
        out.Done(&HFF, DoneMore Or DoneCount, rows)
        out.B(&H79)
        out.I4(0)
        out.Done(&HFE, 0, 0)
    End Sub

    ''' <summary>Binds the values to the declared parameters by name ('@' dropped, case ignored), else by position.</summary>
    Private Sub CallProcedure(ByVal procedure As String, ByVal names As List(Of String), ByVal values As List(Of Object))
        Dim formal As List(Of Object()) = Declared(procedure)
        Dim cmd As New MySqlCommand
        cmd.Connection = db
        Dim args(formal.Count - 1) As Object
        For i As Integer = 0 To args.Length - 1
            args(i) = DBNull.Value
        Next
        For i As Integer = 0 To values.Count - 1
            Dim at As Integer = i
            If names(i) <> "" Then at = formal.FindIndex(Function(d) String.Equals(CStr(d(0)), names(i), StringComparison.OrdinalIgnoreCase))
            If at < 0 OrElse at >= args.Length Then Throw New InvalidOperationException("Procedure " & procedure & " has no parameter " & If(names(i) = "", CStr(i + 1), "@" & names(i)))
            args(at) = values(i)
        Next
        Dim placeholders As New List(Of String)
        For i As Integer = 0 To args.Length - 1
            placeholders.Add("@a" & i)
            cmd.Parameters.AddWithValue("@a" & i, args(i))
        Next
        cmd.CommandText = "CALL `" & procedure & "`(" & String.Join(", ", placeholders) & ")"
        Execute(cmd, True)
    End Sub

    Private Sub Transaction(ByVal message As Byte())
        Dim p As Integer = BitConverter.ToInt32(message, 0)
        Dim request As Integer = BitConverter.ToUInt16(message, p)
        p += 2
        Dim descriptor As Byte() = BitConverter.GetBytes(transactionId)
        Try
            Select Case request
                Case 5
                    ' Level 5, which SQL Server runs as snapshot isolation, becomes REPEATABLE
                    ' READ here.
                    Dim levels As String() = {"", "READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SERIALIZABLE", "REPEATABLE READ"}
                    If message(p) > 0 AndAlso message(p) < levels.Length Then Run("SET TRANSACTION ISOLATION LEVEL " & levels(message(p)))
                    Run("START TRANSACTION")
                    savepoints.Clear()
                    transactionId += 1
                    EnvChange(8, BitConverter.GetBytes(transactionId), New Byte() {})
                Case 7
                    Run("COMMIT")
                    EnvChange(9, New Byte() {}, descriptor)
                Case 8
                    Dim name As String = Encoding.Unicode.GetString(message, p + 1, message(p))
                    If savepoints.Contains(name) Then
                        ' A rollback to a savepoint leaves the transaction open, so no ENVCHANGE.
                        Run("ROLLBACK TO SAVEPOINT `" & name & "`")
                    Else
                        Run("ROLLBACK")
                        EnvChange(10, New Byte() {}, descriptor)
                    End If
                Case 9
                    Dim name As String = Encoding.Unicode.GetString(message, p + 1, message(p))
                    Run("SAVEPOINT `" & name & "`")
                    savepoints.Add(name)
            End Select
            out.Done(&HFD, 0, 0)
        Catch ex As Exception
            Fail(ex, &HFD)
        End Try
    End Sub

    ''' <summary>ERROR with MariaDB's number (50000 for the stand-in's own), then the DONE of its kind.</summary>
    Private Sub Fail(ByVal ex As Exception, ByVal doneType As Integer)
        ' SqlException.Number on the client therefore shows MariaDB's numbers, not the ones SQL
        ' Server raises for the same failure.
        out.Error(If(TypeOf ex Is MySqlException, CType(ex, MySqlException).Number, 50000), ex.Message)
        out.Done(doneType, DoneError, 0)
    End Sub

    Private Sub Run(ByVal sql As String)
        Using cmd As New MySqlCommand(sql, db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Values"
    ''' <summary>One RPC parameter: TYPE_INFO and value, of the types that SqlClient sends.</summary>
    Private Shared Function ReadValue(ByVal m As Byte(), ByRef p As Integer) As Object
        Dim type As Integer = m(p)
        p += 1
        Select Case type
            ' Types not listed, such as date, time and datetime2, which SQL Server takes, fall
            ' through to the throw at the end.
            Case &H26, &H68, &H6D, &H6F, &H24
                Dim size As Integer = m(p + 1)
                Dim at As Integer = p + 2
                p += 2 + size
                If size = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Return If(size = 1, CObj(CInt(m(at))), If(size = 2, CObj(BitConverter.ToInt16(m, at)), If(size = 4, CObj(BitConverter.ToInt32(m, at)), BitConverter.ToInt64(m, at))))
                    Case &H68 : Return m(at) <> 0
                    Case &H6D : Return If(size = 4, CDbl(BitConverter.ToSingle(m, at)), BitConverter.ToDouble(m, at))
                    Case &H6F
                        If size = 4 Then Return Epoch.AddDays(BitConverter.ToUInt16(m, at)).AddMinutes(BitConverter.ToUInt16(m, at + 2))
                        Return Epoch.AddDays(BitConverter.ToInt32(m, at)).AddMilliseconds(BitConverter.ToUInt32(m, at + 4) * 10.0 / 3.0)
                    Case Else : Return New Guid(CType(New ArraySegment(Of Byte)(m, at, 16).ToArray(), Byte()))
                End Select
            Case &H6C, &H6A
                Dim scale As Byte = m(p + 2)
                Dim size As Integer = m(p + 3)
                Dim at As Integer = p + 4
                p += 4 + size
                If size = 0 Then Return DBNull.Value
                Dim whole(15) As Byte
                Array.Copy(m, at + 1, whole, 0, size - 1)
                Return New Decimal(BitConverter.ToInt32(whole, 0), BitConverter.ToInt32(whole, 4), BitConverter.ToInt32(whole, 8), m(at) = 0, scale)
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim max As Integer = BitConverter.ToUInt16(m, p)
                p += 2
                If type <> &HA5 AndAlso type <> &HAD Then p += 5
                Dim content As New MemoryStream
                If max = &HFFFF Then
                    ' PLP: an 8-byte total, then chunks with 4-byte lengths up to a zero chunk.
                    Dim total As Long = BitConverter.ToInt64(m, p)
                    p += 8
                    If total = -1 Then Return DBNull.Value
                    Do
                        Dim chunk As Integer = BitConverter.ToInt32(m, p)
                        p += 4
                        If chunk = 0 Then Exit Do
                        content.Write(m, p, chunk)
                        p += chunk
                    Loop
                Else
                    Dim size As Integer = BitConverter.ToUInt16(m, p)
                    p += 2
                    If size = &HFFFF Then Return DBNull.Value
                    content.Write(m, p, size)
                    p += size
                End If
                If type = &HA5 OrElse type = &HAD Then Return content.ToArray()
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(content.ToArray())
                ' Non-Unicode text is read with this process's default encoding, whereas SQL
                ' Server reads it by the collation sent with it.
                Return Encoding.Default.GetString(content.ToArray())
        End Select
        Throw New InvalidOperationException("The stand-in does not take parameters of TDS type " & type)
    End Function

    Private Shared Function ColumnsOf(ByVal reader As MySqlDataReader) As List(Of Column)
        Dim columns As New List(Of Column)
        Dim schema = reader.GetColumnSchema()
        For i As Integer = 0 To reader.FieldCount - 1
            Dim kind As String = "S"
            Select Case Type.GetTypeCode(reader.GetFieldType(i))
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32 : kind = "I4"
                Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64 : kind = "I8"
                Case TypeCode.Decimal : kind = "N"
                Case TypeCode.Single, TypeCode.Double : kind = "F"
                Case TypeCode.DateTime : kind = "D"
                Case TypeCode.Boolean : kind = "B"
            End Select
            columns.Add(New Column(reader.GetName(i), kind, schema(i).NumericScale.GetValueOrDefault()))
        Next
        Return columns
    End Function

    Private Sub Metadata(ByVal columns As List(Of Column))
        out.B(&H81)
        out.U2(columns.Count)
        For Each col As Column In columns
            out.I4(0)
            out.U2(&H9)
            Select Case col.Kind
                Case "I2" : out.Bytes(New Byte() {&H26, 2})
                Case "I4" : out.Bytes(New Byte() {&H26, 4})
                Case "I8" : out.Bytes(New Byte() {&H26, 8})
                ' Every decimal column is described with precision 38, whereas SQL Server sends
                ' the column's declared precision.
                Case "N" : out.Bytes(New Byte() {&H6C, 17, 38, CByte(col.Scale)})
                Case "F" : out.Bytes(New Byte() {&H6D, 8})
                Case "D" : out.Bytes(New Byte() {&H6F, 8})
                Case "B" : out.Bytes(New Byte() {&H68, 1})
                Case Else
                    out.B(&HE7)
                    ' All text goes out as nvarchar of at most 8000 bytes, and Row cuts longer
                    ' values to 4000 characters, whereas SQL Server sends long text in full.
                    out.U2(8000)
                    out.Bytes(Collation)
            End Select
            out.BText(col.Name)
        Next
    End Sub

    Private Sub Row(ByVal columns As List(Of Column), ByVal values As Object())
        out.B(&HD1)
        For i As Integer = 0 To columns.Count - 1
            Dim value As Object = values(i)
            Dim kind As String = columns(i).Kind
            If value Is Nothing OrElse IsDBNull(value) Then
                If kind = "S" Then out.U2(&HFFFF) Else out.B(0)
                Continue For
            End If
            Select Case kind
                Case "I2"
                    out.B(2)
                    out.U2(CShort(value))
                Case "I4"
                    out.B(4)
                    out.I4(CInt(value))
                Case "I8"
                    out.B(8)
                    out.I8(CLng(value))
                Case "N"
                    Dim amount As Decimal = CDec(value)
                    Dim whole As Decimal = Decimal.Truncate(Math.Round(Math.Abs(amount), columns(i).Scale) * CDec(10 ^ columns(i).Scale))
                    Dim bits As Integer() = Decimal.GetBits(whole)
                    out.B(17)
                    out.B(If(amount < 0, 0, 1))
                    out.I4(bits(0))
                    out.I4(bits(1))
                    out.I4(bits(2))
                    out.I4(0)
                Case "F"
                    out.B(8)
                    out.I8(BitConverter.DoubleToInt64Bits(CDbl(value)))
                Case "D"
                    Dim moment As DateTime = CDate(value)
                    out.B(8)
                    out.I4((moment.Date - Epoch).Days)
                    out.I4(CInt(Math.Min(Math.Round(moment.TimeOfDay.TotalMilliseconds * 0.3), 25919999)))
                Case "B"
                    out.B(1)
                    out.B(If(CBool(value), 1, 0))
                Case Else
                    Dim content As String = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                    If content.Length > 4000 Then content = content.Substring(0, 4000)
                    out.U2(content.Length * 2)
                    out.Bytes(Text(content))
            End Select
        Next
    End Sub
#End Region
End Class
