''' <summary>
''' These tests run against the database opened in the constructor, which also clears gv_value,
''' gv_text and gv_val so no suffix carries over between tests. errmsg finds title, text and buttons
''' by module and error code, taken from gv_mmodcode and gv_merrcode or from its arguments. It fills
''' extra arguments into the text, appends gv_text and gv_val when gv_value is 1, and stores the
''' answer in gv_response. An unknown code shows gv_text and gv_val instead, or nothing when gv_text
''' is empty. PostError shows the exception and logs it, with NetID details when one is given. Lock
''' and single-instance checks end the process, so they run in child processes.
''' </summary>
Public Class MessageTests
    Public Sub New()
        Database.Open()
        gv_value = 0
        gv_text = ""
        gv_val = ""
    End Sub

    <Fact>
    Public Sub MessagesComeFromTheErrmsgTable()
        gv_mmodcode = 7 : gv_merrcode = 1
        Dim boxes = Dialogs.Answer(Sub() errmsg(), DialogResult.No)
        Assert.Equal("Confirm|Save changes?|YesNo", boxes(0).Title & "|" & boxes(0).Text & "|" & boxes(0).Buttons.ToString())
        Assert.Equal(MsgBoxResult.No, gv_response)
        gv_value = 1 : gv_text = "for bill" : gv_val = 12
        boxes = Dialogs.Answer(Sub() errmsg(7, 1), DialogResult.Yes)
        Assert.Equal("Save changes? for bill 12", boxes(0).Text)
        Assert.Equal(MsgBoxResult.Yes, gv_response)
        gv_value = 0
        boxes = Dialogs.Answer(Sub() errmsg(7, 2, "900", "3"))
        Assert.Equal("Bills|Patient 900 has 3 bills|OK", boxes(0).Title & "|" & boxes(0).Text & "|" & boxes(0).Buttons.ToString())
    End Sub

    <Fact>
    Public Sub MissingMessageFallsBackToTheGivenText()
        gv_text = "Ward is full" : gv_val = 4
        gv_mmodcode = 7 : gv_merrcode = 99
        Dim boxes = Dialogs.Answer(Sub()
                                       errmsg()
                                       errmsg(7, 99)
                                       errmsg(7, 99, "x")
                                   End Sub)
        Assert.Equal({"Ward is full 4", "Ward is full 4", "Ward is full 4"}, boxes.Select(Function(b) b.Text).ToArray())
        Assert.All(boxes, Sub(b) Assert.Equal(GV_PRODUCTNAME, b.Title))
        gv_text = ""
        Assert.Empty(Dialogs.Answer(Sub() errmsg(7, 99)))
    End Sub

    <Fact>
    Public Sub PostErrorLogsWithAndWithoutNetID()
        F2Help.ExecuteQuery("delete from errorlog")
        Dim boxes = Dialogs.Answer(Sub()
                                       PostError(New InvalidOperationException("Ward closed"), 501)
                                       PostError(New InvalidOperationException("No bed"))
                                   End Sub)
        Assert.Equal({"Ward closed", "No bed"}, boxes.Select(Function(b) b.Text).ToArray())
        Dim rows As DataTable = F2Help.GetDataset("select NetID, ModCd, ModDcd, SubModCd, SubModDcd, CompName, ErrDcd, OnDate from errorlog order by NetID desc").Tables(0)
        Assert.Equal("501 5 Nursing 2 Nurse Station", String.Join(" ", rows.Rows(0).ItemArray.Take(5)))
        Assert.Equal(My.Computer.Name, rows.Rows(0)("CompName"))
        Assert.Contains("Ward closed", CStr(rows.Rows(0)("ErrDcd")))
        Assert.True(IsDBNull(rows.Rows(1)("NetID")))
        Assert.Contains("No bed", CStr(rows.Rows(1)("ErrDcd")))
        Assert.Equal(Date.Today, CDate(rows.Rows(1)("OnDate")).Date)
    End Sub

    <Fact>
    Public Sub ExitPromptsAnsweredYesAndNo()
        Dim answers As New List(Of Boolean)
        Dim boxes = Dialogs.Answer(Sub()
                                       answers.Add(ExitProc("x"))
                                       answers.Add(ExitProc("x"))
                                       answers.Add(ExitFormProc("x", Nothing))
                                       answers.Add(ExitFormProc("x", Nothing))
                                   End Sub, DialogResult.Yes, DialogResult.No, DialogResult.Yes, DialogResult.No)
        Assert.Equal({True, False, True, False}, answers.ToArray())
        Assert.Equal("Do you want to exit?", boxes(0).Text)
    End Sub

    <Fact>
    Public Sub ServerDateTimeAndSystemState()
        Assert.Equal(Date.Today, GetDate())
        Assert.Matches("^\d\d:\d\d:\d\d$", GetTime())
        Assert.True(Math.Abs((GetServerDateTime() - Date.Now).TotalMinutes) < 2)
        Assert.Equal(New Date(2026, 12, 14), GetRevDate())
        GetDateFormat()
        Assert.Equal("dd/MM/yyyy DD/MM/YYYY", strDateFormat & " " & strCtrPanelDateFormat)
        Assert.False(ChkSysLock())
        Assert.Equal(New Date(2026, 12, 14), Gv_RevDt)
        Assert.True(ChkPreviousInstance(Nothing))
        Assert.True(Security.cheInstance())
    End Sub

    <Fact>
    Public Sub LockedSystemEndsTheProgram()
        F2Help.ExecuteQuery("update hsp_in_dt set sys_lck = '0'")
        Try
            Dim output As String = Child.Run("syslock")
            Assert.Contains("BOX Lock: System is locked", output)
            Assert.DoesNotContain("ALIVE", output)
        Finally
            F2Help.ExecuteQuery("update hsp_in_dt set sys_lck = '1'")
        End Try
    End Sub

    <Fact>
    Public Sub SecondInstanceIsStopped()
        Dim first As Process = Child.Start("wait 20000", True)
        Try
            Threading.Thread.Sleep(1500)
            Dim output As String = Child.Run("instance")
            Assert.Contains("BOX CAREWORKS - HMIS: Application is already open.", output)
            Assert.Contains("cheInstance False", output)
            output = Child.Run("previous")
            Assert.Contains("BOX CAREWORKS - HMIS: Application is already open.", output)
            Assert.DoesNotContain("ChkPreviousInstance", output)
            F2Help.ExecuteQuery("update rulemst set data1 = 'Y' where ruleid = 102")
            Assert.Contains("ChkPreviousInstance False", Child.Run("previous"))
        Finally
            F2Help.ExecuteQuery("update rulemst set data1 = 'N' where ruleid = 102")
            first.Kill()
        End Try
    End Sub
End Class
