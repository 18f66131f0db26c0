Imports CrystalDecisions.CrystalReports.Engine

Public Class ReportTests
    Public Sub New()
        Database.Open()
    End Sub

    ''' <summary>
    ''' This builds one table per database name, all at location dbo.table, so the tests can see
    ''' which tables the log-on helpers change.
    ''' </summary>
    Private Shared Function Report(ByVal ParamArray databases() As String) As ReportDocument
        Dim r As New ReportDocument
        For Each db As String In databases
            Dim t As New Table With {.Location = "dbo.table"}
            t.LogOnInfo.ConnectionInfo.DatabaseName = db
            r.Database.Tables.Add(t)
        Next
        Return r
    End Function

    ''' <summary>
    ''' Server, database, user and password are joined with bars, so an untouched table reads as its
    ''' database name with three bars around it.
    ''' </summary>
    Private Shared Function LogOn(ByVal t As Table) As String
        With t.LogOnInfo.ConnectionInfo
            Return .ServerName & "|" & .DatabaseName & "|" & .UserID & "|" & .Password
        End With
    End Function

    <Fact>
    Public Sub ReportTablesOfTheModulesDatabaseLogOnFromItsSysFile()
        Dim r As ReportDocument = Report("HOSPITAL", "pharma", "hospital")
        ' Tables whose database name is hospital in any case get the full log-on, and the first
        ' name comes back lower-cased. The pharma table is left as built, so after Replace it
        ' reads as three bars.
        SetCrystalConnection(r)
        ' The expected server is the value of the first key=value pair in the test connection
        ' string.
        Dim server As String = Database.ConnectionString("x").Split(";"c)(0).Split("="c)(1)
        Assert.Equal({server & "|hospital|cwuser|cw pass", "||" & "|", server & "|hospital|cwuser|cw pass"}, r.Database.Tables.Select(Function(t) LogOn(t).Replace("pharma", "")).ToArray())
        r = Report("hospital", "pharma")
        ' Only the table of the given database gets the log-on, and the hospital table keeps just
        ' its name.
        SetCrystalConnectionWithLocation(r, Databases.Pharma)
        Assert.Equal({"|hospital||", server & "|pharma|cwuser|cw pass"}, r.Database.Tables.Select(Function(t) LogOn(t)).ToArray())
        ' CloseCrystalConnection takes the document by reference and leaves the variable Nothing.
        CloseCrystalConnection(r)
        Assert.Null(r)
    End Sub

    <Fact>
    Public Sub PayrollReportsLogOnFromThePayrollSysFile()
        Dim server As String = Database.ConnectionString("x").Split(";"c)(0).Split("="c)(1)
        Dim r As ReportDocument = Report("attpaydb")
        SetCrystalConnection(r, Databases.Attpaydb)
        Assert.Equal(server & "|attpaydb|cwuser|cw pass", LogOn(r.Database.Tables(0)))
        r = Report("attpaydb")
        SetCrystalConnectionWithLocation(r, Databases.Attpaydb)
        Assert.Equal(server & "|attpaydb|cwuser|cw pass", LogOn(r.Database.Tables(0)))
    End Sub

    <Fact>
    Public Sub NetIDParametersGiveFormulaValuesAndCopies()
        F2Help.ExecuteQuery("insert into NetIDParam (NetID, ParamID, ParamType, ParamName, ParamDescription, ParamValue1, ParamValue2, ForUserID, modcd, submodcd, Isactive, crtdttm, crtusrid, updtdttm, updtusrid, verno) values " &
                            "(501, 1, 'FormulaField', 'HospName', 'Hospital', 'City Hospital', '', 'all', 5, 2, 1, '2026-01-01 00:00:00', 'admin', '2026-02-01 00:00:00', 'admin', 3), " &
                            "(501, 2, 'FormulaField', 'Footer', 'Footer', 'Get well soon', '', 'all', 5, 2, 1, '2026-01-01 00:00:00', 'admin', '2026-02-01 00:00:00', 'admin', 1), " &
                            "(501, 3, 'PrintOptions', 'NCopies', 'Copies', '3', '', 'all', 5, 2, 1, '2026-01-01 00:00:00', 'admin', '2026-02-01 00:00:00', 'admin', 1), " &
                            "(501, 4, 'FormulaField', 'Note', NULL, NULL, NULL, NULL, NULL, NULL, 1, NULL, NULL, NULL, NULL, NULL)")
        Dim r As New ReportDocument
        For Each name As String In {"HospName", "Footer", "Note"}
            r.DataDefinition.FormulaFields.Add(New FormulaFieldDefinition With {.Name = name})
        Next
        ' Each formula with a matching parameter gets its value in single quotes, and the NULL
        ' value becomes ''.
        SetCrystalNetIDParams(r, 501)
        Assert.Equal({"'City Hospital'", "'Get well soon'", "''"}, r.DataDefinition.FormulaFields.Select(Function(f) f.Text).ToArray())
        Assert.Equal(3, NetIDParamNCopies)
        ' A NetID without parameters sets the copy count back to 1.
        SetCrystalNetIDParams(r, 999)
        Assert.Equal(1, NetIDParamNCopies)
        Dim p As New F2Help.NetIDParam
        p.ReadNetIDParam(501, "FormulaField", "Footer")
        ' verno + 2 gives 3 because the Footer row stores 1. The date part is empty only when
        ' updtdttm matches the inserted update time.
        Assert.Equal("2 Footer Get well soon 5 2 True 3 ", p.ParamID & " " & p.ParamName & " " & p.ParamValue1 & " " & p.modcd & " " & p.submodcd & " " & p.Isactive & " " & (p.verno + 2) & " " & If(p.updtdttm = New Date(2026, 2, 1), "", "?"))
        p.ReadNetIDParam(501, "FormulaField", "Note")
        ' NULL columns read back as an empty description and a zero version.
        Assert.Equal("4 Note  0", p.ParamID & " " & p.ParamName & " " & p.ParamDescription & " " & p.verno)
    End Sub
End Class
