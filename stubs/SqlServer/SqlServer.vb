' Stand-in for Microsoft SQL Server, which can't be had here. It speaks just enough TDS for Mono's
' System.Data.SqlClient to log in and call the stored procedures of 001_UploadCenter's data layer.
' Its tables are kept in a plain text file, a row a line: the table's name, then the row's columns,
' split by tabs (NULL is left empty, varbinary is written in hex).
' Usage: dotnet SqlServer.dll PORT DATAFILE
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module SqlServer
    Private ReadOnly Tables As New Dictionary(Of String, String()) From {
        {"Users", {"ID_User int", "Username nvarchar", "EMail nvarchar", "Roles nvarchar", "Password varbinary"}},
        {"Files", {"ID_File bigint", "Name nvarchar", "Extension nvarchar", "Size bigint", "Password smallint"}},
        {"FileOnlinePasswords", {"ID_FileOnlinePassword bigint", "ID_File bigint", "OnlinePassword smallint", "ID_User int"}}}
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, code page 1252.
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private DataFile As String

    Sub Main(ByVal args As String())
        DataFile = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listens on 127.0.0.1:{0}, tables in {1}", args(0), DataFile)
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim packetSize = 4096
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Return
                    Dim reply As New BinaryWriter(New MemoryStream(), Encoding.Unicode)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION, and ENCRYPTION not supported.
                            reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7: anyone may log in.
                            Dim asked = BitConverter.ToInt32(message, 8)
                            EnvChange(reply, 1, BVarChar("UploadCenter"), BVarChar("master"))
                            EnvChange(reply, 7, New Byte() {5}.Concat(Collation).ToArray(), {0})
                            EnvChange(reply, 4, BVarChar(asked.ToString()), BVarChar(packetSize.ToString()))
                            Dim name = BVarChar("SQL Server stand-in")
                            reply.Write(CByte(&HAD))
                            reply.Write(CUShort(9 + name.Length))
                            reply.Write(New Byte() {1, &H74, 0, 0, 4})
                            reply.Write(name)
                            reply.Write(New Byte() {15, 0, 7, &HD0})
                            Done(reply, &HFD, 0, 0)
                            Send(stream, reply, packetSize)
                            packetSize = asked
                            Continue Do
                        Case &H3 ' RPC
                            Rpc(message, reply)
                        ' SQL Server also takes SQL batches and attention packets. Here any such
                        ' packet throws an IOException, which the Catch below turns into a closed
                        ' connection.
                        Case Else
                            Throw New IOException("TDS packet type " & type & " is not spoken here")
                    End Select
                    Send(stream, reply, packetSize)
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' A message's data, from one or more packets; Nothing once the client has gone.
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(stream, data) Then Return Nothing
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim n = stream.Read(buffer, read, buffer.Length - read)
            If n = 0 Then Return False
            read += n
        End While
        Return True
    End Function

    ' Sends the tokens written to reply, split into packets of the client's size.
    Private Sub Send(ByVal stream As Stream, ByVal reply As BinaryWriter, ByVal packetSize As Integer)
        Dim data = DirectCast(reply.BaseStream, MemoryStream).ToArray()
        Dim offset = 0, id = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - offset)
            Dim last = offset + n = data.Length
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id And &HFF), 0}, 0, 8)
            stream.Write(data, offset, n)
            offset += n
            id += 1
        Loop Until offset = data.Length
    End Sub

    ' A B_VARCHAR: its length in characters, then UTF-16.
    Private Function BVarChar(ByVal s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Private Sub EnvChange(ByVal reply As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        reply.Write(CByte(&HE3))
        reply.Write(CUShort(1 + newValue.Length + oldValue.Length))
        reply.Write(type)
        reply.Write(newValue)
        reply.Write(oldValue)
    End Sub

    Private Sub Done(ByVal reply As BinaryWriter, ByVal token As Byte, ByVal status As UShort, ByVal count As Long)
        reply.Write(token)
        reply.Write(status)
        reply.Write(CUShort(0))
        reply.Write(count)
    End Sub

    ' An RPC request: the procedure's name and its parameters, answered with its result set.
    Private Sub Rpc(ByVal m As Byte(), ByVal reply As BinaryWriter)
        Dim pos = BitConverter.ToInt32(m, 0) ' past ALL_HEADERS
        Dim nameLength = BitConverter.ToUInt16(m, pos)
        Dim procedure = Encoding.Unicode.GetString(m, pos + 2, nameLength * 2)
        pos += 4 + nameLength * 2
        Dim p As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        While pos < m.Length
            Dim name = Encoding.Unicode.GetString(m, pos + 1, m(pos) * 2)
            pos += 2 + m(pos) * 2
            p(name) = ReadValue(m, pos)
        End While

        Dim columns As String(), rows As List(Of String())
        SyncLock Tables
            ' Each call reads the whole text file and writes it back under one lock, so calls run
            ' strictly one after another. SQL Server keeps its tables in its own database files
            ' instead.
            Dim data = If(File.Exists(DataFile), File.ReadAllLines(DataFile), Array.Empty(Of String)()).Select(Function(line) line.Split(ControlChars.Tab)).ToList()
            Dim result = Execute(procedure, p, data)
            columns = result.Columns
            rows = result.Rows
            File.WriteAllLines(DataFile, data.Select(Function(row) String.Join(ControlChars.Tab, row)))
        End SyncLock
        If rows Is Nothing Then
            Dim text = String.Format("Could not find stored procedure '{0}'.", procedure)
            Dim server = BVarChar("SqlServer")
            reply.Write(CByte(&HAA))
            reply.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + server.Length + 1 + 4))
            reply.Write(2812)
            reply.Write(New Byte() {62, 16})
            reply.Write(CUShort(text.Length))
            reply.Write(text.ToCharArray())
            reply.Write(server)
            reply.Write(CByte(0))
            reply.Write(1)
            Done(reply, &HFE, 2, 0)
            Return
        End If
        If columns IsNot Nothing Then
            reply.Write(CByte(&H81))
            reply.Write(CUShort(columns.Length))
            For Each column In columns
                Dim type = column.Split(" "c)(1)
                reply.Write(0)
                reply.Write(CUShort(1)) ' nullable
                Select Case type
                    Case "nvarchar" : reply.Write(CByte(&HE7)) : reply.Write(CUShort(8000)) : reply.Write(Collation)
                    Case "varbinary" : reply.Write(CByte(&HA5)) : reply.Write(CUShort(8000))
                    Case Else : reply.Write(CByte(&H26)) : reply.Write(Size(type))
                End Select
                reply.Write(BVarChar(column.Split(" "c)(0)))
            Next
            For Each row In rows
                reply.Write(CByte(&HD1))
                For i = 0 To columns.Length - 1
                    WriteValue(reply, columns(i).Split(" "c)(1), row(i + 1))
                Next
            Next
        End If
        Done(reply, &HFE, If(columns Is Nothing, 0US, &H10US), rows.Count)
    End Sub

    Private Function Size(ByVal type As String) As Byte
        Return CByte(If(type = "bigint", 8, If(type = "int", 4, 2)))
    End Function

    ' A parameter's TYPE_INFO and value, as text the way the data file holds it.
    Private Function ReadValue(ByVal m As Byte(), ByRef pos As Integer) As String
        Dim type = m(pos)
        ' SQL Server accepts many more parameter types. Here any type but INTN, NVARCHAR, VARCHAR
        ' and VARBINARY throws and ends the connection.
        Select Case type
            Case &H26 ' INTN
                Dim length = m(pos + 2)
                pos += 3 + length
                If length = 0 Then Return ""
                Dim value As Long = 0
                For i = length - 1 To 0 Step -1
                    value = (value << 8) Or m(pos - length + i)
                Next
                If length < 8 AndAlso (m(pos - 1) And &H80) <> 0 Then value -= 1L << (8 * length)
                Return value.ToString()
            Case &HE7, &HA7, &HA5 ' NVARCHAR, VARCHAR, VARBINARY
                pos += If(type = &HA5, 3, 8)
                Dim length = BitConverter.ToUInt16(m, pos)
                pos += 2
                If length = &HFFFF Then Return ""
                pos += length
                If type = &HA5 Then Return Convert.ToHexString(m, pos - length, length)
                Dim text = If(type = &HE7, Encoding.Unicode, Encoding.Latin1).GetString(m, pos - length, length)
                ' Tabs and line breaks in text are stored as spaces, since they would split the
                ' file's columns and rows, whereas SQL Server keeps them as sent.
                Return text.Replace(ControlChars.Tab, " "c).Replace(ControlChars.Lf, " "c).Replace(ControlChars.Cr, " "c)
        End Select
        Throw New IOException("parameter type " & type & " is not spoken here")
    End Function

    Private Sub WriteValue(ByVal reply As BinaryWriter, ByVal type As String, ByVal value As String)
        If type = "nvarchar" OrElse type = "varbinary" Then
            Dim bytes = If(type = "nvarchar", Encoding.Unicode.GetBytes(value), Convert.FromHexString(value))
            reply.Write(If(value = "", &HFFFFUS, CUShort(bytes.Length)))
            reply.Write(bytes)
        ElseIf value = "" Then
            reply.Write(CByte(0))
        Else
            reply.Write(Size(type))
            reply.Write(BitConverter.GetBytes(Long.Parse(value)), 0, Size(type))
        End If
    End Sub

    ' Runs a procedure on the tables' rows: its result set's columns (none for an update) and rows,
    ' or no rows for a procedure that isn't known.
    Private Function Execute(ByVal procedure As String, ByVal p As Dictionary(Of String, String), ByVal data As List(Of String())) As (Columns As String(), Rows As List(Of String()))
        Dim table = procedure.Split("_"c)(0)
        If Not Tables.ContainsKey(table) Then Return (Nothing, Nothing)
        Dim columns = Tables(table)
        Dim rows = data.Where(Function(row) row(0) = table).ToList()
        Select Case procedure
            Case "Users_INSERT"
                If Found(rows, 2, p("@Username")).Any() Then Return Scalar(table, "0")
                Return NewRow(data, rows, table, p("@Username"), p("@EMail"), p("@Roles"), "")
            Case "Users_Password_UPDATE"
                Dim user = Found(rows, 1, p("@ID_User")).Where(Function(row) row(5) = p("@OldPassword")).ToList()
                user.ForEach(Sub(row) row(5) = p("@NewPassword"))
                Return (Nothing, user)
            Case "Users_SELECT"
                Return (columns, If(CInt(p("@ID_User")) > 0, Found(rows, 1, p("@ID_User")), Found(rows, 2, p("@Username"))))
            Case "Files_INSERT"
                Return NewRow(data, rows, table, p("@Name"), p("@Extension"), p("@Size"), p("@Password"))
            Case "Files_SELECT"
                Return (columns, If(p("@ID_File") = "0", rows, Found(rows, 1, p("@ID_File"))))
            Case "FileOnlinePasswords_INSERT"
                Return NewRow(data, rows, table, p("@ID_File"), p("@OnlinePassword"), p("@ID_User"))
            Case "FileOnlinePasswords_SELECT"
                Return (columns, Found(rows, 1, p("@ID_FileOnlinePassword")))
        End Select
        Return (Nothing, Nothing)
    End Function

    Private Function Found(ByVal rows As List(Of String()), ByVal column As Integer, ByVal key As String) As List(Of String())
        Return rows.Where(Function(row) String.Equals(row(column), key, StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    ' Adds a row under the next ID, which is the result.
    Private Function NewRow(ByVal data As List(Of String()), ByVal rows As List(Of String()), ByVal table As String, ByVal ParamArray values As String()) As (Columns As String(), Rows As List(Of String()))
        Dim id = (1 + rows.Select(Function(row) Long.Parse(row(1))).DefaultIfEmpty().Max()).ToString()
        data.Add(New String() {table, id}.Concat(values).ToArray())
        Return Scalar(table, id)
    End Function

    ' A result set of one value: an ID of the type of the table's first column.
    Private Function Scalar(ByVal table As String, ByVal id As String) As (Columns As String(), Rows As List(Of String()))
        Return ({"ID " & Tables(table)(0).Split(" "c)(1)}, New List(Of String()) From {New String() {"", id}})
    End Function
End Module
