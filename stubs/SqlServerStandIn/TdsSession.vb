''' <summary>
''' One client connection: reads each request message and sends its reply in the TDS protocol.
''' Any login is accepted.
''' </summary>
Public Class TdsSession

    Private Const SqlBatch As Byte = &H1
    Private Const Rpc As Byte = &H3
    Private Const Attention As Byte = &H6
    Private Const Login7 As Byte = &H10
    Private Const PreLogin As Byte = &H12

    ' VERSION 11.0.2100, ENCRYPTION 0x02 (not supported), INSTOPT 0, THREADID empty, MARS 0.
    Private Shared ReadOnly PreLoginReply As Byte() = {
        &H0, &H0, &H1A, &H0, &H6, &H1, &H0, &H20, &H0, &H1, &H2, &H0, &H21, &H0, &H1, &H3, &H0, &H22, &H0, &H0,
        &H4, &H0, &H22, &H0, &H1, &HFF, &HB, &H0, &H8, &H34, &H0, &H0, &H2, &H0, &H0}

    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly FirstDay As New DateTime(1900, 1, 1)

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly db As Database
    Private packetSize As Integer = 4096

    Public Sub New(client As TcpClient, db As Database)
        Me.client = client
        ' Without NoDelay each reply waits for the client's delayed ACK (about 40 ms).
        client.NoDelay = True
        Me.stream = client.GetStream()
        Me.db = db
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim message = ReadMessage(type)
                If message Is Nothing Then Exit Do

                Dim reply As New TdsReply
                Select Case type
                    Case PreLogin
                        reply.Bytes(PreLoginReply)
                    Case Login7
                        ' The packet size the client asks for is taken unchanged; nothing else in
                        ' the LOGIN7 message, such as user or database, is read.
                        packetSize = BitConverter.ToInt32(message, 8)
                        reply.Login(packetSize)
                    Case SqlBatch
                        reply = AnswerBatch(message)
                    Case Rpc
                        reply = AnswerRpc(message)
                    Case Attention
                        reply.Done(TdsReply.TokenDone, TdsReply.DoneAttention, 0, 0)
                    Case Else
                        ' Other request types, such as transaction manager requests, get error
                        ' 50000, where SQL Server would serve them.
                        reply = ErrorReply(50000, 1, "Request type " & type & " is not supported.", "", TdsReply.TokenDone)
                End Select
                Send(reply.ToArray())
            Loop
        Catch ex As Exception
            If Not TypeOf ex Is IOException Then Console.Error.WriteLine(ex)
        Finally
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' SQL text after ALL_HEADERS, run as sent.
    ''' </summary>
    Private Function AnswerBatch(message As Byte()) As TdsReply
        Try
            Dim headers = BitConverter.ToInt32(message, 0)
            Dim sql = Encoding.Unicode.GetString(message, headers, message.Length - headers)
            Dim reply As New TdsReply
            For Each result In db.Run(sql, New List(Of KeyValuePair(Of String, Object)))
                reply.Rows(result)
                reply.Done(TdsReply.TokenDone, TdsReply.DoneMore Or TdsReply.DoneCount, &HC1, result.Rows.Count)
            Next
            reply.Done(TdsReply.TokenDone, 0, 0, 0)
            Return reply
        Catch ex As Exception
            ' A failure rolls back the whole batch and gives one error 50000 with the exception's
            ' message, whereas SQL Server reports each error's own number and, outside a
            ' transaction, keeps statements that already ran.
            Return ErrorReply(50000, 1, ex.Message, "", TdsReply.TokenDone)
        End Try
    End Function

    ''' <summary>
    ''' A stored procedure call: the procedure's file run with the parameters bound by name.
    ''' sp_executesql runs its first parameter with the parameters after the second.
    ''' </summary>
    Private Function AnswerRpc(message As Byte()) As TdsReply
        Dim request As New MessageReader(message)
        request.Skip(request.ReadInt32() - 4)

        Dim name As String
        Dim nameLength = request.ReadUShort()
        If nameLength = &HFFFF Then
            Dim id = request.ReadUShort()
            ' Only procedure id 10 is mapped; any other id becomes the name "procedure id N" and
            ' is looked up as a procedure file.
            name = If(id = 10, "sp_executesql", "procedure id " & id)
        Else
            name = request.ReadUnicode(nameLength)
        End If
        request.ReadUShort()

        Try
            Dim parameters As New List(Of KeyValuePair(Of String, Object))
            While Not request.AtEnd
                Dim parameterName = request.ReadUnicode(request.ReadByte())
                ' Status flags are skipped, so output parameters get no RETURNVALUE token back,
                ' unlike SQL Server.
                request.ReadByte()
                parameters.Add(New KeyValuePair(Of String, Object)(parameterName, ReadValue(request)))
            End While

            Dim sql As String
            If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                sql = CStr(parameters(0).Value)
                ' The second parameter, the declaration list, is dropped unread; the remaining
                ' ones bind by their own names.
                parameters.RemoveRange(0, Math.Min(2, parameters.Count))
            Else
                sql = db.FindProcedure(name)
            End If
            If sql Is Nothing Then
                Return ErrorReply(2812, 62, "Could not find stored procedure '" & name & "'.", "", TdsReply.TokenDoneProc)
            End If

            Dim reply As New TdsReply
            For Each result In db.Run(sql, parameters)
                reply.Rows(result)
                reply.Done(TdsReply.TokenDoneInProc, TdsReply.DoneMore Or TdsReply.DoneCount, &HC1, result.Rows.Count)
            Next
            ' The return status is always 0, whatever the SQL ran, where SQL Server returns the
            ' procedure's RETURN value.
            reply.ReturnStatus(0)
            reply.Done(TdsReply.TokenDoneProc, 0, &HE0, 0)
            Return reply
        Catch ex As Exception
            Return ErrorReply(50000, 1, ex.Message, name, TdsReply.TokenDoneProc)
        End Try
    End Function

    ''' <summary>
    ''' An ERROR token of class 16, which the client throws as a SqlException, then the final DONE.
    ''' </summary>
    Private Shared Function ErrorReply(number As Integer, state As Byte, message As String, procedure As String, doneToken As Byte) As TdsReply
        Dim reply As New TdsReply
        reply.Error(number, state, message, procedure)
        reply.Done(doneToken, TdsReply.DoneError, If(doneToken = TdsReply.TokenDoneProc, &HE0, 0), 0)
        Return reply
    End Function

    ''' <summary>
    ''' One parameter value: TYPE_INFO, then the value. NULL gives DBNull.
    ''' </summary>
    Private Shared Function ReadValue(request As MessageReader) As Object
        Dim type = request.ReadByte()
        Select Case type
            Case &H26 ' INTN
                request.ReadByte()
                Select Case request.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return request.ReadByte()
                    Case 2 : Return BitConverter.ToInt16(request.ReadBytes(2), 0)
                    Case 4 : Return request.ReadInt32()
                    Case Else : Return request.ReadInt64()
                End Select

            Case &H6F ' DATETIMN
                request.ReadByte()
                Select Case request.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 4 : Return FirstDay.AddDays(request.ReadUShort()).AddMinutes(request.ReadUShort())
                    Case Else : Return FirstDay.AddDays(request.ReadInt32()).AddMilliseconds(Math.Round(request.ReadInt32() * 10 / 3.0))
                End Select

            Case &HA7, &HAF, &HE7, &HEF ' BIGVARCHAR, BIGCHAR, NVARCHAR, NCHAR
                Dim maxLength = request.ReadUShort()
                request.Skip(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = request.ReadPlp()
                Else
                    Dim length = request.ReadUShort()
                    data = If(length = &HFFFF, Nothing, request.ReadBytes(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Ansi).GetString(data)

            Case Else
                ' Types beyond int, datetime and character, such as bit, float or decimal, are
                ' refused, though SQL Server accepts them.
                Throw New NotSupportedException(String.Format("Parameter type 0x{0:X2} is not supported.", type))
        End Select
    End Function

    ''' <summary>
    ''' Reads packets until the one with the EOM bit; Nothing when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExactly(payload) Then Return Nothing
            body.Write(payload, 0, payload.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(data As Byte()) As Boolean
        Dim done = 0
        While done < data.Length
            Dim count = stream.Read(data, done, data.Length - done)
            If count = 0 Then Return False
            done += count
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a reply as packets of type 0x04 no larger than the negotiated size.
    ''' </summary>
    Private Sub Send(data As Byte())
        Dim offset = 0
        Dim packetId = 1
        Do
            Dim size = Math.Min(packetSize - 8, data.Length - offset)
            Dim last = offset + size = data.Length
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((size + 8) \ 256), CByte((size + 8) Mod 256), 0, 0, CByte(packetId Mod 256), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId += 1
            If last Then Exit Do
        Loop
    End Sub

End Class

''' <summary>
''' Reads little-endian values from a request message.
''' </summary>
Public Class MessageReader

    Private ReadOnly data As Byte()
    Private position As Integer

    Public Sub New(data As Byte())
        Me.data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return position >= data.Length
        End Get
    End Property

    Public Sub Skip(count As Integer)
        position += count
    End Sub

    Public Function ReadBytes(count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(data, position, result, 0, count)
        position += count
        Return result
    End Function

    Public Function ReadByte() As Byte
        position += 1
        Return data(position - 1)
    End Function

    Public Function ReadUShort() As Integer
        position += 2
        Return BitConverter.ToUInt16(data, position - 2)
    End Function

    Public Function ReadInt32() As Integer
        position += 4
        Return BitConverter.ToInt32(data, position - 4)
    End Function

    Public Function ReadInt64() As Long
        position += 8
        Return BitConverter.ToInt64(data, position - 8)
    End Function

    Public Function ReadUnicode(characters As Integer) As String
        Return Encoding.Unicode.GetString(ReadBytes(characters * 2))
    End Function

    ''' <summary>
    ''' A (max) value: total length (all ones for NULL), then chunks up to a zero length.
    ''' </summary>
    Public Function ReadPlp() As Byte()
        If ReadInt64() = -1 Then Return Nothing
        Dim value As New MemoryStream
        Do
            Dim chunk = ReadInt32()
            If chunk = 0 Then Return value.ToArray()
            value.Write(ReadBytes(chunk), 0, chunk)
        Loop
    End Function

End Class
