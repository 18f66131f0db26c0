Imports System.IO
Imports System.Data.SqlClient

Public Class DataAccessTests
    ''' <summary>
    ''' Every test shares the server and connections set up once by Database.Open, so the
    ''' constructor only makes sure they exist.
    ''' </summary>
    Public Sub New()
        Database.Open()
    End Sub

    <Fact>
    Public Sub ModuleConnectionsOpenFromTheirSysFiles()
        ' All six module connections, including cnn, which Reopen opens last, must be
        ' SqlConnections that are already open.
        For Each connection As Object In {cnn, cnnHospital, cnnPharma, cnnFA, cnnPayroll, cnnLIS}
            Assert.IsType(Of SqlConnection)(connection)
            Assert.Equal(ConnectionState.Open, connection.State)
        Next
        Assert.Equal(DatabaseType.eSqlServer, CType(DbType, DatabaseType))
        clsCon.OpenDatabasePharma()
        ' CrystalConnect is expected to equal the plain pharma string written into the pharma .sys
        ' file after OpenDatabasePharma runs.
        Assert.Equal(Database.ConnectionString("pharma"), New clsCon().CrystalConnect)
        ' With a group and a code, GetDcd returns the code's description, here "Male" for code M
        ' in group SEX.
        Assert.Equal("Male", GetDcd("SEX", "M"))
    End Sub

    <Fact>
    Public Sub WrongPasswordFailsWithTheServersMessage()
        Try
            ' The LIS file is rewritten with a wrong password, and the Finally block restores it
            ' and reopens, so later tests still find cnnLIS open.
            Database.WriteSys("CareWorksLIS.sys", Database.ConnectionString("lis", "wrong"))
            Dim ex = Assert.Throws(Of SqlException)(Sub() clsCon.OpenDatabaseLIS())
            Assert.Contains("Login failed for user 'cwuser'", ex.Message)
        Finally
            Database.WriteSys("CareWorksLIS.sys", Database.ConnectionString("lis"))
            clsCon.OpenDatabaseLIS()
        End Try
    End Sub

    <Fact>
    Public Sub MissingSysFileShowsItsBox()
        Dim sys As String = Path.Combine(Application.StartupPath, "CareWorksFA.sys")
        ' With the FA file moved aside, the opener reports its absence in a single message box
        ' instead of throwing, and moving the file back and reopening restores the shared state.
        File.Move(sys, sys & ".away")
        Try
            Dim boxes = Dialogs.Answer(Sub() clsCon.OpenDatabaseFA())
            Assert.Equal("CareWorksFA.sys is not present in the application server", boxes.Single().Text)
        Finally
            File.Move(sys & ".away", sys)
            clsCon.OpenDatabaseFA()
        End Try
    End Sub

    <Fact>
    Public Sub StringWithoutInitialCatalogTakesTheOracleBranch()
        Try
            ' A string without "Initial Catalog" sends the opener to its Oracle branch, run in a
            ' child process whose printed output must be "OracleConnection 1".
            Database.WriteSys("CareWorksLIS.sys", "Data Source=ORCL;User Id=cw;Password=pw")
            Assert.Equal("OracleConnection 1", Child.Run("oracle").Trim())
        Finally
            Database.WriteSys("CareWorksLIS.sys", Database.ConnectionString("lis"))
        End Try
    End Sub

    <Fact>
    Public Sub CloseConnectionsClosesThemAll()
        Try
            clsCon.CloseConnections()
            For Each connection As Object In {cnn, cnnHospital, cnnPharma, cnnFA, cnnPayroll, cnnLIS}
                Assert.Equal(ConnectionState.Closed, connection.State)
            Next
        Finally
            ' Reopen restores every connection for the following tests, whether or not the close
            ' assertions passed.
            Database.Reopen()
        End Try
    End Sub

    <Fact>
    Public Sub PlainSqlRunsOnEveryModuleConnection()
        ' The same SQL runs on each module database: the three-part hospital..codedtl name reaches
        ' hospital from any of them, while the unqualified codedtl must exist in each.
        For Each db As Databases In {Databases.Hospital, Databases.Pharma, Databases.Fa_Ac_Main, Databases.Attpaydb, Databases.LIS}
            Assert.Equal("Female", F2Help.GetDataset("select codedesc from hospital..codedtl where code = 'F'", db).Tables(0).Rows(0)(0))
            ' GetDataReader leaves its reader in the shared dr variable, which is closed through
            ' CloseDataReader before the next command uses that connection.
            F2Help.GetDataReader("select codedesc from codedtl where code = 'M'", db)
            Assert.True(dr.Read())
            Assert.Equal("Male", dr(0))
            F2Help.CloseDataReader(dr)
            Dim reader As Object = F2Help.GetDataReaderObj("select count(*) from codedtl where grpcode = 'SEX'", db)
            Assert.True(reader.Read())
            ' The SEX group holds two rows, M and F, so count(*) returns 2 as a Long.
            Assert.Equal(2L, reader(0))
            F2Help.CloseDataReader(reader)
            ' ExecuteQuery returns the affected row count, which is 1 because exactly one BLOOD
            ' row exists.
            Assert.Equal(1, F2Help.ExecuteQuery("update codedtl set codedesc = 'A positive' where grpcode = 'BLOOD'", db))
        Next
    End Sub

    <Fact>
    Public Sub UpdateDataAdapterWritesBackAddedChangedAndDeletedRows()
        F2Help.ExecuteQuery("insert into cd_dcd values (90, 1, 'one'); insert into cd_dcd values (90, 2, 'two')")
        Dim ds As DataSet = F2Help.GetDataset("select typ, cd, dcd from cd_dcd where typ = 90 order by cd")
        ds.Tables(0).Rows(0)("dcd") = "uno"
        ds.Tables(0).Rows(1).Delete()
        ds.Tables(0).Rows.Add(90, 3, "tres")
        ' A single UpdateDataAdapter call writes back one changed, one deleted and one added row,
        ' leaving cd 1 as "uno", cd 2 removed and cd 3 as "tres".
        Assert.True(F2Help.UpdateDataAdapter(ds))
        Dim now As DataTable = F2Help.GetDataset("select cd, dcd from cd_dcd where typ = 90 order by cd").Tables(0)
        Assert.Equal({"1 uno", "3 tres"}, now.Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)).ToArray())
        F2Help.CloseDataSet(ds)
    End Sub

    <Fact>
    Public Sub PlainSqlJoinsTheSharedTransaction()
        Dim factory As New DBOraFactory
        ' While the "Y" transaction is open, F2Help.ExecuteQuery joins it, so the rollback removes
        ' its insert and GetDcd then finds no row and returns an empty string.
        factory.BeginExecution("Y")
        F2Help.ExecuteQuery("insert into cd_dcd values (91, 1, 'gone')")
        Assert.Equal("gone", GetDcd("dcd", "cd_dcd", "typ = 91"))
        factory.RollBackExecution()
        Assert.Equal("", GetDcd("dcd", "cd_dcd", "typ = 91"))
    End Sub

    <Fact>
    Public Sub BadSqlGivesTheServersMessage()
        ' Invalid SQL surfaces as a SqlException carrying the server's message, which names the
        ' bad column.
        Dim ex = Assert.Throws(Of SqlException)(Function() F2Help.GetDataset("select nosuchcolumn from codedtl"))
        Assert.Contains("nosuchcolumn", ex.Message)
    End Sub
End Class
