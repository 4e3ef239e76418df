' Stand-in for SQL Server: listens on localhost port 1433 and speaks the part of TDS 7.4 that
' Mono's SqlClient and LINQ to SQL use (PRELOGIN without encryption, LOGIN7, SQL batches and
' sp_executesql calls). Each statement runs on one in-memory SQLite database attached as "dbo",
' loaded at start from the .sql files named on the command line. Rows go back with the SQL Server
' types of their declared columns: INT, DATETIME, DECIMAL(p,s), BIT and VARCHAR(n).
' Dates are stored and compared as text in the one format "yyyy-MM-dd HH:mm:ss".
Module Program

    Const PacketSize As Integer = 4096
    Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' Latin1_General_CI_AS
    ReadOnly Origin As New Date(1900, 1, 1)
    Private Ansi As Encoding
    Private db As SqliteConnection

    Sub Main(ByVal args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Ansi = Encoding.GetEncoding(1252)
        ' Every connection shares this one database, whatever database the login names, and that
        ' name is only echoed back in the reply; SQL Server keeps each database apart.
        db = New SqliteConnection("Data Source=:memory:")
        db.Open()
        Using cmd = db.CreateCommand()
            cmd.CommandText = "ATTACH DATABASE ':memory:' AS dbo"
            cmd.ExecuteNonQuery()
            For Each file In args
                cmd.CommandText = IO.File.ReadAllText(file)
                cmd.ExecuteNonQuery()
            Next
        End Using
        For Each address In {IPAddress.Loopback, IPAddress.IPv6Loopback}
            Dim listener As New TcpListener(address, 1433)
            Try
                listener.Start()
            Catch ex As SocketException
                Continue For
            End Try
            Dim accepting As New Thread(Sub()
                                            Do
                                                Dim client = listener.AcceptTcpClient()
                                                Dim serving As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                                                serving.Start()
                                            Loop
                                        End Sub) With {.IsBackground = True}
            accepting.Start()
        Next
        Console.WriteLine("listening on localhost:1433")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim request = ReadMessage(stream, type)
                    If request Is Nothing Then Exit Do
                    Dim reply As New BinaryWriter(New MemoryStream())
                    Select Case type
                        Case &H12 : PreLogin(reply)
                        Case &H10 : Login(request, reply)
                        Case &H1, &H3
                            Dim reader As New BinaryReader(New MemoryStream(request))
                            reader.ReadBytes(reader.ReadInt32() - 4) ' ALL_HEADERS
                            If type = &H1 Then
                                Execute(Encoding.Unicode.GetString(reader.ReadBytes(request.Length - CInt(reader.BaseStream.Position))), Nothing, reply)
                            Else
                                Rpc(reader, reply)
                            End If
                        Case Else
                            ' Any other message, such as an attention (cancel) request, gets no
                            ' reply in this stub, while SQL Server answers an attention with a
                            ' DONE token that has its attention bit set.
                            Continue Do
                    End Select
                    Send(stream, DirectCast(reply.BaseStream, MemoryStream).ToArray())
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>Gathers the packets of one message; Nothing once the client has gone.</summary>
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFull(stream, header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(stream, data) Then Return Nothing
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Function ReadFull(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim n = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 4) in packets of at most PacketSize bytes.</summary>
    Private Sub Send(ByVal stream As Stream, ByVal body As Byte())
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim size = Math.Min(PacketSize - 8, body.Length - offset)
            Dim last = offset + size = body.Length
            Dim length = size + 8
            Dim header As Byte() = {4, If(last, CByte(1), CByte(0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(body, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
        Loop Until offset >= body.Length
    End Sub

    ''' <summary>Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS.</summary>
    Private Sub PreLogin(ByVal w As BinaryWriter)
        ' ENCRYPTION is always answered with 2, not supported, so the login and all data go
        ' unencrypted; SQL Server can agree on TLS instead.
        Dim options As Byte()() = {New Byte() {11, 0, 8, &H34, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(CByte(i))
            WriteBigEndian(w, offset)
            WriteBigEndian(w, options(i).Length)
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each optionData In options
            w.Write(optionData)
        Next
    End Sub

    ''' <summary>
    ''' Any user name and password are accepted, since neither is read from the LOGIN7 message; SQL
    ''' Server checks them and refuses a failed login.
    ''' </summary>
    Private Sub Login(ByVal request As Byte(), ByVal w As BinaryWriter)
        Dim database = Encoding.Unicode.GetString(request, BitConverter.ToUInt16(request, 68), 2 * BitConverter.ToUInt16(request, 70))
        Dim envDatabase = BVarChar(database)
        w.Write(CByte(&HE3)) : w.Write(CUShort(1 + envDatabase.Length + 1)) : w.Write(CByte(1)) : w.Write(envDatabase) : w.Write(CByte(0))
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(CByte(7)) : w.Write(CByte(5)) : w.Write(Collation) : w.Write(CByte(0))
        Dim program = BVarChar("SQL Server stand-in")
        w.Write(CByte(&HAD)) : w.Write(CUShort(1 + 4 + program.Length + 4))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) : w.Write(program) : w.Write(New Byte() {11, 0, 8, &H34})
        Dim size = BVarChar(PacketSize.ToString())
        ' The packet size change always reports 4096 as new and old size and ignores the size the
        ' client asked for in LOGIN7, unlike SQL Server, which grants the requested size within
        ' its limits.
        w.Write(CByte(&HE3)) : w.Write(CUShort(1 + 2 * size.Length)) : w.Write(CByte(4)) : w.Write(size) : w.Write(size)
        WriteDone(w, 0, 0)
    End Sub

    ''' <summary>sp_executesql: @stmt, @params, then the typed parameters.</summary>
    Private Sub Rpc(ByVal r As BinaryReader, ByVal w As BinaryWriter)
        If r.ReadUInt16() = &HFFFF Then
            r.ReadUInt16() ' procedure id, 10 = sp_executesql
        Else
            r.ReadBytes(2 * r.BaseStream.ReadByte()) ' procedure name: not sent here
        End If
        r.ReadUInt16() ' option flags
        Dim statement As String = Nothing
        Dim parameters As New Dictionary(Of String, Object)
        Dim index = 0
        Try
            While r.BaseStream.Position < r.BaseStream.Length
                Dim name = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
                r.ReadByte() ' status
                Dim value = ReadValue(r)
                If index = 0 Then statement = CStr(value) Else If index > 1 Then parameters(name) = value
                index += 1
            End While
        Catch ex As NotSupportedException
            WriteError(w, ex.Message)
            Return
        End Try
        Execute(statement, parameters, w)
    End Sub

    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &HE7, &HA7 ' NVARCHAR, BIGVARCHAR
                Dim maxLength = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim bytes As Byte()
                If maxLength = &HFFFF Then ' PLP: total length, then chunks up to a zero-length one
                    If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                    Dim plp As New MemoryStream()
                    Dim chunk = r.ReadInt32()
                    While chunk > 0
                        plp.Write(r.ReadBytes(chunk), 0, chunk)
                        chunk = r.ReadInt32()
                    End While
                    bytes = plp.ToArray()
                Else
                    Dim length = r.ReadUInt16()
                    If length = &HFFFF Then Return DBNull.Value
                    bytes = r.ReadBytes(length)
                End If
                Return If(type = &HE7, Encoding.Unicode, Ansi).GetString(bytes)
            Case &H26, &H68, &H6F ' INTN, BITN, DATETIMN
                r.ReadByte() ' max length
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else
                        If type = &H26 Then Return r.ReadInt64()
                        Dim days = r.ReadInt32()
                        Return Origin.AddDays(days).AddTicks(CLng(r.ReadUInt32()) * 10000000 \ 300).ToString(DateFormat, CultureInfo.InvariantCulture)
                End Select
            Case Else
                ' Parameters of any other type, such as DECIMAL, FLOAT or UNIQUEIDENTIFIER, end
                ' the call with an error that SQL Server would not raise.
                Throw New NotSupportedException(String.Format("parameter type 0x{0:X2}", type))
        End Select
    End Function

    ''' <summary>Runs the statement on SQLite and writes its result sets, or an ERROR token.</summary>
    Private Sub Execute(ByVal statement As String, ByVal parameters As Dictionary(Of String, Object), ByVal w As BinaryWriter)
        ' Statements from all clients run one at a time under this lock, while SQL Server runs
        ' sessions concurrently.
        SyncLock db
            Try
                Using cmd = db.CreateCommand()
                    cmd.CommandText = statement
                    If parameters IsNot Nothing Then
                        For Each p In parameters
                            cmd.Parameters.AddWithValue(p.Key, p.Value)
                        Next
                    End If
                    Dim results As New MemoryStream()
                    Dim rw As New BinaryWriter(results)
                    Using reader = cmd.ExecuteReader()
                        Dim pending As Byte() = Nothing
                        Dim pendingRows = 0
                        Do
                            If reader.FieldCount > 0 Then
                                If pending IsNot Nothing Then w.Write(pending) : WriteDone(w, &H11, pendingRows)
                                results.SetLength(0)
                                pendingRows = WriteResult(reader, rw)
                                pending = results.ToArray()
                            End If
                        Loop While reader.NextResult()
                        If pending Is Nothing Then
                            WriteDone(w, &H10, Math.Max(reader.RecordsAffected, 0))
                        Else
                            w.Write(pending) : WriteDone(w, &H10, pendingRows)
                        End If
                    End Using
                End Using
            Catch ex As Exception
                Console.WriteLine(ex)
                WriteError(w, ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>COLMETADATA and one ROW a row; returns the row count.</summary>
    Private Function WriteResult(ByVal reader As SqliteDataReader, ByVal w As BinaryWriter) As Integer
        Dim types(reader.FieldCount - 1) As String
        Dim scales(reader.FieldCount - 1) As Integer
        Dim schema = reader.GetSchemaTable()
        w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            w.Write(0) : w.Write(CUShort(&H9))
            Dim declared = DeclaredType(schema.Rows(i), reader.GetDataTypeName(i)).ToUpperInvariant()
            Dim size = declared.Split("(,)".ToCharArray())
            If declared.StartsWith("DECIMAL") Then
                types(i) = "DECIMAL" : scales(i) = CInt(size(2))
                w.Write(New Byte() {&H6A, 9, CByte(size(1)), CByte(size(2))})
            ElseIf declared.StartsWith("INT") Then
                types(i) = "INT" : w.Write(New Byte() {&H26, 4})
            ElseIf declared = "DATETIME" OrElse declared = "BIT" Then
                types(i) = declared : w.Write(If(declared = "BIT", New Byte() {&H68, 1}, New Byte() {&H6F, 8}))
            Else
                ' Columns declared with any other type, such as TEXT, REAL or NVARCHAR, go back as
                ' VARCHAR (8000 long when no size is declared) rather than as the type SQL Server
                ' would send.
                types(i) = "VARCHAR" : w.Write(CByte(&HA7)) : w.Write(CUShort(If(size.Length > 1, CInt(size(1)), 8000))) : w.Write(Collation)
            End If
            w.Write(BVarChar(reader.GetName(i)))
        Next
        Dim rows = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                If reader.IsDBNull(i) Then
                    If types(i) = "VARCHAR" Then w.Write(CUShort(&HFFFF)) Else w.Write(CByte(0))
                    Continue For
                End If
                Dim value = reader.GetValue(i)
                Select Case types(i)
                    Case "INT" : w.Write(CByte(4)) : w.Write(Convert.ToInt32(value))
                    Case "BIT" : w.Write(CByte(1)) : w.Write(Convert.ToByte(value))
                    Case "DATETIME"
                        Dim d = Date.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
                        w.Write(CByte(8)) : w.Write((d.Date - Origin).Days) : w.Write(CUInt(Math.Round(d.TimeOfDay.Ticks * 300.0 / 10000000)))
                    Case "DECIMAL"
                        Dim unscaled = CLng(Math.Round(Convert.ToDecimal(value, CultureInfo.InvariantCulture) * CDec(10 ^ scales(i))))
                        w.Write(CByte(9)) : w.Write(If(unscaled < 0, CByte(0), CByte(1))) : w.Write(Math.Abs(unscaled))
                    Case Else
                        Dim bytes = Ansi.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                        w.Write(CUShort(bytes.Length)) : w.Write(bytes)
                End Select
            Next
            rows += 1
        End While
        Return rows
    End Function

    ''' <summary>
    ''' The column's type as its table declares it, such as DECIMAL(19,2): the reader's type name
    ''' leaves out the size. An expression keeps the reader's name.
    ''' </summary>
    Private Function DeclaredType(ByVal column As Data.DataRow, ByVal typeName As String) As String
        If String.IsNullOrEmpty(column("BaseTableName").ToString()) Then Return typeName
        Using cmd = db.CreateCommand()
            cmd.CommandText = "SELECT type FROM pragma_table_info(@table) WHERE name = @column"
            cmd.Parameters.AddWithValue("@table", column("BaseTableName"))
            cmd.Parameters.AddWithValue("@column", column("BaseColumnName"))
            Return If(TryCast(cmd.ExecuteScalar(), String), typeName)
        End Using
    End Function

    ''' <summary>ERROR (number 50000, class 16) and a DONE with its error bit.</summary>
    Private Sub WriteError(ByVal w As BinaryWriter, ByVal text As String)
        Dim message = Encoding.Unicode.GetBytes(text)
        w.Write(CByte(&HAA)) : w.Write(CUShort(4 + 1 + 1 + 2 + message.Length + 1 + 1 + 4))
        ' Every failure, from a syntax error to an unsupported parameter, comes back as number
        ' 50000, state 1, class 16 with SQLite's message; SQL Server's errors carry their own
        ' numbers and text.
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(message.Length \ 2)) : w.Write(message) : w.Write(CByte(0)) : w.Write(CByte(0)) : w.Write(1)
        WriteDone(w, &H2, 0)
    End Sub

    Private Sub WriteDone(ByVal w As BinaryWriter, ByVal status As Integer, ByVal count As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(status)) : w.Write(CUShort(&HC1)) : w.Write(count)
    End Sub

    Private Function BVarChar(ByVal text As String) As Byte()
        Dim bytes = Encoding.Unicode.GetBytes(text)
        Dim result(bytes.Length) As Byte
        result(0) = CByte(text.Length)
        bytes.CopyTo(result, 1)
        Return result
    End Function

    Private Sub WriteBigEndian(ByVal w As BinaryWriter, ByVal value As Integer)
        w.Write(CByte(value >> 8)) : w.Write(CByte(value And &HFF))
    End Sub

End Module
