Imports Mono.Data.Sqlite

''' <summary>
''' One client connection, in MS-TDS 7.4: PRELOGIN, LOGIN7, then SQL batches and RPC requests to
''' sp_executesql, each answered from the SQLite database.
''' </summary>
Friend Class TdsSession
    ''' <summary>
    ''' The packet size is fixed at 4096 and announced at login whatever size the client asks for in
    ''' LOGIN7, whereas SQL Server uses the size the client requests, within its limits.
    ''' </summary>
    Private Const PacketSize As Integer = 4096
    ' The collation announced at login (LCID 0x0409, sort 52, code page 1252); the client sends it
    ' back with its VarChar parameters, encoded in that code page.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly CodePage As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly db As SqliteConnection
    Private packetId As Byte

    ' Column kinds, with the TDS types they go out as.
    Private Enum Kind
        Int     ' INTN(8)
        Float   ' FLTN(8)
        Binary  ' BIGVARBINARY(8000)
        Text    ' NVARCHAR(4000)
    End Enum

    Public Sub New(ByVal client As TcpClient, ByVal db As SqliteConnection)
        Me.client = client
        Me.stream = client.GetStream()
        Me.db = db
    End Sub

    Public Sub Run()
        Try
            Using client
                Do
                    Dim type As Byte
                    Dim message As Byte() = ReadMessage(type)
                    If message Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 : Send(PreloginReply())
                        Case &H10 : Send(LoginReply(message))
                        Case &H1 : Send(Batch(message))
                        Case &H3 : Send(Rpc(message))
                        Case &H6 : Send(Tokens(Sub(w) Done(w, &HFD, &H20, 0, 0))) ' attention, acknowledged
                    End Select
                Loop
            End Using
        Catch ex As IOException
            ' The client went away.
        End Try
    End Sub

    ''' <summary>Reads one message (all its packets up to end-of-message); Nothing when closed.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header As Byte() = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = (CInt(header(2)) << 8) Or header(3)
            Dim payload As Byte() = ReadExact(length - 8)
            If payload Is Nothing Then Return Nothing
            body.Write(payload, 0, payload.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExact(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends a tabular result, split into packets of the negotiated size.</summary>
    Private Sub Send(ByVal payload As Byte())
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size = payload.Length
            Dim total As Integer = size + 8
            packetId = CByte((packetId + 1) And &HFF)
            Dim header As Byte() = {&H4, CByte(If(last, 1, 0)), CByte(total >> 8), CByte(total And &HFF), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
            If last Then Exit Do
        Loop
    End Sub

    Private Shared Function Tokens(ByVal write As Action(Of BinaryWriter)) As Byte()
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            write(w)
            w.Flush()
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>VERSION, ENCRYPTION = NOT_SUP (so nothing is encrypted), INSTOPT = 0, MARS = 0.</summary>
    Private Shared Function PreloginReply() As Byte()
        Dim options As Byte() = {0, 1, 2, 4}
        Dim data As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Return Tokens(Sub(w)
                          Dim offset As Integer = options.Length * 5 + 1
                          For i As Integer = 0 To options.Length - 1
                              w.Write(options(i))
                              w.Write(New Byte() {CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(data(i).Length)})
                              offset += data(i).Length
                          Next
                          w.Write(CByte(&HFF))
                          For Each item As Byte() In data
                              w.Write(item)
                          Next
                      End Sub)
    End Function

    ''' <summary>Any login is taken: ENVCHANGE database, collation and packet size, LOGINACK, DONE.</summary>
    Private Shared Function LoginReply(ByVal login As Byte()) As Byte()
        ' ibDatabase and cchDatabase stand at offsets 68 and 70 of LOGIN7.
        Dim database As String = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), 2 * BitConverter.ToUInt16(login, 70))
        Return Tokens(Sub(w)
                          ' The database named in LOGIN7 is reported as the current one without
                          ' any check that it exists, with "master" as the old value; SQL Server
                          ' refuses a login to a database it cannot open.
                          EnvChange(w, 1, database, "master")
                          w.Write(CByte(&HE3))
                          w.Write(CUShort(8))
                          w.Write(New Byte() {7, 5})
                          w.Write(Collation)
                          w.Write(CByte(0))
                          EnvChange(w, 4, PacketSize.ToString(), PacketSize.ToString())
                          Dim name As String = "SqlServerStandIn"
                          w.Write(CByte(&HAD))
                          w.Write(CUShort(1 + 4 + 1 + 2 * name.Length + 4))
                          w.Write(New Byte() {1, &H74, 0, 0, 4}) ' SQL_TSQL, TDS 7.4
                          BVarChar(w, name)
                          w.Write(New Byte() {15, 0, 7, &HD0})
                          Done(w, &HFD, 0, 0, 0)
                      End Sub)
    End Function

    Private Function Batch(ByVal message As Byte()) As Byte()
        Dim start As Integer = BitConverter.ToInt32(message, 0) ' past ALL_HEADERS
        Dim sql As String = Encoding.Unicode.GetString(message, start, message.Length - start)
        Return Tokens(Sub(w) Execute(w, sql, New Dictionary(Of String, Object)(), &HFD))
    End Function

    ''' <summary>An RPC: only sp_executesql (ProcID 10, or by name) with its statement, its parameter
    ''' list and then the named parameter values.</summary>
    Private Function Rpc(ByVal message As Byte()) As Byte()
        Using r As New BinaryReader(New MemoryStream(message))
            r.BaseStream.Position = r.ReadInt32()
            Dim nameLength As UShort = r.ReadUInt16()
            Dim isExecuteSql As Boolean
            If nameLength = &HFFFF Then
                isExecuteSql = r.ReadUInt16() = 10
            Else
                isExecuteSql = Encoding.Unicode.GetString(r.ReadBytes(2 * nameLength)).Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)
            End If
            r.ReadUInt16() ' option flags

            Dim values As New List(Of KeyValuePair(Of String, Object))
            Dim failure As String = Nothing
            Try
                While r.BaseStream.Position < r.BaseStream.Length
                    Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
                    r.ReadByte() ' status flags
                    values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
                End While
            Catch ex As NotSupportedException
                failure = ex.Message
            End Try
            If failure Is Nothing AndAlso Not isExecuteSql Then failure = "Only sp_executesql is served here."
            If failure Is Nothing AndAlso values.Count = 0 Then failure = "sp_executesql needs a statement."

            Return Tokens(Sub(w)
                              If failure IsNot Nothing Then
                                  ErrorToken(w, failure)
                                  Done(w, &HFF, 2, 0, 0)
                              Else
                                  Dim parameters As New Dictionary(Of String, Object)
                                  ' Index 0 holds the statement and index 1 the parameter
                                  ' declarations, which are passed over, so the declared types are
                                  ' neither checked nor applied; SQL Server checks each value
                                  ' against that declaration list.
                                  For i As Integer = 2 To values.Count - 1
                                      parameters(values(i).Key) = values(i).Value
                                  Next
                                  Execute(w, CStr(values(0).Value), parameters, &HFF)
                              End If
                              w.Write(CByte(&H79)) ' RETURNSTATUS
                              w.Write(0)
                              Done(w, &HFE, 0, 0, 0)
                          End Sub)
        End Using
    End Function

    ''' <summary>A parameter's TYPE_INFO and value, for the types SqlClient sends them as.</summary>
    Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                r.ReadByte()
                Dim length As Byte = r.ReadByte()
                If length = 0 Then Return DBNull.Value
                If type = &H68 Then Return r.ReadByte() <> 0
                If type = &H6D Then Return If(length = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                Select Case length
                    Case 1 : Return CLng(r.ReadByte())
                    Case 2 : Return CLng(r.ReadInt16())
                    Case 4 : Return CLng(r.ReadInt32())
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' VARCHAR, CHAR, NVARCHAR, NCHAR, VARBINARY, BINARY
                Dim maxLength As UShort = r.ReadUInt16()
                If type <> &HA5 AndAlso type <> &HAD Then r.ReadBytes(5) ' collation
                Dim data As Byte() = If(maxLength = &HFFFF, ReadPlp(r), ReadUShortBytes(r))
                If data Is Nothing Then Return DBNull.Value
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(data)
                If type = &HA7 OrElse type = &HAF Then Return CodePage.GetString(data)
                Return data
            Case Else
                Throw New NotSupportedException("TDS type 0x" & type.ToString("X2") & " is not supported here.")
        End Select
    End Function

    Private Shared Function ReadUShortBytes(ByVal r As BinaryReader) As Byte()
        Dim length As UShort = r.ReadUInt16()
        Return If(length = &HFFFF, Nothing, r.ReadBytes(length))
    End Function

    ''' <summary>A partially length-prefixed value: its total length, then chunks up to a zero one.</summary>
    Private Shared Function ReadPlp(ByVal r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk As Integer = r.ReadInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    ''' <summary>Runs one statement on SQLite and writes its rows (COLMETADATA, ROW) and a done token,
    ''' or an ERROR token when SQLite refuses it.</summary>
    Private Sub Execute(ByVal w As BinaryWriter, ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal doneToken As Byte)
        Dim result As Byte()
        Try
            SyncLock db
                Using cmd As SqliteCommand = db.CreateCommand()
                    cmd.CommandText = sql
                    For Each p As KeyValuePair(Of String, Object) In parameters
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        result = Tokens(Sub(rw) WriteRows(rw, reader, doneToken))
                    End Using
                End Using
            End SyncLock
        Catch ex As SqliteException
            result = Tokens(Sub(ew)
                                ErrorToken(ew, ex.Message)
                                Done(ew, doneToken, 2, 0, 0)
                            End Sub)
        End Try
        w.Write(result)
    End Sub

    Private Shared Sub WriteRows(ByVal w As BinaryWriter, ByVal reader As SqliteDataReader, ByVal doneToken As Byte)
        If reader.FieldCount = 0 Then
            Done(w, doneToken, &H10, 0, Math.Max(reader.RecordsAffected, 0))
            Return
        End If
        Dim kinds(reader.FieldCount - 1) As Kind
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim t As Type = reader.GetFieldType(i)
            ' A column's TDS type comes from the runtime type SQLite reports, so anything that is
            ' not an integer, a real or a blob goes out as NVARCHAR, rather than the declared
            ' column type SQL Server would report.
            kinds(i) = If(t Is GetType(Long) OrElse t Is GetType(Integer), Kind.Int,
                       If(t Is GetType(Double), Kind.Float, If(t Is GetType(Byte()), Kind.Binary, Kind.Text)))
            w.Write(0UI)          ' user type
            w.Write(CUShort(1))   ' nullable
            Select Case kinds(i)
                Case Kind.Int : w.Write(New Byte() {&H26, 8})
                Case Kind.Float : w.Write(New Byte() {&H6D, 8})
                Case Kind.Binary : w.Write(CByte(&HA5)) : w.Write(CUShort(8000))
                Case Kind.Text : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
            End Select
            BVarChar(w, reader.GetName(i))
        Next
        Dim rows As Long = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To kinds.Length - 1
                Dim value As Object = reader.GetValue(i)
                Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
                Select Case kinds(i)
                    Case Kind.Int
                        w.Write(CByte(If(isNull, 0, 8)))
                        If Not isNull Then w.Write(Convert.ToInt64(value))
                    Case Kind.Float
                        w.Write(CByte(If(isNull, 0, 8)))
                        If Not isNull Then w.Write(Convert.ToDouble(value))
                    Case Else
                        Dim data As Byte() = If(isNull, Nothing, If(kinds(i) = Kind.Binary, CType(value, Byte()),
                                               Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))))
                        w.Write(CUShort(If(isNull, &HFFFF, data.Length)))
                        If Not isNull Then w.Write(data)
                End Select
            Next
            rows += 1
        End While
        ' Only the reader's first result set is sent, since NextResult is never called; SQL Server
        ' sends one result set for each statement in the batch.
        Done(w, doneToken, &H10, &HC1, rows)
    End Sub

    Private Shared Sub BVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Shared Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        w.Write(type)
        BVarChar(w, newValue)
        BVarChar(w, oldValue)
    End Sub

    ''' <summary>DONE, DONEPROC or DONEINPROC: status (0x10 count valid, 0x02 error), command, row count.</summary>
    Private Shared Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal command As Integer, ByVal count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    ''' <summary>ERROR: number 50000, state 1, class 16, the message, server and procedure names, line.</summary>
    Private Shared Sub ErrorToken(ByVal w As BinaryWriter, ByVal message As String)
        Dim server As String = "PAP05"
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        w.Write(50000)
        w.Write(New Byte() {1, 16})
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        BVarChar(w, server)
        BVarChar(w, "")
        w.Write(1)
    End Sub
End Class
