Option Strict Off
Option Explicit On 
Public Module Security
    Public Gv_Usr_Id As String
    Public gv_save As String
    Public gv_delete As String
    Public gv_print As String
    Public gv_shft As Integer
    Public gv_modcd As Integer
    Public gv_submodcd As Integer
    Public gv_netid As Integer
    Public gv_FinYear As Short
    Public strSave As String
    Public strPrint As String
    Public strDelete As String
    ''' <summary>
    ''' Company, division and location codes start at "1" and change only when a settings string
    ''' passed to SetRights has at least 10, 11 or 12 fields.
    ''' </summary>
    Public gv_CoCode As String = "1"
    Public gv_DivCode As String = "1"
    Public gv_LocCode As String = "1"
    ''' <summary>
    ''' SetRights does not fill the store code; str_usrid_scrty does. A value of 0 means no single
    ''' store is fixed for the user.
    ''' </summary>
    Public gv_strcd As Integer

    ''' <summary>
    ''' These constants share the values 1, 2 and 3 with the Buttons enum, so either set can be
    ''' passed to CheckHospSecurity or UserSecurity.
    ''' </summary>
    Public Const ConstSave As Short = 1
    Public Const ConstDel As Short = 2
    Public Const ConstPrint As Short = 3
    Public Const conSave As Short = 1
    Public Const conDelete As Short = 2
    Public Const conPrint As Short = 3
    Public gv_AddExeParameter As String
    Public gv_SchemeCode As Short

    Public Enum Buttons
        conSave = 1
        conDelete = 2
        conPrint = 3
    End Enum


    ''' <summary>
    ''' GetProcessesByName includes the running process itself. A UBound above 0 therefore means at
    ''' least two processes share this name, and the function returns False after showing the
    ''' warning.
    ''' </summary>
    Public Function cheInstance() As Boolean
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            MsgBox("Application is already open.", MsgBoxStyle.Critical, GV_PRODUCTNAME)
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' An empty user id ends the process at once. Otherwise the permission texts are copied into
    ''' the str* fields, so SetRights must run first.
    ''' </summary>
    Public Sub CheckRights()
        Select Case Gv_Usr_Id
            Case ""
                MsgBox("You have not logged in to CAREWORKS - HMIS " & vbCrLf & "Please login for Access .", MsgBoxStyle.Critical, "Access Denied..!")
                System.Diagnostics.Process.GetCurrentProcess.Kill()
            Case Else
                strSave = gv_save
                strDelete = gv_delete
                strPrint = gv_print
        End Select

    End Sub

    ''' <summary>
    ''' A rule value read from the database chooses the source of the session fields: either the
    ''' per-user saved settings, or the pipe-delimited SettingStr passed in.
    ''' </summary>
    Public Sub SetRights(ByVal SettingStr As String)
        Dim v_Settings As Object
        If GeneralModule.GetDcd1("data1", "rulemst", "  ruleid=592") = "Y" Then
            ' GetSetting reads the application's saved settings store. With rule value "Y",
            ' SettingStr is not consulted.
            Gv_Usr_Id = GetSetting("SS-CAREWORKS", "MAIN", "USERID", "")

            If Gv_Usr_Id <> "" Then
                ' The section is the user id, matching where SetReg writes the save, delete and
                ' print flags.
                gv_save = GetSetting("SS-Careworks", Gv_Usr_Id, "Save", "")
                gv_print = GetSetting("SS-Careworks", Gv_Usr_Id, "Print", "")
                gv_delete = GetSetting("SS-Careworks", Gv_Usr_Id, "Delete", "")
                gv_shft = GetSetting("SS-CareWorks", "MAIN", "Shift", "")
                ' Val turns a missing or empty year into 0.
                gv_FinYear = Val(GetSetting("ss-careworks", "fa", "yr", ""))
            End If
        Else
            ' Fields are positional and use the same order as the sReg string built in
            ' CheckSecurity. For example, "u1|3|4|12|True|False|True" sets user u1, module 3,
            ' submodule 4, net id 12, save True, delete False and print True. The later fields
            ' keep their previous values.
            v_Settings = Split(SettingStr, "|")

            If IsArray(v_Settings) Then

                Gv_Usr_Id = v_Settings(0)
                If UBound(v_Settings) >= 1 Then gv_modcd = v_Settings(1)
                If UBound(v_Settings) >= 2 Then gv_submodcd = v_Settings(2)
                If UBound(v_Settings) >= 3 Then gv_netid = v_Settings(3)
                If UBound(v_Settings) >= 4 Then gv_save = v_Settings(4)
                If UBound(v_Settings) >= 5 Then gv_delete = v_Settings(5)
                If UBound(v_Settings) >= 6 Then gv_print = v_Settings(6)
                If UBound(v_Settings) >= 7 Then gv_shft = v_Settings(7)
                If UBound(v_Settings) >= 8 Then gv_FinYear = v_Settings(8)
                If UBound(v_Settings) >= 9 Then gv_CoCode = v_Settings(9)
                If UBound(v_Settings) >= 10 Then gv_DivCode = v_Settings(10)
                If UBound(v_Settings) >= 11 Then gv_LocCode = v_Settings(11)
                ' CheckSecurity appends "|" plus its strParameter after the twelve fields, so that
                ' caller text arrives here as field 12.
                If UBound(v_Settings) >= 12 Then gv_AddExeParameter = v_Settings(12)
            Else
                If SettingStr <> "" Then Gv_Usr_Id = SettingStr

            End If
        End If
    End Sub

    ''' <summary>
    ''' A button is enabled only when the matching permission text equals "TRUE" ignoring case, so
    ''' "True", "true" and "TRUE" all grant it. Empty or any other text disables it. A Flag outside
    ''' the enum leaves the button unchanged.
    ''' </summary>
    Public Sub CheckHospSecurity(ByVal Flag As Buttons, ByRef cmd As Button)
        If Trim(Gv_Usr_Id.ToString()) = "" Then
            MsgBox("You have not logged in to CAREWORKS - HMIS " & vbCrLf & "Please login for Access .", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Access Denied..!")
            System.Diagnostics.Process.GetCurrentProcess.Kill()
        Else

            Select Case Flag
                Case Buttons.conSave
                    If UCase(gv_save) = "TRUE" Then
                        cmd.Enabled = True
                    Else
                        cmd.Enabled = False
                    End If
                Case Buttons.conDelete
                    If UCase(gv_delete) = "TRUE" Then
                        cmd.Enabled = True
                    Else
                        cmd.Enabled = False
                    End If
                Case Buttons.conPrint
                    If UCase(gv_print) = "TRUE" Then
                        cmd.Enabled = True
                    Else
                        cmd.Enabled = False
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' The query joins module to s_userdet on module and submodule codes and filters by net id and
    ''' the current user, with single quotes doubled. The access column is named differently for SQL
    ''' Server and Oracle. Each returned row overwrites the result, so the last row decides, and no
    ''' rows yields False.
    ''' </summary>
    Public Function GetAccess(ByRef iMod As Integer) As Boolean
        Dim dsSec As New DataSet

        If DbType = DatabaseType.eSqlServer Then
            Mysql = " Select [access]   from module a , s_userdet b " & _
                    " Where a.modcd = b.modcd And a.submodcd = b.submodcd " & _
                    " and NetId = " & iMod & " and UserID = '" & Replace(Gv_Usr_Id, "'", "''") & "'"

        ElseIf DbType = DatabaseType.eOracle Then
            Mysql = " Select ACCESS_0   from module a , s_userdet b " & _
                    " Where a.modcd = b.modcd And a.submodcd = b.submodcd " & _
                    " and NetId = " & iMod & " and UserID = '" & Replace(Gv_Usr_Id, "'", "''") & "'"
        End If

        dsSec = F2Help.GetDataset(Mysql, Databases.Hospital)

        If dsSec.Tables(0).Rows.Count > 0 Then
            Dim lv As Integer
            For lv = 0 To dsSec.Tables(0).Rows.Count - 1
                GetAccess = dsSec.Tables(0).Rows(lv).Item(0)
            Next
        Else
            GetAccess = False
        End If

    End Function

    ''' <summary>
    ''' The results come back through the ByRef flags. Every row is assigned in turn, so the last
    ''' row's save, delete and print values remain. No matching rows clears all three.
    ''' </summary>
    Public Function GetRights(ByVal iMod As Integer, ByRef bSave As Boolean, ByRef bDelete As Boolean, _
                              ByRef bPrint As Boolean)

        Mysql = " Select b.Save ,b.Delete , b.Print  " & _
                " from module a , s_userdet b " & _
                " Where a.modcd = b.modcd And a.submodcd = b.submodcd " & _
                " and NetId = " & iMod & " and UserID = '" & Replace(Gv_Usr_Id, "'", "''") & "'"


        Dim dsSec As New DataSet

        dsSec = F2Help.GetDataset(Mysql, Databases.Hospital)

        If dsSec.Tables(0).Rows.Count > 0 Then
            Dim lv As Integer
            For lv = 0 To dsSec.Tables(0).Rows.Count - 1 'all 3
                bSave = dsSec.Tables(0).Rows(lv).Item("save")
                bDelete = dsSec.Tables(0).Rows(lv).Item("delete")
                bPrint = dsSec.Tables(0).Rows(lv).Item("print")
            Next
        Else
            bSave = False
            bDelete = False
            bPrint = False
        End If

    End Function
    ''' <summary>
    ''' This version selects by explicit module and submodule codes and a given user, not by net id.
    ''' The Oracle branch aliases ACCESS_0 and DELETE_0 to ACCESS and DELETE, so the same Item names
    ''' work for both databases.
    ''' </summary>
    Public Function GetRights(ByVal ModCd As Integer, ByVal SubModCd As Integer, ByVal UserID As String, _
                              Optional ByRef bAccess As Boolean = False, _
                              Optional ByRef bSave As Boolean = False, _
                              Optional ByRef bDelete As Boolean = False, _
                              Optional ByRef bPrint As Boolean = False) As Boolean

        Dim lv_Mysql As String

        If DbType = DatabaseType.eSqlServer Then
            lv_Mysql = " SELECT ACCESS, [SAVE], [DELETE], [PRINT]  "
            lv_Mysql = lv_Mysql & "  FROM MODULE a, S_USERDET b "
            lv_Mysql = lv_Mysql & " WHERE a.modcd = b.modcd "
            lv_Mysql = lv_Mysql & "   AND a.submodcd = b.submodcd "
            lv_Mysql = lv_Mysql & "   AND b.modcd = " & ModCd & " "
            lv_Mysql = lv_Mysql & "   AND b.submodcd = " & SubModCd & " "
            lv_Mysql = lv_Mysql & "   AND b.userid = '" & Replace(UserID, "'", "''") & "' "
        Else
            lv_Mysql = " SELECT ACCESS_0 ""ACCESS"", SAVE, DELETE_0 ""DELETE"", PRINT "
            lv_Mysql = lv_Mysql & "  FROM MODULE a, S_USERDET b "
            lv_Mysql = lv_Mysql & " WHERE a.modcd = b.modcd "
            lv_Mysql = lv_Mysql & "   AND a.submodcd = b.submodcd "
            lv_Mysql = lv_Mysql & "   AND b.modcd = " & ModCd & " "
            lv_Mysql = lv_Mysql & "   AND b.submodcd = " & SubModCd & " "
            lv_Mysql = lv_Mysql & "   AND b.userid = '" & Replace(UserID, "'", "''") & "' "
        End If

        Dim dsSec As New DataSet
        dsSec = F2Help.GetDataset(lv_Mysql, Databases.Hospital)

        ' The return value equals the access flag of the last row. When there are no rows, bAccess
        ' keeps whatever the caller passed in, but the function still returns False.
        If dsSec.Tables(0).Rows.Count > 0 Then
            Dim lv As Integer
            For lv = 0 To dsSec.Tables(0).Rows.Count - 1 'all 3

                bAccess = dsSec.Tables(0).Rows(lv).Item("ACCESS")
                bSave = dsSec.Tables(0).Rows(lv).Item("save")
                bDelete = dsSec.Tables(0).Rows(lv).Item("delete")
                bPrint = dsSec.Tables(0).Rows(lv).Item("print")
            Next
            GetRights = bAccess
        Else
            bSave = False
            bDelete = False
            bPrint = False
            GetRights = False
        End If

    End Function
    ''' <summary>
    ''' Joins PATH and tablename from the NETID row with a backslash; for example, PATH "D:\bin" and
    ''' tablename "ward.exe" give "D:\bin\ward.exe". The reader is the shared dr that GetDataReader
    ''' fills. The result stays "" when the row is missing or an error is caught.
    ''' </summary>
    Public Function GetNetIDPath(ByVal IntSrno As Integer) As String
        GetNetIDPath = ""
        Try
            strQuery = " SELECT PATH ,tablename FROM NETID WHERE SRNO =" & IntSrno
            F2Help.GetDataReader(strQuery, Databases.Hospital)
            If dr.hasrows = True Then
                dr.read()
                GetNetIDPath = dr.item(0) + "\" + dr.item(1)
            Else
                MsgBox("Record does not exists.", MsgBoxStyle.Information, GV_PRODUCTNAME)
            End If
            F2Help.CloseDataReader(dr)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, ex.Source)
        End Try

    End Function

    ''' <summary>
    ''' This works like the net-id GetRights, but for a caller-supplied user, and fills only the
    ''' save and print flags. The last row wins, and no rows clears both.
    ''' </summary>
    Public Function checkbtn(ByVal iMod As Integer, ByRef bSave As Boolean, ByRef userid As String, ByRef bPrint As Boolean)

        Mysql = " Select b.[Save] ,b.[Delete] , b.[Print]  " & _
                " from module a , s_userdet b " & _
                " Where a.modcd = b.modcd And a.submodcd = b.submodcd " & _
                " and NetId = " & iMod & " and userid= '" & Replace(userid, "'", "''") & "'"


        Dim dsSec As New DataSet

        dsSec = F2Help.GetDataset(Mysql, Databases.Hospital)

        If dsSec.Tables(0).Rows.Count > 0 Then
            Dim lv As Integer
            For lv = 0 To dsSec.Tables(0).Rows.Count - 1 'all 3
                bSave = dsSec.Tables(0).Rows(lv).Item("save")
                bPrint = dsSec.Tables(0).Rows(lv).Item("print")
            Next
        Else

            bSave = False
            bPrint = False
        End If

    End Function


    ''' <summary>
    ''' The flags come from the settings SetReg stored for the current user. If a value is empty or
    ''' missing, converting it to Boolean raises an error. The Catch then shows the no-access
    ''' message and leaves the button's state unchanged.
    ''' </summary>
    Public Sub UserSecurity(ByRef Typ As Short, ByRef cmdcommand As Button)
        Dim lvsave As Boolean
        Dim lvdelete As Boolean
        Dim lvprint As Boolean
        Try
            lvsave = GetSetting("SS-CareWorks", Gv_Usr_Id, "save", "") 'Get setting read the key marched and uplaod that value that has been return
            lvdelete = GetSetting("SS-CareWorks", Gv_Usr_Id, "delete", "")
            lvprint = GetSetting("SS-CareWorks", Gv_Usr_Id, "print", "")

            Select Case Typ
                Case conDelete
                    cmdcommand.Enabled = lvdelete
                Case conSave
                    cmdcommand.Enabled = lvsave
                Case conPrint
                    cmdcommand.Enabled = lvprint
            End Select
        Catch ex As Exception
            MsgBox("You don't have access for selected module", MsgBoxStyle.Critical, GV_PRODUCTNAME)
        End Try

    End Sub

    ''' <summary>
    ''' For a ComboBox, the function returns SQL text that lists the stores linked to the user in
    ''' pharmasecurity; the caller must run it. For a TextBox, it fills obj1 with the store code and
    ''' obj2 with that store's description from the Pharma database, and the result stays Nothing.
    ''' The gv_strcd and gv_usr_id parameters hide the module fields of the same names.
    ''' </summary>
    Public Function StrLvlSecurity(ByVal frm As System.Windows.Forms.Form, _
                                   ByVal gv_strcd As Integer, ByVal obj1 As System.Windows.Forms.Control, _
                                   ByVal obj2 As System.Windows.Forms.Control, _
                                   ByVal gv_usr_id As String) As String
        ' -----------------------------------------------------------------------------------------------
        '  Function     - this function is used to get strlvl with respect to userid
        '  Arguments    - object,strcd
        ' -----------------------------------------------------------------------------------------------
        If TypeOf obj1 Is ComboBox Then
            StrLvlSecurity = "select distinct S.STR_CD as str_cd,str_dcd from str_mst S, " & " pharmasecurity P WHERE S.str_cd = P.str_cd " & " AND USR_ID='" & Replace(gv_usr_id, "'", "''") & "'" & " order by str_dcd"
        ElseIf TypeOf obj1 Is TextBox Then
            ' A store code of 0 returns an empty string and leaves both controls untouched.
            If gv_strcd = 0 Then
                StrLvlSecurity = ""
            Else
                obj1.Text = gv_strcd
                Mysql = " select str_dcd from str_mst where str_cd=" & Val(obj1.Text)
                Dim ds_Str As New DataSet
                ds_Str = F2Help.GetDataset(Mysql, Databases.Pharma)
                If ds_Str.Tables(0).Rows.Count > 0 Then
                    Dim lv As Integer
                    For lv = 0 To ds_Str.Tables(0).Rows.Count - 1
                        ' When several rows match, the description from the last row is the one
                        ' left in obj2.
                        obj2.Text = ds_Str.Tables(0).Rows(lv).Item("str_dcd")
                    Next
                Else
                    obj2.Text = ""
                End If
                ds_Str.Dispose()
            End If
        End If
    End Function
    ''' <summary>
    ''' Loads the current user's store codes into gv_strcd. A row with code 0 sets 0 and returns
    ''' immediately; otherwise the last row wins. For example, rows 5 then 0 give 0, and rows 5 then
    ''' 7 give 7. No rows leaves gv_strcd unchanged.
    ''' </summary>
    Public Sub str_usrid_scrty()

        Dim str As String
        str = "select usr_id,str_cd from  usr_det  where usr_id= '" & Replace(Gv_Usr_Id, "'", "''") & "'"

        Dim ds_Str As New DataSet
        ds_Str = F2Help.GetDataset(str, Databases.Hospital)

        If ds_Str.Tables(0).Rows.Count > 0 Then
            Dim lv As Integer
            For lv = 0 To ds_Str.Tables(0).Rows.Count - 1
                If ds_Str.Tables(0).Rows(lv).Item("str_cd") = 0 Then
                    gv_strcd = 0
                    Return
                Else
                    gv_strcd = ds_Str.Tables(0).Rows(lv).Item("str_cd")
                End If
            Next
        End If

        ds_Str.Dispose()
    End Sub

    ''' <summary>
    ''' Looks up the net id row SrNo to get its module, submodule, path and executable name, then
    ''' checks the current user's rights for that module and saves them with SetReg. It then starts
    ''' the executable, passing the pipe-delimited session string that SetRights parses. Wait is
    ''' handed to Shell so the call can block until the started program exits.
    ''' </summary>
    Public Sub CheckSecurity(ByVal SrNo As Integer, Optional ByRef strParameter As String = "", Optional ByVal Wait As Boolean = False)

        Dim sReg As String
        Dim ProcessId As String
        Dim lvSql As Object
        Dim drE As Object

        sReg = ""
        On Error GoTo Vberr
        lvSql = " select ModCd,SubModCd,path,Defpath ,tablename from module a ,netid b where a.netid = b.srno  And b.srno =" & SrNo

        Mysql = lvSql
        drE = F2Help.GetDataReaderObj(Mysql, Databases.Hospital)
        Dim v_Output As String

        ' v_Output stays empty without a parameter, so the command line then carries only the
        ' twelve session fields.
        If strParameter <> "" Then
            v_Output = "|" & strParameter
        End If

        If drE.hasrows = True Then
            drE.read()
            lvSql = "Select * From s_UserDet where ModCd = " & drE.item("ModCd") & " AND SubModCd = " & drE.item("subModCd") & " and UserId = '" & Replace(Gv_Usr_Id, "'", "''") & "'"

            F2Help.GetDataReader(lvSql, Databases.Hospital)
            If dr.hasrows = True Then
                dr.read()
                ' An access value of 0 stops here: both readers are closed, and nothing is saved
                ' or launched.
                If dr.item("access") = 0 Then
                    MsgBox("Module You Have Selected Is Not Active At The Movement , Please Contact Your System Administrator !!", _
                           MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Help ")
                    F2Help.CloseDataReader(dr)
                    F2Help.CloseDataReader(drE)
                    Exit Sub
                End If

                Call SetReg(Gv_Usr_Id, dr.item("save"), dr.item("delete"), dr.item("print"))
                ' CBool renders the flags as "True" or "False". For example, user u1, module 3,
                ' submodule 4 and SrNo 12 with save allowed gives "u1|3|4|12|True|..." followed by
                ' shift, year and the three location codes.
                sReg = Gv_Usr_Id & "|" & dr.Item("ModCd") & "|" & dr.Item("subModCd") & "|" & SrNo & "|" & CBool(dr.Item("save")) & "|" & CBool(dr.Item("delete")) & "|" & CBool(dr.Item("print")) & "|" & gv_shft & "|" & gv_FinYear & "|" & gv_CoCode & "|" & gv_DivCode & "|" & gv_LocCode
            Else
                ' A user with no s_userdet row gets all three flags saved as False, and sReg stays
                ' empty for the launch.
                Call SetReg(Gv_Usr_Id, False, False, False)
            End If
            F2Help.CloseDataReader(dr)
            ' SrNo 0 only records the rights and starts nothing.
            If SrNo = 0 Then
                F2Help.CloseDataReader(drE)
                Exit Sub
            End If
            ' Launching requires the joined path and executable name to be non-empty; otherwise
            ' the inactive-module message is shown.
            If drE.item("path") & drE.item("tablename") <> "" Then

                ProcessId = Shell("" & drE.item("path") & "\" & drE.item("tablename") & " " & sReg & v_Output, vbNormalFocus, Wait)

            Else
                MsgBox("Module You Have Selected Is Not Active At The Movement , Please Contact Your System Administrator !!", _
                     MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Help ")
            End If
        Else
            MsgBox("Module You Have Selected Is Not Active At The Movement , Please Contact Your System Administrator !!", _
                     MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Help ")
            F2Help.CloseDataReader(drE)
            Exit Sub
        End If
        ' close connection
        F2Help.CloseDataReader(drE)
        Exit Sub
' Any runtime error in the procedure jumps here. The error description is shown first, then the
' generic inactive-module message.
Vberr:
        If Err.Number <> 0 Then MsgBox(Err.Description, MsgBoxStyle.Critical, Err.Source)
        MsgBox("Module You Have Selected Is Not Active At The Movement , Please Contact Your System Administrator !!", _
                 MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Help ")
    End Sub

    ''' <summary>
    ''' Each flag is stored as text under a section named after the user id. Booleans become "True"
    ''' or "False", which CheckHospSecurity accepts after UCase and UserSecurity converts back to
    ''' Boolean.
    ''' </summary>
    Public Sub SetReg(ByRef lvUsrId As String, ByRef lvSave As Boolean, ByRef lvDelete As Boolean, ByRef lvPrint As Boolean)
        SaveSetting("SS-CareWorks", lvUsrId, "save", lvSave)
        SaveSetting("SS-CareWorks", lvUsrId, "delete", lvDelete)
        SaveSetting("SS-CareWorks", lvUsrId, "print", lvPrint)
    End Sub

End Module
