' Stands in for SQL Server: starts the TDS listener on 127.0.0.1 at the port given as the first
' argument and serves until it is stopped.
Module Program

    Sub Main(ByVal args() As String)
        Dim port As Integer = New TdsServer().Start(CInt(args(0)))
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & port)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
