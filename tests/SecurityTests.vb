Imports System.IO

Public Class SecurityTests
    ''' <summary>
    ''' Points netid rows 501, 502 and 6001 at the test folder, where Launch writes its scripts, so
    ''' module paths read from those rows resolve to files the tests create.
    ''' </summary>
    Public Sub New()
        Database.Open()
        F2Help.ExecuteQuery("update netid set path = '" & Application.StartupPath & "' where srno in (501, 502, 6001)")
    End Sub

    ''' <summary>
    ''' DeleteSetting throws ArgumentException for a section that was never written, so it is
    ''' swallowed and cleanup can name sections a test may not have created.
    ''' </summary>
    Private Shared Sub ForgetRegistry(ByVal ParamArray sections() As String)
        For Each section As String In sections
            Try
                DeleteSetting("SS-CareWorks", section)
            Catch ex As ArgumentException
            End Try
        Next
    End Sub

    <Fact>
    Public Sub SetRightsTakesTheLaunchStringFields()
        ' The launch string is pipe-separated, and its thirteen fields land in order on the
        ' globals checked below.
        Security.SetRights("nurse1|5|2|501|True|False|True|1|2026|2|3|4|extra")
        Assert.Equal({"nurse1", "5", "2", "501", "True", "False", "True", "1", "2026", "2", "3", "4", "extra"},
                     {Gv_Usr_Id, gv_modcd, gv_submodcd, gv_netid, gv_save, gv_delete, gv_print, gv_shft, gv_FinYear, gv_CoCode, gv_DivCode, gv_LocCode, gv_AddExeParameter}.Select(Function(v) CStr(v)).ToArray())
        ' Only two fields are given here, yet submodcd stays 2 and save stays True, so missing
        ' trailing fields keep the values from the previous call.
        Security.SetRights("clerk|7")
        Assert.Equal("clerk 7 2 True", Gv_Usr_Id & " " & gv_modcd & " " & gv_submodcd & " " & gv_save)
        ' CheckRights copies the save, delete and print flags into strSave, strDelete and
        ' strPrint.
        Security.CheckRights()
        Assert.Equal("True False True", strSave & " " & strDelete & " " & strPrint)
    End Sub

    <Fact>
    Public Sub RegistryGivesTheRightsWhenRule592IsSet()
        ' With rule 592 set to 'Y', SetRights takes the user, rights, shift and year from the
        ' registry instead of from the launch string.
        F2Help.ExecuteQuery("insert into rulemst (ruleid, data1) values (592, 'Y')")
        Try
            ' Registry key names are case-insensitive, so all three spellings write under the same
            ' application key.
            SaveSetting("SS-CAREWORKS", "MAIN", "USERID", "regnurse")
            SaveSetting("SS-CareWorks", "MAIN", "Shift", "2")
            SaveSetting("ss-careworks", "fa", "yr", "2025")
            Security.SetReg("regnurse", True, False, True)
            Security.SetRights("ignored|1|1")
            Assert.Equal("regnurse True False True 2 2025", Gv_Usr_Id & " " & gv_save & " " & gv_delete & " " & gv_print & " " & gv_shft & " " & gv_FinYear)
            ' Even after the user is replaced, OpenDatabaseFA restores the registry user and
            ' rights while rule 592 is on.
            Security.SetRights("other")
            Gv_Usr_Id = "other"
            clsCon.OpenDatabaseFA()
            Assert.Equal("regnurse True", Gv_Usr_Id & " " & gv_save)
        Finally
            F2Help.ExecuteQuery("delete from rulemst where ruleid = 592")
            ForgetRegistry("MAIN", "fa", "regnurse")
        End Try
    End Sub

    <Fact>
    Public Sub NoUserLoggedInEndsTheProgram()
        ' Runs in a child process because the code under test ends the program. The missing
        ' "ALIVE" marker shows that execution stopped after the message box.
        Dim output As String = Child.Run("norights")
        Assert.Contains("BOX Access Denied..!: You have not logged in to CAREWORKS - HMIS", output)
        Assert.DoesNotContain("ALIVE", output)
    End Sub

    <Fact>
    Public Sub AccessAndRightsComeFromTheUsersRow()
        Gv_Usr_Id = "nurse1"
        Assert.True(GetAccess(501))
        Assert.False(GetAccess(502))
        Dim s, d, p, a As Boolean
        GetRights(501, s, d, p)
        Assert.Equal("True False True", s & " " & d & " " & p)
        ' This overload reports through its return value whether a rights row exists for module 5,
        ' submodule 2. For an unknown user it returns False and clears the save, delete and print
        ' flags.
        Assert.True(GetRights(5, 2, "nurse1", a, s, d, p))
        Assert.Equal("True True False True", a & " " & s & " " & d & " " & p)
        Assert.False(GetRights(5, 2, "nobody", a, s, d, p))
        Assert.Equal("False False False", s & " " & d & " " & p)
        checkbtn(501, s, "nurse1", p)
        Assert.Equal("True True", s & " " & p)
        checkbtn(501, s, "nobody", p)
        Assert.Equal("False False", s & " " & p)
        Gv_Usr_Id = "nobody"
        Assert.False(GetAccess(501))
    End Sub

    <Fact>
    Public Sub ButtonsFollowTheRights()
        Dim save As New Button, delete As New Button, print As New Button
        ' The lowercase "true" still enables print, so the rights flags are not case-sensitive.
        Security.SetRights("nurse1|5|2|501|True|False|true")
        CheckHospSecurity(Buttons.conSave, save)
        CheckHospSecurity(Buttons.conDelete, delete)
        CheckHospSecurity(Buttons.conPrint, print)
        Assert.Equal("True False True", save.Enabled & " " & delete.Enabled & " " & print.Enabled)
        Try
            ' UserSecurity reads the flags that SetReg stored for the user: 1 is save, 2 is delete
            ' and 3 is print.
            Security.SetReg("nurse1", False, True, False)
            UserSecurity(1, save)
            UserSecurity(2, delete)
            UserSecurity(3, print)
            Assert.Equal("False True False", save.Enabled & " " & delete.Enabled & " " & print.Enabled)
        Finally
            ForgetRegistry("nurse1")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a shell script that echoes its arguments into a .txt file next to it, runs the
    ''' action, then polls 100 times at 50 ms, about five seconds, for non-empty output.
    ''' </summary>
    Private Shared Function Launch(ByVal script As String, ByVal action As Action) As String
        Dim here As String = Application.StartupPath
        ' Removes output left by an earlier run so stale text cannot be read as this run's result.
        File.Delete(Path.Combine(here, script & ".txt"))
        File.WriteAllText(Path.Combine(here, script), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(here, script) & ".txt""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(here, script)).WaitForExit()
        action()
        For i As Integer = 1 To 100
            If File.Exists(Path.Combine(here, script & ".txt")) AndAlso File.ReadAllText(Path.Combine(here, script & ".txt")) <> "" Then Return File.ReadAllText(Path.Combine(here, script & ".txt")).Trim()
            Threading.Thread.Sleep(50)
        Next
        Return "not started"
    End Function

    <Fact>
    Public Sub CheckSecurityStartsTheModuleWithTheRightsString()
        Security.SetRights("nurse1|1|1|1|False|False|False|3|2026|1|1|1")
        Try
            ' The launched string takes the module codes and rights from the user's row (5, 2,
            ' 501, True, False, True). Shift, year and company fields come from the current
            ' globals, and the extra parameter is appended.
            Assert.Equal("nurse1|5|2|501|True|False|True|3|2026|1|1|1|ward=4", Launch("launch.sh", Sub() CheckSecurity(501, "ward=4")))
            Assert.Equal("True", GetSetting("SS-CareWorks", "nurse1", "save", ""))
        Finally
            ForgetRegistry("nurse1")
        End Try
        ' With no arguments, echo writes a lone newline, which is non-empty, so polling stops, and
        ' Trim turns it into "".
        Assert.Equal("", Launch("hotkey.sh", Sub() HotKey()))
        Assert.Equal(Application.StartupPath & "\launch.sh", GetNetIDPath(501))
    End Sub

    <Fact>
    Public Sub CheckSecurityRefusesAnInactiveOrUnknownModule()
        Security.SetRights("nurse1")
        ' Dialogs.Answer collects the message boxes raised inside the block.
        Dim boxes = Dialogs.Answer(Sub()
                                       CheckSecurity(502)
                                       CheckSecurity(999)
                                       Assert.Equal("", GetNetIDPath(999))
                                   End Sub)
        ' One box comes from the inactive 502, one from the unknown 999, and the third from
        ' GetNetIDPath(999).
        Assert.Equal(3, boxes.Count)
        Assert.All(boxes.Take(2), Sub(b) Assert.StartsWith("Module You Have Selected Is Not Active", b.Text))
        Assert.Equal("Record does not exists.", boxes(2).Text)
        ForgetRegistry("nurse1")
    End Sub

    <Fact>
    Public Sub StoreLevelSecurity()
        Dim frm As New Form, combo As New ComboBox, code As New TextBox, name As New TextBox
        ' Code 0 returns the SQL listing the user's stores, run against the pharmacy database.
        Dim sql As String = StrLvlSecurity(frm, 0, combo, Nothing, "nurse1")
        Assert.Equal({"Main Store", "Ward Store"}, F2Help.GetDataset(sql, Databases.Pharma).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("str_dcd"))).ToArray())
        StrLvlSecurity(frm, 3, code, name, "nurse1")
        Assert.Equal("3 Main Store", code.Text & " " & name.Text)
        ' Code 9 matches no store, so the name box is left empty.
        StrLvlSecurity(frm, 9, code, name, "nurse1")
        Assert.Equal("9 ", code.Text & " " & name.Text)
        Gv_Usr_Id = "nurse1"
        ' str_usrid_scrty sets gv_strcd from the user in Gv_Usr_Id.
        str_usrid_scrty()
        Assert.Equal(4, gv_strcd)
    End Sub
End Class
