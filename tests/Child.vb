''' <summary>
''' The tests' child program: paths that end the process (Process.Kill), the Oracle branch and
''' second instances run here, never in the runner. It opens the database as a module program does,
''' runs one scenario, and prints its message boxes and results.
''' </summary>
Public Module Child
    Public Sub Main(ByVal args() As String)
        Dialogs.Echo = True
        clsCon.OpenDatabase()
        Dialogs.Answer(Sub() Scenario(args))
    End Sub

    Private Sub Scenario(ByVal args() As String)
        Select Case args(0)
            Case "oracle"
                Try
                    clsCon.OpenDatabaseLIS()
                Catch ex As Exception
                End Try
                Console.WriteLine(TypeName(cnnLIS) & " " & DbType)
            Case "norights"
                Security.SetRights("")
                Security.CheckRights()
                Console.WriteLine("ALIVE")
            Case "syslock"
                ChkSysLock()
                Console.WriteLine("ALIVE")
            Case "wait"
                Threading.Thread.Sleep(CInt(args(1)))
            Case "previous"
                Console.WriteLine("ChkPreviousInstance " & ChkPreviousInstance(Nothing))
            Case "instance"
                Console.WriteLine("cheInstance " & cheInstance())
        End Select
        Console.Out.Flush()
    End Sub

    ''' <summary>
    ''' Starts a scenario in a child process. The runtime runs under the program's own name, as
    ''' Mono names other processes after their executable: two children are two instances.
    ''' </summary>
    Public Function Start(ByVal args As String, Optional ByVal redirect As Boolean = False) As Process
        Dim program As String = Reflection.Assembly.GetExecutingAssembly().Location
        Dim runtime As String = IO.Path.ChangeExtension(program, Nothing)
        If Not IO.File.Exists(runtime) Then IO.File.Copy(Process.GetCurrentProcess().MainModule.FileName, runtime)
        Return Process.Start(New ProcessStartInfo(runtime, """" & program & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = redirect, .RedirectStandardError = redirect})
    End Function

    ''' <summary>
    ''' Runs a scenario in a child process and returns what it printed.
    ''' </summary>
    Public Function Run(ByVal ParamArray args() As String) As String
        Using p As Process = Start(String.Join(" ", args), True)
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function
End Module
