''' <summary>
''' The rows and columns that one SELECT returned.
''' </summary>
Public Class ResultSet
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Types As New List(Of Type)
    Public ReadOnly Rows As New List(Of Object())
End Class

''' <summary>
''' The SQLite database and the stored procedures, which are SQL files. One connection is shared
''' by every client, one request at a time.
''' </summary>
Public Class Database

    Private ReadOnly connection As SqliteConnection
    Private ReadOnly procedures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(databaseFile As String, folder As String)
        If File.Exists(databaseFile) Then File.Delete(databaseFile)
        SqliteConnection.CreateFile(databaseFile)
        connection = New SqliteConnection("Data Source=" & databaseFile & ";Version=3")
        connection.Open()

        Dim none As New List(Of KeyValuePair(Of String, Object))
        Run(File.ReadAllText(Path.Combine(folder, "schema.sql")), none)
        Run(File.ReadAllText(Path.Combine(folder, "seed.sql")), none)

        For Each procedureFile In Directory.GetFiles(Path.Combine(folder, "procedures"), "*.sql")
            procedures(Path.GetFileNameWithoutExtension(procedureFile)) = File.ReadAllText(procedureFile)
        Next
    End Sub

    ''' <summary>
    ''' The SQL of a stored procedure, or Nothing when there is none. "dbo.[Name]" finds "Name".
    ''' </summary>
    Public Function FindProcedure(name As String) As String
        Dim parts = name.Split("."c)
        Dim sql As String = Nothing
        procedures.TryGetValue(parts(parts.Length - 1).Trim("["c, "]"c), sql)
        Return sql
    End Function

    ''' <summary>
    ''' Runs each statement of the text in turn, in one transaction, with every parameter bound by
    ''' name. Each statement that returns columns gives one result set, even with no rows.
    ''' </summary>
    Public Function Run(sql As String, parameters As List(Of KeyValuePair(Of String, Object))) As List(Of ResultSet)
        Dim results As New List(Of ResultSet)
        SyncLock connection
            ' Disposing the transaction without Commit rolls back, so a failed call changes nothing.
            Using transaction = connection.BeginTransaction()
                For Each statement In SplitStatements(sql)
                    Using command As New SqliteCommand(statement, connection, transaction)
                        For Each parameter In parameters
                            command.Parameters.AddWithValue(parameter.Key, parameter.Value)
                        Next
                        Using reader = command.ExecuteReader()
                            If reader.FieldCount > 0 Then results.Add(ReadResultSet(reader))
                        End Using
                    End Using
                Next
                transaction.Commit()
            End Using
        End SyncLock
        Return results
    End Function

    Private Function ReadResultSet(reader As SqliteDataReader) As ResultSet
        Dim result As New ResultSet
        For i = 0 To reader.FieldCount - 1
            result.Names.Add(reader.GetName(i))
            result.Types.Add(reader.GetFieldType(i))
        Next
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            For i = 0 To reader.FieldCount - 1
                values(i) = reader.GetValue(i)
            Next
            result.Rows.Add(values)
        End While

        ' A column with no declared type (an expression) takes the type of its first value.
        For i = 0 To result.Names.Count - 1
            For Each row In result.Rows
                If Not IsDBNull(row(i)) Then
                    result.Types(i) = row(i).GetType()
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Splits SQL text at each semicolon outside quotes, brackets and comments. Comments are
    ''' dropped and empty statements are skipped.
    ''' </summary>
    Public Shared Function SplitStatements(sql As String) As List(Of String)
        Dim statements As New List(Of String)
        Dim current As New StringBuilder
        Dim i = 0
        While i < sql.Length
            Dim c = sql(i)
            Dim rest = sql.Substring(i, Math.Min(2, sql.Length - i))
            If c = "'"c OrElse c = """"c OrElse c = "["c Then
                Dim closing = If(c = "["c, "]"c, c)
                Dim j = sql.IndexOf(closing, i + 1)
                If j < 0 Then j = sql.Length - 1
                current.Append(sql, i, j - i + 1)
                i = j + 1
            ElseIf rest = "--" Then
                Dim j = sql.IndexOf(vbLf, i)
                i = If(j < 0, sql.Length, j)
                current.Append(" ")
            ElseIf rest = "/*" Then
                Dim j = sql.IndexOf("*/", i + 2)
                i = If(j < 0, sql.Length, j + 2)
                current.Append(" ")
            ElseIf c = ";"c Then
                If current.ToString().Trim() <> "" Then statements.Add(current.ToString().Trim())
                current.Clear()
                i += 1
            Else
                current.Append(c)
                i += 1
            End If
        End While
        If current.ToString().Trim() <> "" Then statements.Add(current.ToString().Trim())
        Return statements
    End Function

End Class
