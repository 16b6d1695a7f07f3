' Stand-in for SQL Server, which can't be had here. It listens on 127.0.0.1, speaks the part of TDS
' that the program's SqlClient uses, and runs every statement on PostgreSQL through Npgsql.
' Settings, as arguments: the port (1433) and the Npgsql connection string without the database,
' which is taken from the login's Initial Catalog.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Module TdsServer

    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        Dim postgres As String = If(args.Length > 1, args(1), "Host=/var/run/postgresql")
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("TDS stand-in on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim nit As New Threading.Thread(Sub() Serve(client, postgres)) With {.IsBackground = True}
            nit.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient, ByVal postgres As String)
        Dim stream As NetworkStream = client.GetStream()
        Dim pg As NpgsqlConnection = Nothing
        Try
            Do
                Dim kind As Byte
                Dim data As Byte() = ReadMessage(stream, kind)
                If data Is Nothing Then Exit Do
                ' A message kind not listed here, such as an attention or a transaction request,
                ' gets no reply at all, where SQL Server answers each.
                Select Case kind
                    Case &H12 ' PRELOGIN: version 15.0, no encryption
                        Send(stream, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                    Case &H10 ' LOGIN7: any login is taken
                        Dim offset As Integer = BitConverter.ToUInt16(data, 68)
                        Dim length As Integer = BitConverter.ToUInt16(data, 70)
                        pg = New NpgsqlConnection(postgres & ";Database=" & Encoding.Unicode.GetString(data, offset, length * 2))
                        pg.Open()
                        Send(stream, LoginAck())
                    Case 1 ' SQLBatch
                        Dim start As Integer = BitConverter.ToInt32(data, 0)
                        Send(stream, Execute(pg, Encoding.Unicode.GetString(data, start, data.Length - start), New List(Of NpgsqlParameter), False))
                    Case 3 ' RPC: sp_executesql
                        Dim r As New BinaryReader(New MemoryStream(data))
                        r.ReadBytes(r.ReadInt32() - 4)
                        ' The procedure's name or number is skipped unread, so any RPC runs as
                        ' sp_executesql would, with its first value as the statement; SQL Server
                        ' runs the procedure named.
                        Dim procedure As Integer = r.ReadUInt16()
                        r.ReadBytes(If(procedure = &HFFFF, 2, procedure * 2))
                        r.ReadUInt16()
                        Dim values As New List(Of NpgsqlParameter)
                        Do While r.BaseStream.Position < r.BaseStream.Length
                            values.Add(ReadParameter(r))
                        Loop
                        ' The first value is the statement, the second its declarations.
                        Send(stream, Execute(pg, values(0).Value, values.Skip(2).ToList(), True))
                End Select
            Loop
        Catch ex As Exception
            ' A lost client, or a login or request it can't serve, ends this connection alone.
        Finally
            If pg IsNot Nothing Then pg.Dispose()
            client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByVal stream As Stream, ByRef kind As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(stream, header, 8) Then Return Nothing
            kind = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFull(stream, body, body.Length) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFull(ByVal stream As Stream, ByVal buffer As Byte(), ByVal count As Integer) As Boolean
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = stream.Read(buffer, read, count - read)
            If n = 0 Then Return False
            read += n
        End While
        Return True
    End Function

    ' A reply goes as type 4 packets of at most 4096 bytes.
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim position As Integer = 0
        Dim id As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - position)
            Dim last As Boolean = position + size = data.Length
            Dim header As Byte() = {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And &HFF, 0, 0, id, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, position, size)
            position += size
            id = CByte((id + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    Private Function LoginAck() As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        Dim name As String = "TdsServer"
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + name.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4, name.Length})
        w.Write(Encoding.Unicode.GetBytes(name))
        w.Write(New Byte() {15, 0, 0, 0})
        ' ENVCHANGE: the collation
        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
        Done(w, &HFD, 0, 0)
        Return m.ToArray()
    End Function

    Private Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As UShort, ByVal count As Long)
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(count)
    End Sub

    ' A parameter: its name, status, TYPE_INFO and value. The program's values are all NVARCHAR
    ' strings, handed on untyped so that PostgreSQL infers the column's type.
    Private Function ReadParameter(ByVal r As BinaryReader) As NpgsqlParameter
        Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
        r.ReadByte()
        Dim kind As Byte = r.ReadByte()
        If kind <> &HE7 Then Throw New NotSupportedException("parameter type 0x" & Hex(kind))
        r.ReadBytes(7)
        Dim length As Integer = r.ReadUInt16()
        Dim p As New NpgsqlParameter With {.ParameterName = name.TrimStart("@"c), .NpgsqlDbType = NpgsqlDbType.Unknown}
        p.Value = If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(r.ReadBytes(length)))
        Return p
    End Function

    ' Runs the statement and answers with its result sets, then DONE, or RETURNSTATUS and DONEPROC.
    Private Function Execute(ByVal pg As NpgsqlConnection, ByVal sql As String, ByVal values As List(Of NpgsqlParameter), ByVal rpc As Boolean) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        Dim final As Byte = If(rpc, &HFE, &HFD)
        Try
            Using command As New NpgsqlCommand(sql, pg)
                command.Parameters.AddRange(values.ToArray())
                Using reader As NpgsqlDataReader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(w, reader, sql, If(rpc, &HFF, &HFD))
                    Loop While reader.NextResult()
                    If rpc Then w.Write(New Byte() {&H79, 0, 0, 0, 0})
                    If reader.RecordsAffected >= 0 Then Done(w, final, &H10, reader.RecordsAffected) Else Done(w, final, 0, 0)
                End Using
            End Using
        Catch ex As Exception
            ' Result sets already written for this statement are dropped, leaving only the error,
            ' where SQL Server would already have sent them ahead of it.
            m.SetLength(0)
            WriteError(w, ex.Message)
            If rpc Then w.Write(New Byte() {&H79, 0, 0, 0, 0})
            Done(w, final, 2, 0)
        End Try
        Return m.ToArray()
    End Function

    Private Sub WriteResult(ByVal w As BinaryWriter, ByVal reader As NpgsqlDataReader, ByVal sql As String, ByVal token As Byte)
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        ' The schema's types and COUNT's bigint keep their type; PostgreSQL's date comes as DateOnly.
        Dim kinds(reader.FieldCount - 1) As TypeCode
        For i As Integer = 0 To reader.FieldCount - 1
            kinds(i) = If(reader.GetFieldType(i) Is GetType(DateOnly), TypeCode.DateTime, Type.GetTypeCode(reader.GetFieldType(i)))
            w.Write(0)
            w.Write(CUShort(1)) ' nullable
            Select Case kinds(i)
                Case TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                Case TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                Case TypeCode.Double : w.Write(New Byte() {&H6D, 8})
                Case TypeCode.DateTime : w.Write(CByte(&H28))
                ' Every other type, decimal and boolean among them, goes out as an NVARCHAR
                ' string, where SQL Server sends the column's own type.
                Case Else : w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            End Select
            ' PostgreSQL folds names to lower case: the statement's own spelling is given back.
            Dim name As String = reader.GetName(i)
            Dim spelled As Match = Regex.Match(sql, "\b" & Regex.Escape(name) & "\b", RegexOptions.IgnoreCase)
            If spelled.Success Then name = spelled.Value
            w.Write(CByte(name.Length))
            w.Write(Encoding.Unicode.GetBytes(name))
        Next
        Dim rows As Long = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To reader.FieldCount - 1
                Dim value As Object = If(kinds(i) = TypeCode.DateTime And Not reader.IsDBNull(i), reader.GetDateTime(i), reader.GetValue(i))
                Select Case kinds(i)
                    Case TypeCode.Int32, TypeCode.Int64, TypeCode.Double
                        If IsDBNull(value) Then
                            w.Write(CByte(0))
                        Else
                            Dim bytes As Byte() = If(TypeOf value Is Integer, BitConverter.GetBytes(CInt(value)), If(TypeOf value Is Long, BitConverter.GetBytes(CLng(value)), BitConverter.GetBytes(CDbl(value))))
                            w.Write(CByte(bytes.Length))
                            w.Write(bytes)
                        End If
                    Case TypeCode.DateTime
                        If IsDBNull(value) Then
                            w.Write(CByte(0))
                        Else
                            ' Only whole days since 0001-01-01 go out, as a 3-byte date, so a
                            ' timestamp's time of day does not reach the client, where SQL
                            ' Server's datetime types keep it.
                            Dim days As Integer = CDate(value).Subtract(New Date(1, 1, 1)).Days
                            w.Write(New Byte() {3, days And &HFF, (days >> 8) And &HFF, (days >> 16) And &HFF})
                        End If
                    Case Else
                        If IsDBNull(value) Then
                            w.Write(CUShort(&HFFFF))
                        Else
                            Dim bytes As Byte() = Encoding.Unicode.GetBytes(value.ToString())
                            w.Write(CUShort(bytes.Length))
                            w.Write(bytes)
                        End If
                End Select
            Next
            rows += 1
        End While
        Done(w, token, &H11, rows)
    End Sub

    ' A PostgreSQL error goes back as SQL Server error 50000, class 16, so the client throws SqlException.
    Private Sub WriteError(ByVal w As BinaryWriter, ByVal message As String)
        Dim server As String = "TdsServer"
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        w.Write(50000)
        w.Write(New Byte() {1, 16})
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        w.Write(CByte(server.Length))
        w.Write(Encoding.Unicode.GetBytes(server))
        w.Write(CByte(0))
        w.Write(1)
    End Sub

End Module
