''' <summary>
''' Builds the token stream of one reply message of the TDS protocol.
''' </summary>
Public Class TdsReply

    Public Const TokenDone As Byte = &HFD
    Public Const TokenDoneProc As Byte = &HFE
    Public Const TokenDoneInProc As Byte = &HFF

    Public Const DoneMore As Short = &H1
    Public Const DoneError As Short = &H2
    Public Const DoneCount As Short = &H10
    Public Const DoneAttention As Short = &H20

    ' SQL_Latin1_General_CP1_CI_AS: code page 1252.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly FirstDay As New DateTime(1900, 1, 1)

    Private Enum ColumnType
        Int
        BigInt
        Float
        DateTime
        Binary
        Text
    End Enum

    Private ReadOnly buffer As New MemoryStream
    Private ReadOnly writer As New BinaryWriter(buffer)

    Public Function ToArray() As Byte()
        writer.Flush()
        Return buffer.ToArray()
    End Function

    Public Sub Bytes(ParamArray values As Byte())
        writer.Write(values)
    End Sub

    ''' <summary>
    ''' The answer to LOGIN7: collation, LOGINACK, packet size and DONE.
    ''' </summary>
    Public Sub Login(packetSize As Integer)
        Bytes(&HE3, &H8, &H0, &H7, &H5)
        Bytes(Collation)
        Bytes(&H0)

        Bytes(&HAD, &H32, &H0, &H1, &H74, &H0, &H0, &H4)
        BVarChar("Microsoft SQL Server")
        Bytes(&HB, &H0, &H8, &H34)

        Dim size = packetSize.ToString()
        Bytes(&HE3)
        writer.Write(CUShort(3 + 4 * size.Length))
        Bytes(&H4)
        BVarChar(size)
        BVarChar(size)

        Done(TokenDone, 0, 0, 0)
    End Sub

    Public Sub Done(token As Byte, status As Short, command As Short, count As Long)
        Bytes(token)
        writer.Write(status)
        writer.Write(command)
        writer.Write(count)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        Bytes(&H79)
        writer.Write(value)
    End Sub

    Public Sub [Error](number As Integer, state As Byte, message As String, procedure As String)
        Const server As String = "SqlServerStandIn"
        Bytes(&HAA)
        ' The class byte is always 16 and the line number always 1, whereas SQL Server reports
        ' each error's own severity and line.
        writer.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + procedure.Length * 2 + 4))
        writer.Write(number)
        Bytes(state, 16)
        writer.Write(CUShort(message.Length))
        writer.Write(Encoding.Unicode.GetBytes(message))
        BVarChar(server)
        BVarChar(procedure)
        writer.Write(1)
    End Sub

    ''' <summary>
    ''' COLMETADATA and one ROW per row. Every column is nullable.
    ''' </summary>
    Public Sub Rows(result As ResultSet)
        Dim types(result.Names.Count - 1) As ColumnType
        Bytes(&H81)
        writer.Write(CUShort(result.Names.Count))
        For i = 0 To result.Names.Count - 1
            types(i) = ColumnTypeOf(result.Types(i))
            writer.Write(0)
            writer.Write(CUShort(1))
            ' Short and Decimal columns go out as int and float, and every unmatched type as
            ' nvarchar(max) text, whereas SQL Server sends each column's declared type; a client
            ' reading such a column here gets an Int32, Double or String.
            Select Case types(i)
                Case ColumnType.Int : Bytes(&H26, 4)
                Case ColumnType.BigInt : Bytes(&H26, 8)
                Case ColumnType.Float : Bytes(&H6D, 8)
                Case ColumnType.DateTime : Bytes(&H6F, 8)
                Case ColumnType.Binary : Bytes(&HA5, &HFF, &HFF)
                Case ColumnType.Text
                    Bytes(&HE7, &HFF, &HFF)
                    Bytes(Collation)
            End Select
            BVarChar(result.Names(i))
        Next

        For Each row In result.Rows
            Bytes(&HD1)
            For i = 0 To row.Length - 1
                Value(types(i), row(i))
            Next
        Next
    End Sub

    Private Shared Function ColumnTypeOf(type As Type) As ColumnType
        If type Is GetType(Integer) OrElse type Is GetType(Short) Then Return ColumnType.Int
        If type Is GetType(Long) Then Return ColumnType.BigInt
        If type Is GetType(Double) OrElse type Is GetType(Single) OrElse type Is GetType(Decimal) Then Return ColumnType.Float
        If type Is GetType(Date) Then Return ColumnType.DateTime
        If type Is GetType(Byte()) Then Return ColumnType.Binary
        Return ColumnType.Text
    End Function

    Private Sub Value(type As ColumnType, item As Object)
        If IsDBNull(item) Then
            If type = ColumnType.Binary OrElse type = ColumnType.Text Then
                writer.Write(-1L)
            Else
                Bytes(0)
            End If
            Return
        End If

        Select Case type
            Case ColumnType.Int
                Bytes(4)
                writer.Write(Convert.ToInt32(item))
            Case ColumnType.BigInt
                Bytes(8)
                writer.Write(Convert.ToInt64(item))
            Case ColumnType.Float
                Bytes(8)
                writer.Write(Convert.ToDouble(item))
            Case ColumnType.DateTime
                ' Days since 1900-01-01 and three-hundredths of a second since midnight.
                Dim moment = Convert.ToDateTime(item)
                Dim days = (moment.Date - FirstDay).Days
                Dim ticks = CInt(Math.Round(moment.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 300 * 86400 Then
                    days += 1
                    ticks = 0
                End If
                Bytes(8)
                writer.Write(days)
                writer.Write(ticks)
            Case ColumnType.Binary
                Plp(CType(item, Byte()))
            Case ColumnType.Text
                Plp(Encoding.Unicode.GetBytes(Convert.ToString(item, Globalization.CultureInfo.InvariantCulture)))
        End Select
    End Sub

    ' A (max) value: total length, one chunk, then the zero terminator.
    Private Sub Plp(data As Byte())
        writer.Write(CLng(data.Length))
        If data.Length > 0 Then
            writer.Write(data.Length)
            writer.Write(data)
        End If
        writer.Write(0)
    End Sub

    Private Sub BVarChar(text As String)
        Bytes(CByte(text.Length))
        writer.Write(Encoding.Unicode.GetBytes(text))
    End Sub

End Class
