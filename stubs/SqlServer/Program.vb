' Stand-in for Microsoft SQL Server. Runs the T-SQL scripts named on its command line on SQLite,
' then answers on 127.0.0.1:1433 the TDS that System.Data.SqlClient sends: PRELOGIN, LOGIN7 and
' RPC requests (sp_executesql or a procedure by name, NVARCHAR parameters). Every column goes back
' as NVARCHAR. Of T-SQL it translates only N'...' literals, CONVERT(type, value) and CREATE PROCEDURE.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module Program
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    ReadOnly Procedures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Db.Open()
        Db.CreateFunction("CONVERT", Function(type As String, value As Object) ConvertTo(type, value))
        For Each script In args
            For Each batch In Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Prepare(batch, {})?.ExecuteNonQuery()
            Next
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:1433")
        Do
            Dim client = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client))
        Loop
    End Sub

    ' CONVERT(DECIMAL(p,s), value) gives the value with s decimals; any other type, its text.
    Function ConvertTo(type As String, value As Object) As Object
        Dim scale = Regex.Match(type, "^DECIMAL\s*\(\s*\d+\s*,\s*(\d+)", RegexOptions.IgnoreCase)
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return DBNull.Value
        If Not scale.Success Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
        Dim decimals = CInt(scale.Groups(1).Value)
        Return Math.Round(Convert.ToDecimal(value, CultureInfo.InvariantCulture), decimals, MidpointRounding.AwayFromZero).ToString("F" & decimals, CultureInfo.InvariantCulture)
    End Function

    ' Returns the command for a statement, or Nothing for CREATE PROCEDURE, whose body is kept.
    Function Prepare(sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object))) As SqliteCommand
        sql = Regex.Replace(sql, "\bN'", "'")
        sql = Regex.Replace(sql, "\bCONVERT\s*\(\s*(\w+(\s*\([\d\s,]*\))?)\s*,", "CONVERT('$1',", RegexOptions.IgnoreCase)
        Dim procedure = Regex.Match(sql, "\bCREATE\s+PROC(EDURE)?\s+(\w+)[\s\S]*?\bAS\b([\s\S]*)$", RegexOptions.IgnoreCase)
        ' Only the text after the first AS is stored, under the procedure's name, and the
        ' parameter list is dropped. Values then bind by name alone. Creating a name that already
        ' exists silently replaces its body, whereas SQL Server refuses to create a procedure that
        ' exists.
        If procedure.Success Then Procedures(procedure.Groups(2).Value) = procedure.Groups(3).Value
        If procedure.Success OrElse sql.Trim() = "" Then Return Nothing
        Dim command = Db.CreateCommand()
        command.CommandText = sql
        For Each parameter In parameters
            command.Parameters.AddWithValue(parameter.Key, parameter.Value)
        Next
        Return command
    End Function

    Sub Serve(client As TcpClient)
        Try
            Using stream = client.GetStream()
                Do
                    Dim message As New MemoryStream, header(7) As Byte
                    Do
                        stream.ReadExactly(header)
                        Dim body(header(2) * 256 + header(3) - 9) As Byte
                        stream.ReadExactly(body)
                        message.Write(body)
                    Loop Until (header(1) And 1) = 1
                    Dim reply As New MemoryStream, w As New BinaryWriter(reply, Encoding.Unicode)
                    Select Case header(0)
                        Case &H12 ' PRELOGIN: VERSION 15.0.2000, ENCRYPTION not supported
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7: the collation, then LOGINACK for TDS 7.4
                            w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0))
                            Dim name = "SqlServer stand-in"
                            w.Write(CByte(&HAD)) : w.Write(CUShort(10 + name.Length * 2)) : w.Write(New Byte() {1, &H74, 0, 0, 4})
                            w.Write(CByte(name.Length)) : w.Write(name.ToCharArray()) : w.Write(New Byte() {15, 0, 7, &HD0})
                            Done(w, &HFD, 0, 0)
                        Case &H3
                            ' One in-memory connection serves every client, and this lock runs
                            ' their requests one at a time, while SQL Server runs sessions
                            ' concurrently.
                            SyncLock Db
                                Rpc(message.ToArray(), w)
                            End SyncLock
                    End Select
                    Send(stream, reply.ToArray())
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Sub Rpc(message As Byte(), w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.BaseStream.Position = r.ReadInt32() ' past ALL_HEADERS
        Dim nameLength = r.ReadUInt16()
        Dim procedure = If(nameLength = &HFFFF, r.ReadUInt16().ToString(), New String(r.ReadChars(nameLength)))
        r.ReadUInt16() ' option flags
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = New String(r.ReadChars(r.ReadByte()))
            r.ReadBytes(9) ' status, NVARCHAR type, max length, collation
            Dim length = r.ReadUInt16()
            values.Add(New KeyValuePair(Of String, Object)(name, If(length = &HFFFF, DBNull.Value, New String(r.ReadChars(length \ 2)))))
        End While
        ' Every failure here goes back as error 50000, unlike SQL Server, which sends the number
        ' of the specific error. That covers a SQLite parse error, and a procedure name never
        ' created, which throws in the dictionary lookup.
        Try
            ' sp_executesql (id 10) takes the statement, its declarations, then the values.
            Using command = If(procedure = "10", Prepare(values(0).Value, values.Skip(2)), Prepare(Procedures(procedure), values)),
                  reader = command.ExecuteReader()
                Dim count As Long = 0
                If reader.FieldCount > 0 Then
                    w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount))
                    For i = 0 To reader.FieldCount - 1
                        w.Write(0) : w.Write(CUShort(1)) : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
                        w.Write(CByte(reader.GetName(i).Length)) : w.Write(reader.GetName(i).ToCharArray())
                    Next
                End If
                While reader.Read()
                    w.Write(CByte(&HD1))
                    For i = 0 To reader.FieldCount - 1
                        Dim text = If(reader.IsDBNull(i), Nothing, Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
                        w.Write(If(text Is Nothing, CUShort(&HFFFF), CUShort(text.Length * 2)))
                        If text IsNot Nothing Then w.Write(text.ToCharArray())
                    Next
                    count += 1
                End While
                Done(w, &HFF, &H11, count)
            End Using
            Done(w, &HFE, 0, 0)
        Catch ex As Exception
            ' An ERROR token of class 16, which the client raises as a SqlException.
            w.Write(CByte(&HAA)) : w.Write(CUShort(14 + ex.Message.Length * 2)) : w.Write(50000) : w.Write(New Byte() {1, 16})
            w.Write(CUShort(ex.Message.Length)) : w.Write(ex.Message.ToCharArray()) : w.Write(New Byte() {0, 0}) : w.Write(1)
            Done(w, &HFE, 2, 0)
        End Try
    End Sub

    Sub Done(w As BinaryWriter, token As Byte, status As UShort, count As Long)
        w.Write(token) : w.Write(status) : w.Write(CUShort(0)) : w.Write(count)
    End Sub

    ' Sends a reply as tabular result packets of at most 4096 bytes.
    Sub Send(stream As Stream, data As Byte())
        Dim offset = 0, id = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            stream.Write(New Byte() {4, If(offset + size = data.Length, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, id And 255, 0})
            stream.Write(data, offset, size)
            offset += size : id += 1
        Loop Until offset = data.Length
    End Sub
End Module
