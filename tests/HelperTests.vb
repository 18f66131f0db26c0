''' <summary>
''' Date and time helpers take day-first text: the display form keeps a numeric month with dashes,
''' while the save form spells the month and uses a 12-hour clock. GetDateTime accepts dots, slashes
''' or dashes as separators. FindDelimiter moves text from the front of rest into line near the
''' given width, ending at a space or full stop and cutting mid-word after exactly that width when
''' there is none, so width 5 splits after five letters. The remaining checks cover null
''' substitutes, a procedure call with one ? per parameter and at least one, directory attributes,
''' URL checks and the default printer name.
''' </summary>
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
    Public Sub DayFirstTextBecomesADate()
        Assert.Equal(New Date(2026, 12, 15), GetDateTime("15.12.2026"))
        Assert.Equal(New Date(2025, 2, 28), GetDateTime("28/02/2025"))
        Assert.Equal(New Date(2026, 1, 5), GetDateTime("05-01-2026"))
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
        Dim table As New DataTable
        table.Columns.Add("dcd")
        table.Rows.Add(DBNull.Value)
        table.Rows.Add("Mr.")
        Assert.Equal({"", "Mr."}, table.Rows.Cast(Of DataRow).Select(Function(r) NullChkRtnValue(r("dcd"), modCommonFunction.FieldType.StringType)).ToArray())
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
