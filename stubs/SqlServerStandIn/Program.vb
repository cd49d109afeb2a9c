' A stand-in for SQL Server, used because SQL Server cannot run on this machine.
' It speaks enough of the TDS protocol for Mono's System.Data.SqlClient and keeps the data in
' SQLite: SQL batches run as sent, and each stored procedure is the file
' procedures/<Name>.sql, run with the call's parameters bound by name.
'
' Usage: mono SqlServerStandIn.exe [port] [database-file]
' At start the database file is deleted and built again from schema.sql and seed.sql. Once it
' accepts connections the program prints "listening on 127.0.0.1:PORT".

Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 1433)
        Dim databaseFile As String = If(args.Length > 1, args(1), Path.Combine(Path.GetTempPath(), "calificaciones.db"))

        Dim db As New Database(databaseFile, AppDomain.CurrentDomain.BaseDirectory)

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()

        ' Each connection is served on its own thread.
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), db)
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

End Module
