' Stand-in for the SQL server that /xslct reaches through System.Data.SqlClient: a small TDS
' listener on 127.0.0.1 that checks one user's login and runs each batch on a SQLite file,
' FOLDER/DATABASE.db. Start: dotnet run --project stubs/TdsServer -- PORT USER PASSWORD FOLDER
Module TdsServer
    Private User, Password, Folder As String

    Sub Main(args As String())
        User = args(1) : Password = args(2) : Folder = args(3)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim database As String = Nothing
        Try
            Do
                Dim type As Byte, data As Byte() = ReadMessage(stream, type)
                Dim reply As New BinaryWriter(New MemoryStream(), Encoding.Unicode)
                Select Case type
                    Case &H12
                        reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                    Case &H10
                        Dim name As String = LoginField(data, 40, False)
                        If name <> User OrElse LoginField(data, 44, True) <> Password Then
                            WriteError(reply, 18456, "Login failed for user '" & name & "'.")
                            Send(stream, reply)
                            Exit Do
                        End If
                        ' Any database name is accepted at login, and its file is opened, or
                        ' created, only when a batch runs, whereas SQL Server refuses a login to a
                        ' database that does not exist.
                        database = Path.Combine(Folder, LoginField(data, 68, False) & ".db")
                        reply.Write(New Byte() {&HAD, 28, 0, 1, &H74, 0, 0, 4, 9})
                        reply.Write("TdsServer".ToCharArray())
                        reply.Write(1)
                        WriteDone(reply, 0, 0)
                    Case &H1
                        Dim skip As Integer = BitConverter.ToInt32(data, 0)
                        RunBatch(reply, database, Encoding.Unicode.GetString(data, skip, data.Length - skip))
                    Case Else
                        Continue Do
                End Select
                Send(stream, reply)
            Loop
        Catch ex As IOException
        End Try
        client.Close()
    End Sub

    ' Reads one message, which may span packets.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim data As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            stream.ReadExactly(body)
            data.Write(body)
        Loop Until (header(1) And 1) = 1
        Return data.ToArray()
    End Function

    Private Sub Send(stream As Stream, reply As BinaryWriter)
        Dim data As Byte() = CType(reply.BaseStream, MemoryStream).ToArray()
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Byte = If(offset + size = data.Length, CByte(1), CByte(0))
            stream.Write(New Byte() {4, last, CByte((size + 8) \ 256), CByte((size + 8) Mod 256), 0, 0, 1, 0})
            stream.Write(data, offset, size)
            offset += size
        Loop While offset < data.Length
    End Sub

    ' The text whose offset and length in characters stand at the given place of the login.
    Private Function LoginField(data As Byte(), at As Integer, scrambled As Boolean) As String
        Dim bytes As Byte() = data.AsSpan(BitConverter.ToUInt16(data, at), BitConverter.ToUInt16(data, at + 2) * 2).ToArray()
        If scrambled Then
            For i As Integer = 0 To bytes.Length - 1
                Dim b As Integer = bytes(i) Xor &HA5
                bytes(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
            Next
        End If
        Return Encoding.Unicode.GetString(bytes)
    End Function

    Private Sub RunBatch(reply As BinaryWriter, database As String, sql As String)
        Try
            Using connection As New SqliteConnection("Data Source=" & database), command As SqliteCommand = connection.CreateCommand()
                connection.Open()
                command.CommandText = sql
                Using reader As SqliteDataReader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        WriteDone(reply, &H10, reader.RecordsAffected)
                        Return
                    End If
                    reply.Write(CByte(&H81))
                    reply.Write(CUShort(reader.FieldCount))
                    For i As Integer = 0 To reader.FieldCount - 1
                        ' Every column is described with the same fixed bytes and each value is
                        ' sent as its invariant-culture text, whereas SQL Server sends each column
                        ' in its own type.
                        reply.Write(New Byte() {0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34, CByte(reader.GetName(i).Length)})
                        reply.Write(reader.GetName(i).ToCharArray())
                    Next
                    Dim rows As Long = 0
                    While reader.Read()
                        reply.Write(CByte(&HD1))
                        For i As Integer = 0 To reader.FieldCount - 1
                            Dim value As String = If(reader.IsDBNull(i), Nothing, Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
                            reply.Write(If(value Is Nothing, UShort.MaxValue, CUShort(value.Length * 2)))
                            If value IsNot Nothing Then reply.Write(value.ToCharArray())
                        Next
                        rows += 1
                    End While
                    WriteDone(reply, &H10, rows)
                End Using
            End Using
        Catch ex As SqliteException
            ' A SQLite failure discards the partly written reply and comes back as error 50000
            ' with SQLite's message, whereas SQL Server reports its own error numbers and
            ' messages.
            reply.BaseStream.SetLength(0)
            WriteError(reply, 50000, ex.Message)
        End Try
    End Sub

    Private Sub WriteError(reply As BinaryWriter, number As Integer, message As String)
        reply.Write(CByte(&HAA))
        reply.Write(CUShort(14 + message.Length * 2))
        reply.Write(number)
        reply.Write(New Byte() {1, 16})
        reply.Write(CUShort(message.Length))
        reply.Write(message.ToCharArray())
        reply.Write(New Byte() {0, 0, 1, 0, 0, 0})
        WriteDone(reply, 2, 0)
    End Sub

    Private Sub WriteDone(reply As BinaryWriter, status As Integer, count As Long)
        reply.Write(CByte(&HFD))
        reply.Write(CUShort(status))
        reply.Write(CUShort(0))
        reply.Write(count)
    End Sub
End Module
