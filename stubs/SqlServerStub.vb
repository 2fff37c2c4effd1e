' A stand-in for SQL Server, for running and testing the site on a machine without one. It listens on
' 127.0.0.1:1433, speaks only the part of TDS that the pages' SqlClient calls use (PRELOGIN without
' encryption, any LOGIN7, sp_executesql RPCs with NVARCHAR parameters) and runs each statement with
' its parameters on an in-memory SQLite database loaded from the SQL file named on the command line.
' Every column goes back as NVARCHAR.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module SqlServerStub
    Private ReadOnly Database As New SqliteConnection("Data Source=:memory:")

    Sub Main(args As String())
        Database.Open()
        Using load = Database.CreateCommand()
            load.CommandText = File.ReadAllText(args(0))
            load.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    ''' <summary>
    ''' Answers one connection's messages until the client closes it.
    ''' </summary>
    Private Sub Serve(client As TcpClient)
        Dim stream = client.GetStream()
        Dim packetSize = 4096
        Try
            Do
                Dim type As Byte
                Dim data = ReadMessage(stream, type)
                Dim answer As New BinaryWriter(New MemoryStream, Encoding.Unicode)
                Select Case type
                    Case &H12 ' PRELOGIN: a version, and encryption not supported
                        answer.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' LOGIN7: the collation, LOGINACK for TDS 7.4, DONE
                        packetSize = BitConverter.ToInt32(data, 8)
                        answer.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
                        answer.Write(New Byte() {&HAD, 10, 0, 1, &H74, 0, 0, 4, 0, 16, 0, 0, 0})
                        WriteDone(answer, 0, 0)
                    Case 3 ' RPC
                        Execute(New BinaryReader(New MemoryStream(data), Encoding.Unicode), answer)
                End Select
                Send(stream, CType(answer.BaseStream, MemoryStream).ToArray(), packetSize)
            Loop
        Catch ex As IOException
        End Try
        client.Close()
    End Sub

    ''' <summary>
    ''' Reads the packets of one message, up to the one marked last, and returns their data.
    ''' </summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim data As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body)
            data.Write(body)
        Loop Until (header(1) And 1) = 1
        Return data.ToArray()
    End Function

    ''' <summary>
    ''' Sends a tabular result in packets no larger than the client's packet size.
    ''' </summary>
    Private Sub Send(stream As Stream, data As Byte(), packetSize As Integer)
        Dim offset = 0
        Do
            Dim length = Math.Min(packetSize - 8, data.Length - offset)
            Dim last = If(offset + length = data.Length, 1, 0)
            stream.Write(New Byte() {4, last, (length + 8) >> 8, (length + 8) And 255, 0, 0, 1, 0})
            stream.Write(data, offset, length)
            offset += length
        Loop Until offset = data.Length
    End Sub

    ''' <summary>
    ''' Runs an sp_executesql call: its first parameter is the statement, its second the declarations,
    ''' the rest the values. Answers with COLMETADATA, a ROW for each row and DONE.
    ''' </summary>
    Private Sub Execute(request As BinaryReader, answer As BinaryWriter)
        request.ReadBytes(request.ReadInt32() - 4) ' ALL_HEADERS
        request.ReadBytes(6) ' 0xFFFF, the id of sp_executesql and the option flags
        Dim command = Database.CreateCommand()
        Dim index = 0
        Do While request.BaseStream.Position < request.BaseStream.Length
            Dim name = New String(request.ReadChars(request.ReadByte()))
            request.ReadBytes(9) ' status, NVARCHAR, its maximum length and collation
            Dim length = request.ReadUInt16()
            Dim value As Object = If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(request.ReadBytes(length)))
            If index = 0 Then command.CommandText = value
            If index > 1 Then command.Parameters.AddWithValue(name, value)
            index += 1
        Loop
        SyncLock Database
            Using reader = command.ExecuteReader()
                answer.Write(CByte(&H81))
                answer.Write(CShort(reader.FieldCount))
                For column = 0 To reader.FieldCount - 1
                    answer.Write(0) ' user type
                    answer.Write(CShort(1)) ' nullable
                    answer.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}) ' NVARCHAR(4000), collation
                    answer.Write(CByte(reader.GetName(column).Length))
                    answer.Write(reader.GetName(column).ToCharArray())
                Next
                Dim rows = 0
                Do While reader.Read()
                    answer.Write(CByte(&HD1))
                    For column = 0 To reader.FieldCount - 1
                        If reader.IsDBNull(column) Then
                            answer.Write(UShort.MaxValue)
                        Else
                            Dim text = reader.GetValue(column).ToString()
                            answer.Write(CUShort(text.Length * 2))
                            answer.Write(text.ToCharArray())
                        End If
                    Next
                    rows += 1
                Loop
                WriteDone(answer, &H10, rows)
            End Using
        End SyncLock
    End Sub

    Private Sub WriteDone(answer As BinaryWriter, status As Short, rows As Long)
        answer.Write(CByte(&HFD))
        answer.Write(status)
        answer.Write(CShort(0))
        answer.Write(rows)
    End Sub
End Module
