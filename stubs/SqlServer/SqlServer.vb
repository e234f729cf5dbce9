' Stand-in for Microsoft SQL Server: a small TDS server on 127.0.0.1 that hands every statement it gets to SQLite
' and sends back the rows SQLite computed, or SQLite's error as a SQL Server error. It answers only what the
' program's SqlClient sends: login without encryption, SQL batches and sp_executesql calls with nvarchar
' parameters, and it sends integer, text and blob columns.
' Usage: SqlServer <port> <script.sql>  (the script creates and fills the database at start-up)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module SqlServer
    Const ServerName As String = "SqlServerStandIn"
    Private db As SqliteConnection

    Sub Main(args As String())
        ' The database exists only in memory and is rebuilt from the script at each start, so all
        ' changes are lost when the process ends, unlike a SQL Server database, which persists.
        db = New SqliteConnection("Data Source=:memory:")
        db.Open()
        Using script = db.CreateCommand()
            script.CommandText = File.ReadAllText(args(1))
            script.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    Dim answer As New MemoryStream
                    Dim w As New BinaryWriter(answer)
                    Try
                        Select Case type
                            Case &H12 ' PRELOGIN: VERSION and ENCRYPTION (not supported)
                                w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 11, &HB8, 0, 0, 2})
                            Case &H10 ' LOGIN7
                                Login(w)
                            Case &H1 ' SQL batch after its ALL_HEADERS
                                Dim start = BitConverter.ToInt32(message, 0)
                                Execute(w, Encoding.Unicode.GetString(message, start, message.Length - start), New Dictionary(Of String, Object))
                            Case &H3
                                Rpc(w, message)
                            Case Else
                                Throw New NotSupportedException("TDS message type " & type)
                        End Select
                    Catch ex As Exception
                        answer.SetLength(0)
                        WriteError(w, ex.Message)
                    End Try
                    w.Flush()
                    Send(stream, answer.ToArray())
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Joins the packets of one client message; the client's packet header says when it ends.
    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim body(CInt(header(2)) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body, 0, body.Length)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Sub Send(stream As Stream, data As Byte())
        Dim offset = 0
        Dim id = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = offset + size = data.Length
            Dim header As Byte() = {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, id And 255, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            id += 1
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Nothing in the LOGIN7 message is read, so any user name and password are accepted, whereas
    ''' SQL Server checks the credentials.
    ''' </summary>
    Sub Login(w As BinaryWriter)
        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0}) ' ENVCHANGE collation
        w.Write(CByte(&HAD))
        w.Write(CShort(10 + 2 * ServerName.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4})
        WriteName(w, ServerName)
        w.Write(New Byte() {11, 0, 11, &HB8})
        WriteDone(w, 0, 0)
    End Sub

    ' sp_executesql: @stmt, @params, then the statement's own parameters, all nvarchar.
    Sub Rpc(w As BinaryWriter, message As Byte())
        Dim r As New BinaryReader(New MemoryStream(message))
        r.ReadBytes(r.ReadInt32() - 4)
        If r.ReadInt32() <> &HAFFFF Then Throw New NotSupportedException("Only sp_executesql is supported")
        r.ReadInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < message.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte()))
            r.ReadByte()
            If r.ReadByte() <> &HE7 Then Throw New NotSupportedException("Only nvarchar parameters are supported")
            Dim maxLength = r.ReadUInt16()
            r.ReadBytes(5)
            values.Add(New KeyValuePair(Of String, Object)(name, ReadNVarChar(r, maxLength = &HFFFF)))
        End While
        Execute(w, values(0).Value, values.Skip(2))
    End Sub

    Function ReadNVarChar(r As BinaryReader, plp As Boolean) As Object
        If Not plp Then
            Dim length = r.ReadUInt16()
            If length = &HFFFF Then Return DBNull.Value
            Return Encoding.Unicode.GetString(r.ReadBytes(length))
        End If
        If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
        Dim text As New MemoryStream
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Exit Do
            text.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return Encoding.Unicode.GetString(text.ToArray())
    End Function

    Sub Execute(w As BinaryWriter, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object)))
        ' Every session waits on this one lock, so statements from all connections run one at a
        ' time, while SQL Server runs sessions side by side.
        SyncLock db
            Using command = db.CreateCommand()
                command.CommandText = sql
                For Each parameter In parameters
                    command.Parameters.AddWithValue(parameter.Key, parameter.Value)
                Next
                Using reader = command.ExecuteReader()
                    Dim count As Long = 0
                    Dim hasRow = reader.Read()
                    If reader.FieldCount = 0 Then
                        count = reader.RecordsAffected
                    Else
                        ' Column types come from the declared type, or else from the first row's value.
                        Dim kinds(reader.FieldCount - 1) As String
                        w.Write(CByte(&H81))
                        w.Write(CShort(reader.FieldCount))
                        For i = 0 To reader.FieldCount - 1
                            ' Types are chosen by name alone: anything containing INT goes out as
                            ' an 8-byte integer, and anything that is neither INT nor BLOB goes
                            ' out as Unicode text, so SQL Server column types such as decimal or
                            ' datetime are never reported.
                            Dim typeName = reader.GetDataTypeName(i).ToUpperInvariant()
                            kinds(i) = If(typeName.Contains("INT"), "int", If(typeName.Contains("BLOB"), "blob", "text"))
                            w.Write(0)
                            w.Write(CShort(9))
                            If kinds(i) = "int" Then
                                w.Write(New Byte() {&H26, 8})
                            ElseIf kinds(i) = "blob" Then
                                w.Write(New Byte() {&HA5, &HFF, &HFF})
                            Else
                                w.Write(New Byte() {&HE7, &HFF, &HFF, 9, 4, &HD0, 0, &H34})
                            End If
                            WriteName(w, reader.GetName(i))
                        Next
                        While hasRow
                            w.Write(CByte(&HD1))
                            For i = 0 To reader.FieldCount - 1
                                WriteValue(w, kinds(i), reader.GetValue(i))
                            Next
                            count += 1
                            hasRow = reader.Read()
                        End While
                    End If
                    WriteDone(w, &H10, count)
                End Using
            End Using
        End SyncLock
    End Sub

    Sub WriteValue(w As BinaryWriter, kind As String, value As Object)
        If kind = "int" Then
            If IsDBNull(value) Then
                w.Write(CByte(0))
            Else
                w.Write(CByte(8))
                w.Write(CLng(value))
            End If
            Return
        End If
        If IsDBNull(value) Then
            w.Write(ULong.MaxValue)
            Return
        End If
        Dim data As Byte()
        If kind = "text" Then
            data = Encoding.Unicode.GetBytes(CStr(value))
        ElseIf TypeOf value Is Byte() Then
            data = value
        Else
            data = Encoding.UTF8.GetBytes(CStr(value))
        End If
        w.Write(CLng(data.Length))
        If data.Length > 0 Then
            w.Write(data.Length)
            w.Write(data)
        End If
        w.Write(0)
    End Sub

    Sub WriteError(w As BinaryWriter, message As String)
        w.Write(CByte(&HAA))
        w.Write(CShort(14 + 2 * message.Length + 2 * ServerName.Length))
        ' Every failure carries the same error number 50000 and the SQLite message text, whereas
        ' SQL Server gives each error its own number.
        w.Write(50000)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        WriteName(w, ServerName)
        WriteName(w, "")
        w.Write(1)
        WriteDone(w, 2, 0)
    End Sub

    Sub WriteName(w As BinaryWriter, name As String)
        w.Write(CByte(name.Length))
        w.Write(Encoding.Unicode.GetBytes(name))
    End Sub

    Sub WriteDone(w As BinaryWriter, status As Short, count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CShort(0))
        w.Write(count)
    End Sub
End Module
