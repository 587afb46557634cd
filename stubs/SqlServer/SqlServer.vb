' Stands in for Microsoft SQL Server: listens on 127.0.0.1, speaks TDS to System.Data.SqlClient
' (prelogin without TLS, login, SQL batches, sp_executesql calls, typed result sets, errors,
' attention) and hands the SQL, rewritten to SQL Server's meaning (SqlTranslator.vb), to SQLite.
' Usage: mono SqlServer.exe <port> <database file> <sql files...>
' The SQL files (schema, then data) are run only when the database file is new.

Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Serves SQL Server's TDS protocol from this process. Main checks the arguments and calls Start,
''' which has SqlTranslator open the database before listening, then accepts clients on a background
''' thread and gives each client its own background thread running Serve. Serve loops, reading one
''' reassembled message, choosing a reply by its type and sending it split into packets, until the
''' client goes. SQL from batches and from sp_executesql calls goes through Answer, which runs each
''' statement with SqlTranslator.Execute and writes a result set or a row count for each one, or an
''' error token once a statement fails.
''' </summary>
Public Module SqlServer

    Sub Main(ByVal args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer.exe <port> <database file> <sql files...>")
            Environment.Exit(2)
        End If
        Start(CInt(args(0)), args(1), args.Skip(2).ToArray())
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Opens (or creates and fills) the database and returns once 127.0.0.1:port is listening;
    ''' connections are served on background threads.</summary>
    Public Sub Start(ByVal port As Integer, ByVal dbFile As String, ByVal ParamArray sqlFiles As String())
        SqlTranslator.Open(dbFile, sqlFiles)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptor As New Thread(Sub()
                                       Do
                                           Dim client As TcpClient = listener.AcceptTcpClient()
                                           Dim worker As New Thread(Sub() Serve(client))
                                           worker.IsBackground = True
                                           worker.Start()
                                       Loop
                                   End Sub)
        acceptor.IsBackground = True
        acceptor.Start()
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim s As NetworkStream = client.GetStream()
                Do
                    Dim type As Byte
                    Dim msg As Byte() = ReadMessage(s, type)
                    If msg Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 ' PRELOGIN: version, encryption not supported
                            Send(s, New Byte() {0, 0, &HB, 0, 6, 1, 0, &H11, 0, 1, &HFF, &HF, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            Send(s, LoginAnswer())
                        Case &H1 ' SQL batch
                            Send(s, Answer(Encoding.Unicode.GetString(msg, HeadersLength(msg), msg.Length - HeadersLength(msg)), Nothing))
                        Case &H3 ' RPC: sp_executesql
                            Dim sql As String = Nothing
                            Dim params As List(Of KeyValuePair(Of String, Object)) = Nothing
                            Dim reply As Byte()
                            Try
                                ReadRpc(msg, sql, params)
                                reply = Answer(sql, params)
                            Catch ex As Exception
                                reply = ErrorAnswer(ex.Message)
                            End Try
                            Send(s, reply)
                        Case &H6 ' attention: the answer is already sent
                            Send(s, Done(&H20, 0, 0))
                    End Select
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        End Try
    End Sub

    ' Reassembles one client message; Nothing when the client has gone.
    Private Function ReadMessage(ByVal s As NetworkStream, ByRef type As Byte) As Byte()
        Dim body As New IO.MemoryStream()
        Do
            Dim header As Byte() = ReadExactly(s, 8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim payload As Byte() = ReadExactly(s, (CInt(header(2)) << 8 Or header(3)) - 8)
            If payload Is Nothing Then Return Nothing
            body.Write(payload, 0, payload.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal s As NetworkStream, ByVal count As Integer) As Byte()
        Dim buf(count - 1) As Byte
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = s.Read(buf, got, count - got)
            If n <= 0 Then Return Nothing
            got += n
        End While
        Return buf
    End Function

    ' Splits the answer into packets of at most 8000 bytes, the last one marked end of message.
    Private Sub Send(ByVal s As NetworkStream, ByVal data As Byte())
        Dim pos As Integer = 0
        Dim id As Byte = 1
        Do
            Dim size As Integer = Math.Min(8000 - 8, data.Length - pos)
            Dim last As Boolean = pos + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = id
            Buffer.BlockCopy(data, pos, packet, 8, size)
            s.Write(packet, 0, packet.Length)
            pos += size
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    Private Function HeadersLength(ByVal msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    Private Function LoginAnswer() As Byte()
        Dim ms As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(ms)
        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0}) ' collation
        w.Write(New Byte() {&HE3, &H13, 0, 4, 4})                      ' packet size 8000
        w.Write(Encoding.Unicode.GetBytes("8000"))
        w.Write(CByte(4))
        w.Write(Encoding.Unicode.GetBytes("8000"))
        w.Write(New Byte() {&HAD, &H32, 0, 1, &H74, 0, 0, 4, &H14})   ' LOGINACK, TDS 7.4
        w.Write(Encoding.Unicode.GetBytes("Microsoft SQL Server"))
        w.Write(New Byte() {&HF, 0, 7, &HD0})
        w.Write(Done(0, 0, 0))
        Return ms.ToArray()
    End Function

    Private Function Done(ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long) As Byte()
        Dim ms As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(ms)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(count)
        Return ms.ToArray()
    End Function

    Private Function ErrorAnswer(ByVal message As String) As Byte()
        Dim text As Byte() = Encoding.Unicode.GetBytes(message)
        Dim server As Byte() = Encoding.Unicode.GetBytes("SqlServer")
        Dim ms As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(ms)
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4))
        ' SQL Server gives each error its own number. Here a message starting "Conversion failed"
        ' gets 241 and every other message gets 50000, all at severity 16.
        w.Write(If(message.StartsWith("Conversion failed"), 241, 50000))
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(message.Length))
        w.Write(text)
        w.Write(CByte(server.Length \ 2))
        w.Write(server)
        w.Write(CByte(0))
        w.Write(1)
        w.Write(Done(2, 0, 0))
        Return ms.ToArray()
    End Function

    ' Runs the statements of a batch and answers with their result sets and counts.
    Private Function Answer(ByVal sql As String, ByVal params As List(Of KeyValuePair(Of String, Object))) As Byte()
        Dim ms As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(ms)
        Try
            Dim statements As List(Of List(Of SqlTranslator.Token)) = SqlTranslator.SplitStatements(sql)
            For i As Integer = 0 To statements.Count - 1
                Dim r As SqlTranslator.Result = SqlTranslator.Execute(statements(i), params)
                Dim more As Integer = If(i < statements.Count - 1, 1, 0)
                If r.Names Is Nothing Then
                    w.Write(Done(&H10 Or more, &HC3, r.Affected))
                Else
                    WriteResultSet(w, r)
                    w.Write(Done(&H10 Or more, &HC1, r.Rows.Count))
                End If
            Next
            If statements.Count = 0 Then w.Write(Done(0, 0, 0))
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer stand-in: " & ex.Message & " in: " & sql)
            w.Write(ErrorAnswer(ex.Message))
        End Try
        Return ms.ToArray()
    End Function

    Private Sub WriteResultSet(ByVal w As IO.BinaryWriter, ByVal r As SqlTranslator.Result)
        w.Write(CByte(&H81))
        w.Write(CUShort(r.Names.Count))
        For c As Integer = 0 To r.Names.Count - 1
            w.Write(0)             ' user type
            w.Write(CUShort(1))    ' nullable
            Select Case r.Types(c)
                Case "int" : w.Write(New Byte() {&H26, 4})
                Case "bigint" : w.Write(New Byte() {&H26, 8})
                Case "smallint" : w.Write(New Byte() {&H26, 2})
                Case "datetime" : w.Write(New Byte() {&H6F, 8})
                Case "float" : w.Write(New Byte() {&H6D, 8})
                ' A column of any type but these five is described as nvarchar and its values are
                ' sent as text. SQL Server sends each column in its own type.
                Case Else : w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End Select
            w.Write(CByte(r.Names(c).Length))
            w.Write(Encoding.Unicode.GetBytes(r.Names(c)))
        Next
        For Each row As Object() In r.Rows
            w.Write(CByte(&HD1))
            For c As Integer = 0 To row.Length - 1
                Dim v As Object = row(c)
                Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
                Select Case r.Types(c)
                    Case "int"
                        If isNull Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(Convert.ToInt32(v))
                    Case "bigint"
                        If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(Convert.ToInt64(v))
                    Case "smallint"
                        If isNull Then w.Write(CByte(0)) Else w.Write(CByte(2)) : w.Write(Convert.ToInt16(v))
                    Case "float"
                        If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(Convert.ToDouble(v))
                    Case "datetime"
                        If isNull Then
                            w.Write(CByte(0))
                        Else
                            Dim d As Date = SqlTranslator.StoredDate(v)
                            Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                            w.Write(CByte(8))
                            w.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                            ' Times that round past 25919999 three-hundredths of a second (a day
                            ' holds 25,920,000) are held at the day's last tick. For example,
                            ' 23:59:59.999 gives 86399999 × 0.3 = 25919999.7, which rounds to
                            ' 25920000 and is clamped. SQL Server rounds such a datetime to the
                            ' next day instead.
                            w.Write(CUInt(Math.Min(ticks, 25919999)))
                        End If
                    Case Else
                        If isNull Then
                            w.Write(UShort.MaxValue)
                        Else
                            Dim bytes As Byte() = Encoding.Unicode.GetBytes(SqlTranslator.AsText(v))
                            w.Write(CUShort(bytes.Length))
                            w.Write(bytes)
                        End If
                End Select
            Next
        Next
    End Sub

    ' sp_executesql: statement, declarations, then the parameter values.
    Private Sub ReadRpc(ByVal msg As Byte(), ByRef sql As String, ByRef params As List(Of KeyValuePair(Of String, Object)))
        Dim r As New IO.BinaryReader(New IO.MemoryStream(msg))
        r.ReadBytes(HeadersLength(msg))
        Dim nameLength As UShort = r.ReadUInt16()
        If nameLength = UShort.MaxValue Then r.ReadUInt16() Else r.ReadBytes(nameLength * 2)
        r.ReadUInt16() ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte() ' status
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        End While
        sql = CStr(values(0).Value)
        params = values.Skip(2).ToList()
    End Sub

    Private Function ReadValue(ByVal r As IO.BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &HE7, &HEF ' nvarchar, nchar
                Dim maxLength As UShort = r.ReadUInt16()
                r.ReadBytes(5)
                If maxLength = UShort.MaxValue Then
                    If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                    Dim text As New IO.MemoryStream()
                    Do
                        Dim chunk As Integer = r.ReadInt32()
                        If chunk = 0 Then Exit Do
                        text.Write(r.ReadBytes(chunk), 0, chunk)
                    Loop
                    Return Encoding.Unicode.GetString(text.ToArray())
                End If
                Dim length As UShort = r.ReadUInt16()
                If length = UShort.MaxValue Then Return DBNull.Value
                Return Encoding.Unicode.GetString(r.ReadBytes(length))
            Case &H26, &H6F, &H68, &H6D ' int, datetime, bit, float
                r.ReadByte()
                Dim length As Byte = r.ReadByte()
                If length = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Select Case length
                            Case 1 : Return CInt(r.ReadByte())
                            Case 2 : Return CInt(r.ReadInt16())
                            Case 4 : Return r.ReadInt32()
                            Case Else : Return r.ReadInt64()
                        End Select
                    Case &H6F
                        If length = 4 Then Return New Date(1900, 1, 1).AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                        Return New Date(1900, 1, 1).AddDays(r.ReadInt32()).AddMilliseconds(Math.Round(r.ReadUInt32() / 0.3))
                    Case &H68
                        Return r.ReadByte() <> 0
                    Case Else
                        If length = 4 Then Return CDbl(r.ReadSingle())
                        Return r.ReadDouble()
                End Select
        End Select
        ' SQL Server accepts parameters of further TDS types, such as decimal or varbinary. Here
        ' any other type throws, and Serve answers the whole call with an error token.
        Throw New NotSupportedException("The SQL Server stand-in does not read parameters of TDS type 0x" & type.ToString("X2") & ".")
    End Function

End Module
