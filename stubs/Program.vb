Namespace SqlServerStandIn
    ''' <summary>
    ''' Starts the SQL Server stand-in by hand: Stubs.exe PORT USER PASSWORD DATABASEFILE [SCRIPT...]
    ''' </summary>
    Public Module Program
        Public Sub Main(ByVal args() As String)
            Dim scripts(args.Length - 5) As String
            Array.Copy(args, 4, scripts, 0, scripts.Length)
            Dim server As New TdsServer(CInt(args(0)), args(1), args(2), args(3), scripts)
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & server.Port)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Sub
    End Module
End Namespace
