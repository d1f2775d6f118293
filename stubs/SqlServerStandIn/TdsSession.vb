' Part of the SQL Server stand-in (see Program.vb): one client connection, speaking TDS 7.4
' without encryption: pre-login, login with SQL logins, SQL batches and RPC calls.
Imports System.Net.Sockets

Public Class TdsSession

    Private Const PacketSize As Integer = 4096
    Private ReadOnly mClient As TcpClient
    Private ReadOnly mStream As NetworkStream
    Private mOut As New MemoryStream()
    Private mLoginDatabase As String

    Public Property LoginName As String
    Public Property Database As String

    Public Sub New(client As TcpClient)
        mClient = client
        mStream = client.GetStream()
    End Sub

    ''' <summary> Ends the connection from outside (ROLLBACK IMMEDIATE). </summary>
    Public Sub Kill()
        mClient.Close()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte = 0, status As Byte = 0
                Dim message As Byte() = ReadMessage(type, status)
                If message Is Nothing Then Exit Do
                If (status And &H8) <> 0 Then Database = mLoginDatabase ' RESETCONNECTION
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(message) Then Exit Do
                    Case &H1 : Batch(message)
                    Case &H3 : Rpc(message)
                    Case &H6 : WriteDone(&HFD, &H20, 0) : Send() ' attention
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine("Connection closed: " & ex.Message)
        Finally
            Server.EndSession(Me)
            mClient.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim message As New MemoryStream()
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            status = status Or header(1)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim body As Byte() = ReadExactly(length - 8)
            If body Is Nothing Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = mStream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    ''' <summary> Sends the tokens written so far as one tabular result message. </summary>
    Private Sub Send()
        Dim data As Byte() = mOut.ToArray()
        mOut = New MemoryStream()
        Dim offset As Integer = 0, packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = packetId
            Array.Copy(data, offset, packet, 8, size)
            mStream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION = not supported, INSTOPT = instance matches, MARS = off.
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim offset As Integer = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            mOut.WriteByte(tokens(i))
            WriteUShortBE(offset)
            WriteUShortBE(options(i).Length)
            offset += options(i).Length
        Next
        mOut.WriteByte(&HFF)
        For Each o In options
            mOut.Write(o, 0, o.Length)
        Next
        Send()
    End Sub

    Private Function Login(message As Byte()) As Boolean
        Dim user As String = Field(message, 40)
        Dim password As Char() = New Char((BitConverter.ToUInt16(message, 46)) - 1) {}
        Dim ib As Integer = BitConverter.ToUInt16(message, 44)
        For i = 0 To password.Length - 1
            Dim lo As Integer = message(ib + 2 * i) Xor &HA5, hi As Integer = message(ib + 2 * i + 1) Xor &HA5
            lo = ((lo << 4) And &HF0) Or (lo >> 4)
            hi = ((hi << 4) And &HF0) Or (hi >> 4)
            password(i) = ChrW(lo Or (hi << 8))
        Next
        Dim integrated As Boolean = (message(25) And &H80) <> 0
        Dim result As Result = Server.Login(Me, user, New String(password), Field(message, 68), integrated)
        If result.Errors.Count > 0 Then
            WriteErrors(result)
            WriteDone(&HFD, 2, 0)
            Send()
            Return False
        End If
        mLoginDatabase = Database
        WriteEnvChange(1, Database, "master")
        WriteEnvChange(2, "us_english", "")
        ' Collation SQL_Latin1_General_CP1_CI_AS
        Dim collation As Byte() = {9, 4, &HD0, 0, &H34}
        mOut.WriteByte(&HE3)
        WriteUShort(3 + collation.Length)
        mOut.WriteByte(7)
        mOut.WriteByte(CByte(collation.Length))
        mOut.Write(collation, 0, collation.Length)
        mOut.WriteByte(0)
        ' LOGINACK: SQL_TSQL, TDS 7.4, program name and version
        Dim name As String = "Microsoft SQL Server"
        mOut.WriteByte(&HAD)
        WriteUShort(1 + 4 + 1 + name.Length * 2 + 4)
        mOut.WriteByte(1)
        mOut.Write(New Byte() {&H74, 0, 0, 4}, 0, 4)
        WriteBVarchar(name)
        mOut.Write(New Byte() {15, 0, 7, &HD0}, 0, 4)
        WriteEnvChange(4, CStr(PacketSize), CStr(PacketSize))
        WriteDone(&HFD, 0, 0)
        Send()
        Return True
    End Function

    Private Shared Function Field(message As Byte(), at As Integer) As String
        Return Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, at), BitConverter.ToUInt16(message, at + 2) * 2)
    End Function

    Private Shared Function SkipHeaders(message As Byte()) As Integer
        Return CInt(BitConverter.ToUInt32(message, 0))
    End Function

    Private Sub Batch(message As Byte())
        Dim start As Integer = SkipHeaders(message)
        Dim result As Result = Server.Execute(Me, Encoding.Unicode.GetString(message, start, message.Length - start))
        WriteErrors(result)
        If result.Errors.Count > 0 Then
            WriteDone(&HFD, 2, 0)
        Else
            ' No column metadata or rows are ever sent, only errors and one DONE for the whole
            ' batch, whereas SQL Server returns result sets and a DONE for each statement.
            WriteDone(&HFD, If(result.RowCount >= 0, &H10, 0), Math.Max(result.RowCount, 0))
        End If
        Send()
    End Sub

    Private Sub Rpc(message As Byte())
        Dim pos As Integer = SkipHeaders(message)
        Dim nameLength As Integer = BitConverter.ToUInt16(message, pos)
        pos += 2
        Dim result As Result
        If nameLength = &HFFFF Then
            result = New Result()
            result.Fail(2812, "Could not find stored procedure with id " & BitConverter.ToUInt16(message, pos) & ".")
        Else
            Dim name As String = Encoding.Unicode.GetString(message, pos, nameLength * 2)
            pos += nameLength * 2 + 2 ' option flags
            Dim args As New List(Of KeyValuePair(Of String, String))
            result = ReadParameters(message, pos, args)
            If result Is Nothing Then result = Server.CallProcedure(Me, name, args)
        End If
        WriteErrors(result)
        mOut.WriteByte(&H79) ' RETURNSTATUS
        mOut.Write(BitConverter.GetBytes(If(result.Errors.Count > 0, 1, 0)), 0, 4)
        WriteDone(&HFE, If(result.Errors.Count > 0, 2, 0), 0)
        Send()
    End Sub

    ''' <summary> Reads RPC parameters of character types; Nothing when all were read. </summary>
    Private Shared Function ReadParameters(message As Byte(), pos As Integer, args As List(Of KeyValuePair(Of String, String))) As Result
        While pos < message.Length
            Dim nameLength As Integer = message(pos)
            Dim name As String = Encoding.Unicode.GetString(message, pos + 1, nameLength * 2)
            pos += 1 + nameLength * 2 + 1 ' status flags
            Dim type As Byte = message(pos)
            ' Only the four character types tested here are read, whereas SQL Server accepts
            ' parameters of any type; here any other type ends the call with error 8016 before the
            ' procedure runs.
            If type <> &HE7 AndAlso type <> &HEF AndAlso type <> &HA7 AndAlso type <> &HAF Then
                Dim unsupported As New Result()
                unsupported.Fail(8016, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter " & name & ": data type 0x" & type.ToString("X2") & " is not supported here.")
                Return unsupported
            End If
            Dim unicode As Boolean = type = &HE7 OrElse type = &HEF
            Dim maxLength As Integer = BitConverter.ToUInt16(message, pos + 1)
            pos += 1 + 2 + 5 ' type, max length, collation
            Dim value As New MemoryStream()
            Dim isNull As Boolean = False
            If maxLength = &HFFFF Then ' PLP: total length, then chunks up to a zero chunk
                isNull = BitConverter.ToUInt64(message, pos) = &HFFFFFFFFFFFFFFFFUL
                pos += 8
                Do While Not isNull
                    Dim chunk As Integer = CInt(BitConverter.ToUInt32(message, pos))
                    pos += 4
                    If chunk = 0 Then Exit Do
                    value.Write(message, pos, chunk)
                    pos += chunk
                Loop
            Else
                Dim length As Integer = BitConverter.ToUInt16(message, pos)
                pos += 2
                isNull = length = &HFFFF
                If Not isNull Then value.Write(message, pos, length) : pos += length
            End If
            Dim bytes As Byte() = value.ToArray()
            ' Non-Unicode values are decoded with the machine's default encoding, and the
            ' collation sent with the parameter is skipped, whereas SQL Server decodes them by
            ' that collation's code page.
            args.Add(New KeyValuePair(Of String, String)(name,
                If(isNull, Nothing, If(unicode, Encoding.Unicode.GetString(bytes), Encoding.Default.GetString(bytes)))))
        End While
        Return Nothing
    End Function

    Private Sub WriteErrors(result As Result)
        For Each e In result.Errors
            mOut.WriteByte(&HAA)
            WriteUShort(4 + 1 + 1 + 2 + e.Message.Length * 2 + 1 + MachineName.Length * 2 + 1 + 4)
            mOut.Write(BitConverter.GetBytes(e.Number), 0, 4)
            mOut.WriteByte(1)
            mOut.WriteByte(e.Severity)
            WriteUShort(e.Message.Length)
            Dim text As Byte() = Encoding.Unicode.GetBytes(e.Message)
            mOut.Write(text, 0, text.Length)
            WriteBVarchar(MachineName)
            mOut.WriteByte(0)
            mOut.Write(BitConverter.GetBytes(1), 0, 4)
        Next
    End Sub

    Private Sub WriteDone(token As Byte, status As Integer, rowCount As Long)
        mOut.WriteByte(token)
        WriteUShort(status)
        WriteUShort(0)
        mOut.Write(BitConverter.GetBytes(rowCount), 0, 8)
    End Sub

    Private Sub WriteEnvChange(type As Byte, newValue As String, oldValue As String)
        mOut.WriteByte(&HE3)
        WriteUShort(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2)
        mOut.WriteByte(type)
        WriteBVarchar(newValue)
        WriteBVarchar(oldValue)
    End Sub

    Private Sub WriteBVarchar(text As String)
        mOut.WriteByte(CByte(text.Length))
        Dim bytes As Byte() = Encoding.Unicode.GetBytes(text)
        mOut.Write(bytes, 0, bytes.Length)
    End Sub

    Private Sub WriteUShort(value As Integer)
        mOut.Write(BitConverter.GetBytes(CUShort(value)), 0, 2)
    End Sub

    Private Sub WriteUShortBE(value As Integer)
        mOut.WriteByte(CByte(value >> 8))
        mOut.WriteByte(CByte(value And &HFF))
    End Sub

End Class
