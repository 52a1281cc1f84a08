' The tests share one window system and one database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the SQL Server stand-in once, in this process, on a free loopback port, and opens
' connections to it.
Friend Module Db

    Private ReadOnly mPort As New Lazy(Of Integer)(Function() New SqlServer.TdsServer().Start(0))

    Public Function Open() As SqlConnection
        Dim c As New SqlConnection("Data Source=127.0.0.1," & mPort.Value & ";User ID=sa;Password=sa")
        c.Open()
        Return c
    End Function

    ' Runs sql with args as @p0, @p1, ... and returns the first value.
    Public Function Scalar(ByVal c As SqlConnection, ByVal sql As String, ParamArray args() As Object) As Object
        Dim cmd As New SqlCommand(sql, c)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, args(i))
        Next
        Return cmd.ExecuteScalar()
    End Function

End Module
