''' <summary>
''' Checks the date helpers against text boxes and pickers. ChkDate validates a from/to pair and
''' ChkSingleDate and cheDate check one box, all reporting problems in titled message boxes. GetYMD
''' and GetYMD1 split the time since a date into years, months and days, and SetGSTMinMaxDatesDTP
''' limits two pickers to one side of the GST start. Message boxes are captured through
''' Dialogs.Answer, so each check is compared together with what the user would have been shown.
''' </summary>
Public Class DateFieldTests
    Public Sub New()
        Database.Open()
    End Sub

    ''' <summary>
    ''' Packs the result, each box as title:text and both boxes' final text into one string, so a
    ''' valid pair gives "True", no boxes and both dates unchanged.
    ''' </summary>
    Private Shared Function Check(ByVal from As String, ByVal [to] As String) As String
        Dim fromBox As New TextBox With {.Text = from}, toBox As New TextBox With {.Text = [to]}
        Dim result As Boolean
        Dim boxes = Dialogs.Answer(Sub() result = ChkDate(fromBox, toBox, "Report"))
        Return result & "|" & String.Join(",", boxes.Select(Function(b) b.Title & ":" & b.Text.Trim())) & "|" & fromBox.Text & "|" & toBox.Text
    End Function

    <Fact>
    Public Sub FromAndToDatesAreChecked()
        Assert.Equal("True||01-12-2026|10-12-2026", Check("01-12-2026", "10-12-2026"))
        Assert.Equal("False|Report:From Date cannot be blank||x", Check("", "x"))
        ' A blank To Date is reported and then filled with today's date, an invalid From Date is
        ' cleared with To untouched, and an invalid To Date is cleared.
        Assert.Equal("False|Report:To Date cannot be blank|01-12-2026|" & Date.Today.ToString("dd-MM-yyyy"), Check("01-12-2026", ""))
        Assert.Equal("False|Report:Invalid From Date||10-12-2026", Check("abc", "10-12-2026"))
        Assert.Equal("False|Report:Invalid To Date|01-12-2026|", Check("01-12-2026", "zz"))
        ' When From is later than To, the box carries the product caption as its title rather than
        ' the caller's "Report".
        Assert.Equal("False|CAREWORKS - HMIS:From Date Can Not Be Greater Than To Date|10-12-2026|01-12-2026", Check("10-12-2026", "01-12-2026"))
    End Sub

    <Fact>
    Public Sub SingleDatesAndDateBoxes()
        Dim box As New TextBox
        Dim results As New List(Of Boolean)
        Dim boxes = Dialogs.Answer(Sub()
                                       results.Add(ChkSingleDate(box, "Bill"))
                                       box.Text = "abc"
                                       results.Add(ChkSingleDate(box, "Bill"))
                                       box.Text = "31-02-2026"
                                       cheDate(box)
                                   End Sub)
        ' The boxes appear in order: blank date, invalid date (with its trailing space), and
        ' cheDate's report for day 31 of February, which also clears the box.
        Assert.Equal({"Date cannot be blank", "Invalid Date ", "Invalid date"}, boxes.Select(Function(b) b.Text).ToArray())
        Assert.Equal("", box.Text)
        box.Text = "5/1/2026"
        cheDate(box)
        ' cheDate rewrites "5/1/2026" as dd-MM-yyyy, reading it as day 5 of month 1.
        Assert.Equal("05-01-2026", box.Text)
        Assert.True(ChkSingleDate(box, "Bill"))
        Assert.True(ValidateFromToDate(#1/1/2026#, #1/2/2026#))
    End Sub

    <Fact>
    Public Sub YearsMonthsAndDaysSinceADate()
        ' A date on the 1st of this month twenty years ago gives 20 years, 0 months, and today's
        ' day minus 1 days.
        Dim born As New Date(Date.Today.Year - 20, Date.Today.Month, 1)
        Dim y As New TextBox, m As New TextBox, d As New TextBox
        Assert.Equal(born, GetYMD(born.ToString("dd-MM-yyyy"), y, m, d))
        Assert.Equal("20 0 " & (Date.Today.Day - 1), y.Text & " " & m.Text & " " & d.Text)
        Assert.Equal(New Date(1990, 6, 20), GetYMD("20-06-1990", y, m, d))
        ' A future date and one far in the past both clear all three boxes rather than showing a
        ' negative or huge age.
        For Each cleared As String In {Date.Today.AddDays(3).ToString("dd-MM-yyyy"), "01-01-1800"}
            y.Text = "1"
            GetYMD(cleared, y, m, d)
            Assert.Equal("", y.Text & m.Text & d.Text)
        Next
        Assert.Equal(born, GetYMD1(born, y, m, d))
        Assert.Equal("20 0 " & (Date.Today.Day - 1), y.Text & " " & m.Text & " " & d.Text)
        ' GetYMD1 also makes the three boxes read-only.
        Assert.True(y.ReadOnly AndAlso m.ReadOnly AndAlso d.ReadOnly)
        ' A day later in this month, thirty years ago: the day borrow takes a month, and that a year.
        Dim later As New Date(Date.Today.Year - 30, Date.Today.Month, Math.Min(Date.Today.Day + 1, Date.DaysInMonth(Date.Today.Year - 30, Date.Today.Month)))
        GetYMD1(later, y, m, d)
        ' When the day can move one later, borrowing gives 29 years, 11 months and that month's
        ' days minus 1; on the month's last day it cannot move, so the result is an exact 30
        ' years.
        Assert.Equal(If(later.Day > Date.Today.Day, "29 11 " & (Date.DaysInMonth(later.Year, later.Month) - 1), "30 0 0"), y.Text & " " & m.Text & " " & d.Text)
    End Sub

    <Fact>
    Public Sub GstPeriodsBoundTheDatePickers()
        Using fromPicker As New DateTimePicker, toPicker As New DateTimePicker
            GST.SetGSTMinMaxDatesDTP(GST.GstPeriod.AfterGST, fromPicker, toPicker)
            ' For the period after GST, the To picker cannot go before GST's first day; switching
            ' to the period before caps From at the day before it and returns To to the picker's
            ' lowest date.
            Assert.Equal(New Date(2017, 7, 1), toPicker.MinDate)
            GST.SetGSTMinMaxDatesDTP(GST.GstPeriod.BeforeGST, fromPicker, toPicker)
            Assert.Equal(New Date(2017, 6, 30), fromPicker.MaxDate)
            Assert.Equal(New Date(1753, 1, 1), toPicker.MinDate)
            GST.SetGSTMinMaxDatesDTP(GST.GstPeriod.AfterGST, fromPicker, toPicker)
            ' Switching back to after GST lifts From's maximum to the picker's default maximum
            ' again.
            Assert.Equal(New Date(9998, 12, 30), fromPicker.MaxDate)
        End Using
    End Sub
End Class
