Imports System.IO
Imports SqlServerStandIn

''' <summary>
''' Starts the SQL Server stand-in once over the schema and the test data, writes the CareWorks*.sys
''' files beside the runner and opens the module connections as a module program does.
''' </summary>
Public Module Database
    Public Const User As String = "cwuser"
    Public Const Password As String = "cw pass"
    ''' <summary>
    ''' Created once per test process; ConnectionString reads its port, so Open must have run before
    ''' any string is built.
    ''' </summary>
    Private _server As TdsServer

    Public Function ConnectionString(ByVal catalog As String, Optional ByVal pwd As String = Password) As String
        ' For catalog "pharma" this gives the local address with the server's port, Initial
        ' Catalog=pharma and the shared test login, with pwd replacing only the password.
        Return "Data Source=127.0.0.1," & _server.Port & ";Initial Catalog=" & catalog & ";User ID=" & User & ";Password=" & pwd
    End Function

    Public Sub WriteSys(ByVal name As String, ByVal plain As String)
        ' The string is Rijndael-encrypted and written with a trailing CRLF into the startup
        ' folder, the same folder the tests move files out of to make the opener fail.
        File.WriteAllText(Path.Combine(Application.StartupPath, name), New Rijndael().Encrypt(plain) & vbCrLf)
    End Sub

    Public Sub Open()
        ' The Nothing check lets every test class constructor call Open, while only the first call
        ' starts the server and writes the files.
        If _server Is Nothing Then
            Dim here As String = Application.StartupPath
            _server = New TdsServer(0, User, Password, Path.Combine(here, "test.db"), Path.Combine(here, "schema.sql"), Path.Combine(here, "testdata.sql"))
            ' The general file and the hospital file both point at the hospital catalog.
            WriteSys("CareWorks.sys", ConnectionString("hospital"))
            WriteSys("CareWorksHospital.sys", ConnectionString("hospital"))
            WriteSys("CareWorksPharma.sys", ConnectionString("pharma"))
            WriteSys("CareWorksFA.sys", ConnectionString("Fa_Ac_main"))
            WriteSys("CareWorksPayroll.sys", ConnectionString("attpaydb"))
            WriteSys("CareWorksLIS.sys", ConnectionString("lis"))
            Reopen()
        End If
    End Sub

    Public Sub Reopen()
        ' Also called after CloseConnections to reopen every module connection; the general
        ' connection is opened last.
        clsCon.OpenDatabaseHospital()
        clsCon.OpenDatabasePharma()
        clsCon.OpenDatabaseFA()
        clsCon.OpenDatabasePayroll()
        clsCon.OpenDatabaseLIS()
        clsCon.OpenDatabase()
    End Sub
End Module
