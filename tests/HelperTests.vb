Imports System.Globalization

Public Class HelperTests
    <Fact>
    Public Sub DatesAndTimesTakenAsText()
        Assert.Equal("15-12-2026", DateDisplay("15/12/2026"))
        Assert.Equal("15-Dec-2026", DateSave("15/12/2026"))
        Assert.Equal("15-Dec-2026 02:45:10 PM", DateTimeSave("15/12/2026 14:45:10"))
        Assert.Equal("14:45:10", TimeDisplay("14:45:10"))
        Assert.Equal("02:45:10 PM", TimeSave("14:45:10"))
    End Sub

    <Fact>
    Public Sub DayFirstTextBecomesADateOnAMonthFirstSystem()
        ' GetDateTime hands CDate the month first, as a month-first system reads it.
        Dim culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Try
            Assert.Equal(New Date(2026, 12, 15), GetDateTime("15-12-2026"))
            Assert.Equal(New Date(2026, 1, 5), GetDateTime("05.01.2026"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub LinesAreCutAtADelimiter()
        Dim line As String = "", rest As String = "Take two tablets daily"
        FindDelimiter(line, rest, 10)
        Assert.Equal("Take two |tablets daily", line & "|" & rest)
        rest = "Take two. tablets"
        FindDelimiter(line, rest, 8)
        Assert.Equal("Take two.|tablets", line & "|" & rest)
        rest = "Paracetamolsyrup"
        FindDelimiter(line, rest, 5)
        Assert.Equal("Parac|etamolsyrup", line & "|" & rest)
    End Sub

    <Fact>
    Public Sub TextAndSystemHelpers()
        Assert.Equal({"d", "x", "0"}, {ChkIsnull(DBNull.Value, "d"), ChkIsnull("x", "d"), CStr(ChkIsnull(Nothing, 0))})
        Dim column As New DataColumn("x")
        Assert.Same(column, NullChkRtnValue(column, modCommonFunction.FieldType.StringType))
        Dim query As String = ""
        GenerateProcString(query, "GetPatient", 3)
        Assert.Equal(" {call GetPatient(?, ?, ?) }", query)
        GenerateProcString(query, "GetPatient", 0)
        Assert.Equal(" {call GetPatient(?) }", query)
        Assert.True(GetDirectoryAttributes(Application.StartupPath).HasFlag(IO.FileAttributes.Directory))
        Assert.True(IsValidURL("http://ward.example/chart?id=1", UriKind.Absolute))
        Assert.False(IsValidURL("not a url", UriKind.Absolute))
        Dim printer As String = SetDefaPrinter()
        Assert.True(printer = "" OrElse Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String).Contains(printer))
    End Sub
End Class
