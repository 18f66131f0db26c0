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
        End Select
        Console.Out.Flush()
    End Sub

    ''' <summary>
    ''' Runs a scenario in a child process and returns what it printed.
    ''' </summary>
    Public Function Run(ByVal ParamArray args() As String) As String
        Dim info As New ProcessStartInfo("mono", """" & Reflection.Assembly.GetExecutingAssembly().Location & """ " & String.Join(" ", args))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            Dim errors = p.StandardError.ReadToEndAsync()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function
End Module
