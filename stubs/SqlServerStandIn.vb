' Stand-in for SQL Server, to run and test dgvReader here; no part of the program. It listens on
' 127.0.0.1:1433 and speaks just the part of TDS 7.4 that Mono's SqlClient needs: PRELOGIN without
' encryption, LOGIN7 (any SQL login is accepted), SQL batches and sp_executesql calls. SQLite does
' the real work, on a fresh in-memory database made from the schema script named by args(0).
Module SqlServerStandIn
    Private Const PacketSize As Integer = 4096
    Private ReadOnly db As New SqliteConnection("Data Source=:memory:")

    Sub Main(args As String())
        db.Open()
        Using schema As New SqliteCommand(ToSqlite(File.ReadAllText(args(0))), db)
            schema.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            ThreadPool.QueueUserWorkItem(AddressOf Serve, listener.AcceptTcpClient())
        Loop
    End Sub

    ' Answers one connection's messages until the client closes it.
    Private Sub Serve(client As Object)
        Using stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 ' PRELOGIN: version 16.0, ENCRYPTION = 2 (not supported)
                            Send(stream, {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7: ENVCHANGE database, collation and packet size, LOGINACK for TDS 7.4, DONE
                            Send(stream, Join(Token(&HE3, {1}, BVarChar("dgvReader"), BVarChar("master")),
                                              Token(&HE3, {7, 5, 9, 4, &HD0, 0, &H34, 0}),
                                              Token(&HE3, {4}, BVarChar(PacketSize.ToString()), BVarChar(PacketSize.ToString())),
                                              Token(&HAD, {1, &H74, 0, 0, 4}, BVarChar("SQL Server stand-in"), {16, 0, 0, 0}),
                                              Done(0, 0)))
                        Case &H1 ' SQL batch: ALL_HEADERS, whose first 4 bytes give its length, then the text
                            Dim start = BitConverter.ToInt32(message, 0)
                            Send(stream, Execute(Encoding.Unicode.GetString(message, start, message.Length - start), {}))
                        Case &H3 ' RPC: sp_executesql
                            Send(stream, ExecuteSql(message))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Reads the packets of one message and joins their payloads.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(payload)
            message.Write(payload)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ' Sends a tabular result in packets of at most PacketSize bytes, the last one marked end of message.
    Private Sub Send(stream As Stream, payload As Byte())
        Dim offset = 0
        Do
            Dim size = Math.Min(PacketSize - 8, payload.Length - offset)
            offset += size
            stream.Write({4, If(offset = payload.Length, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, 0, 0})
            stream.Write(payload, offset - size, size)
        Loop While offset < payload.Length
    End Sub

    ' sp_executesql: ALL_HEADERS, procedure id and option flags, then the statement, the parameter
    ' declarations and the parameters, each as name, status flags and value.
    Private Function ExecuteSql(message As Byte()) As Byte()
        Dim reader As New BinaryReader(New MemoryStream(message))
        reader.BaseStream.Position = BitConverter.ToInt32(message, 0) + 6
        Dim parameters As New List(Of SqliteParameter)
        Do While reader.BaseStream.Position < message.Length
            Dim name = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
            reader.ReadByte()
            parameters.Add(New SqliteParameter(name, ReadValue(reader)))
        Loop
        Return Execute(parameters(0).Value, parameters.Skip(2))
    End Function

    ' An int value: type INTN, max length 4, then a length (0 for NULL) and the integer. An NVARCHAR
    ' value: type, max length and collation, then a length (0xFFFF for NULL) and UTF-16.
    Private Function ReadValue(reader As BinaryReader) As Object
        If reader.ReadByte() = &H26 Then
            reader.ReadByte()
            Return If(reader.ReadByte() = 0, DBNull.Value, reader.ReadInt32())
        End If
        reader.ReadBytes(7)
        Dim size = reader.ReadUInt16()
        Return If(size = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(reader.ReadBytes(size)))
    End Function

    ' Runs T-SQL on SQLite and answers with its result sets and row count, or with its error.
    Private Function Execute(sql As String, parameters As IEnumerable(Of SqliteParameter)) As Byte()
        Dim answer As New MemoryStream()
        SyncLock db
            Try
                Using command As New SqliteCommand(ToSqlite(sql), db)
                    command.Parameters.AddRange(parameters)
                    Using reader = command.ExecuteReader()
                        Do
                            If reader.FieldCount > 0 Then WriteRows(answer, reader)
                        Loop While reader.NextResult()
                        answer.Write(Done(If(reader.RecordsAffected < 0, 0, &H10), Math.Max(reader.RecordsAffected, 0)))
                    End Using
                End Using
            Catch ex As Exception
                answer.SetLength(0)
                answer.Write(Join(Token(&HAA, BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(ex.Message.Length)),
                                        Encoding.Unicode.GetBytes(ex.Message), BVarChar(""), BVarChar(""), BitConverter.GetBytes(1)),
                                  Done(2, 0)))
            End Try
        End SyncLock
        Return answer.ToArray()
    End Function

    ' COLMETADATA and a ROW per row: a column of integers goes as int, any other as nvarchar(4000).
    Private Sub WriteRows(answer As MemoryStream, reader As SqliteDataReader)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim w As New BinaryWriter(answer)
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        Dim isInt(reader.FieldCount - 1) As Boolean
        For i = 0 To reader.FieldCount - 1
            Dim column = i
            isInt(i) = rows.TrueForAll(Function(row) TypeOf row(column) Is Long OrElse TypeOf row(column) Is DBNull)
            ' user type, flags (nullable), type: INTN(4), or NVARCHAR(8000 bytes) in Latin1_General_CI_AS
            w.Write(0)
            w.Write(CUShort(1))
            w.Write(If(isInt(i), New Byte() {&H26, 4}, New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}))
            w.Write(BVarChar(reader.GetName(i)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                If TypeOf row(i) Is DBNull Then
                    w.Write(If(isInt(i), New Byte() {0}, New Byte() {&HFF, &HFF}))
                ElseIf isInt(i) Then
                    w.Write(CByte(4))
                    w.Write(CInt(row(i)))
                Else
                    Dim text = Encoding.Unicode.GetBytes(Convert.ToString(row(i), CultureInfo.InvariantCulture))
                    w.Write(CUShort(text.Length))
                    w.Write(text)
                End If
            Next
        Next
        w.Write(Done(1, 0))
    End Sub

    ' What SQLite reads otherwise: INSERT without INTO, an IDENTITY key, SET IDENTITY_INSERT, @@IDENTITY.
    Private Function ToSqlite(sql As String) As String
        sql = Regex.Replace(sql, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bINSERT\s+(?!INTO\b)", "INSERT INTO ", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s*PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
        Return Regex.Replace(sql, "\bSET\s+IDENTITY_INSERT\s+\w+\s+(ON|OFF)\s*;", "", RegexOptions.IgnoreCase)
    End Function

    ' DONE: status (1 more results, 2 error, 0x10 count valid), current command, 8-byte row count.
    Private Function Done(status As UShort, count As Long) As Byte()
        Return Join({&HFD}, BitConverter.GetBytes(status), {0, 0}, BitConverter.GetBytes(count))
    End Function

    ' A token whose body follows its 2-byte length.
    Private Function Token(type As Byte, ParamArray body As Byte()()) As Byte()
        Dim all = Join(body)
        Return Join({type}, BitConverter.GetBytes(CUShort(all.Length)), all)
    End Function

    ' B_VARCHAR: a length in characters, then UTF-16.
    Private Function BVarChar(text As String) As Byte()
        Return Join({CByte(text.Length)}, Encoding.Unicode.GetBytes(text))
    End Function

    Private Function Join(ParamArray parts As Byte()()) As Byte()
        Return parts.SelectMany(Function(part) part).ToArray()
    End Function
End Module
