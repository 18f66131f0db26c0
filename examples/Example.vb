Imports SqlServerStandIn

''' <summary>
''' A module program's first steps: open the hospital database from CareWorks.sys, take the user's
''' rights from the launch string, then look up a service rate and say it in words.
''' </summary>
Module Example
    Sub Main()
        Dim here As String = Application.StartupPath
        Dim server As New TdsServer(0, "cwuser", "cw pass", Path.Combine(here, "example.db"), Path.Combine(here, "schema.sql"), Path.Combine(here, "exampledata.sql"))
        File.WriteAllText(Path.Combine(here, "CareWorks.sys"), New Rijndael().Encrypt("Data Source=127.0.0.1," & server.Port & ";Initial Catalog=hospital;User ID=cwuser;Password=cw pass"))

        clsCon.OpenDatabase()
        Security.SetRights("nurse1|5|2|501|True|False|True|1|2026")
        Dim rate, minRate, maxRate As Double
        If calRate(0, 10, 101, 1, "", rate, minRate, maxRate) Then
            Console.WriteLine("No rate: " & ErrMsg1)
        Else
            strCurr = setCurrency()
            Console.WriteLine("User " & Security.Gv_Usr_Id & ", service 101: rate " & rate.ToString("0.00") & " (" & minRate & " to " & maxRate & ")")
            Console.WriteLine(CONVERT_TOWORD(rate).Trim())
        End If
        clsCon.CloseConnections()
        server.Stop()
    End Sub
End Module
