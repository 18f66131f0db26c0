' Works out billing scheme codes, service rates with their allowed range, component percentages
' and share percentages from hospital master tables, and opens help and external files. Every rate
' look-up first calls CalDefScheme for the rule-12 default scheme. For a nonzero company code it
' then calls CalCompanyScheme, which can replace that scheme with the company's own or fall back
' to DefaultSchemeForCompany. For inpatients, the admission date from ip_ptn_vst is compared with
' the rule-224 cut-off date to choose the first or second set of rate columns. All queries share
' the module DataSet clsgen1 and loop counter i, and the Boolean functions return False on success
' and True when data is missing or a look-up fails.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic.Compatibility
Public Module CareWorks2G
    ''' <summary>
    ''' Module-wide loop counter used by every For loop here. The scheme helpers finish their loops
    ''' before the calling function starts its own, so the shared value does not clash between them.
    ''' </summary>
    Dim i As Integer

    'Help Windows API function calls
    Declare Function HtmlHelp Lib "HHCtrl.Ocx" Alias "HtmlHelpA" (ByVal hwndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, ByRef dwData As String) As Integer
    ''' <summary>
    ''' ANSI entry point of the shell API. callExecute uses it to open a file with whatever program
    ''' is associated with it.
    ''' </summary>
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Shared result set that each function reassigns before reading. A caller must not keep a
    ''' reference to it across calls to the scheme helpers, because they overwrite and dispose it.
    ''' </summary>
    Public clsgen1 As New DataSet
    ''' <summary>
    ''' Set by CalDefScheme and CalCompanyScheme when no scheme can be found. Functions that declare
    ''' their own ErrMsg1 parameter shadow this field, so these messages never reach the caller's
    ''' argument.
    ''' </summary>
    Public ErrMsg1 As String
    Public contype As Short

    ''' <summary>
    ''' Reads the default scheme from rule 12 into iSchemeCd and gv_SchemeCode. It returns True,
    ''' with the message in ErrMsg1, when the rule row is missing or its value is 0. A null Data1
    ''' makes CShort raise, and the callers' Catch blocks turn that into a True result.
    ''' </summary>
    Public Function CalDefScheme(ByRef iSchemeCd As Short) As Boolean
        Dim str As String = ""
        CalDefScheme = False
        str = "Select Data1 from rulemst where RuleID = 12"
        clsgen1 = F2Help.GetDataset(str, Databases.Hospital)
        ' With several rule-12 rows, each one overwrites the scheme code, so the last row wins
        ' unless an earlier row is 0 and stops the loop.
        If clsgen1.Tables(0).Rows.Count > 0 Then
            For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                iSchemeCd = CShort(clsgen1.Tables(0).Rows(i).Item("Data1"))
                gv_SchemeCode = iSchemeCd
                If iSchemeCd = 0 Then
                    CalDefScheme = True
                    ErrMsg1 = "Set Default Scheme code in Rule Master for Rule Id 12"
                    Exit Function
                End If
            Next
        Else
            clsgen1.Dispose()
            CalDefScheme = True
            ErrMsg1 = "Set Default Scheme code in Rule Master for Rule Id 12"
        End If
        clsgen1.Dispose()
    End Function

    ''' <summary>
    ''' Replaces iSchemeCd with the active company scheme for the given company, charge and service
    ''' codes. When none exists, it uses the rule-12 default. It returns True only when even that
    ''' default is 0; otherwise the function's default value of False comes back.
    ''' </summary>
    Public Function CalCompanyScheme(ByRef iSchemeCd As Short, ByRef lvArCd As Integer, ByRef lvChrgCd As Integer, ByRef lvSrvCd As Integer) As Boolean
        Dim str As String = ""
        Dim Flag As Boolean = False
        ' Only rows with status 1 count. An inactive company scheme falls through to the
        ' default-scheme branch below.
        str = "Select scheme_cd from  ar_scheme_mst where ar_cd  = " & Val(lvArCd) & " and chrg_cd = " & Val(lvChrgCd) & " and srv_cd = " & Val(lvSrvCd) & " and status = 1 "
        clsgen1 = F2Help.GetDataset(str, Databases.Hospital)

        If clsgen1.Tables(0).Rows.Count > 0 Then
            ' If several active rows match, the last one read sets both iSchemeCd and
            ' gv_SchemeCode.
            For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                iSchemeCd = CShort(clsgen1.Tables(0).Rows(i).Item("scheme_cd"))
                gv_SchemeCode = iSchemeCd
            Next
        Else
            ' Flag is filled by DefaultSchemeForCompany from rule 12's Data2 and controls whether
            ' the fallback notice below is shown. In this branch gv_SchemeCode is not touched, so
            ' it keeps the value CalDefScheme wrote.
            iSchemeCd = DefaultSchemeForCompany(Flag)
            If Val(iSchemeCd) = 0 Then
                ErrMsg1 = "Enter record in Ar Scheme Master for Ar code " & Val(lvArCd) & ", charge code " & Val(lvChrgCd) & ", service code " & Val(lvSrvCd)
                MsgBox(ErrMsg1, MsgBoxStyle.Information, GV_PRODUCTNAME)
                clsgen1.Dispose()
                CalCompanyScheme = True
                Exit Function
            Else
                Dim strMessage = "Scheme code is not defined for company code " & Val(lvArCd) & ", charge code " & Val(lvChrgCd) & ", service code " & Val(lvSrvCd) & vbCrLf & " Rate will be calculated on basis of default scheme code."
                ' The fallback rate notice appears only when rule 12's Data2 is 'Y' or null.
                ' Either way the caller goes on with the default scheme.
                If Flag Then
                    MsgBox(strMessage, MsgBoxStyle.Information, "CAREWORKS - HMIS")
                End If
            End If
        End If
        clsgen1.Dispose()
    End Function

    ''' <summary>
    ''' Returns rule 12's Data1 as the default scheme code. It returns 0 when the row is missing,
    ''' the value is null or the read fails. ShowMessage is set only when a row exists.
    ''' </summary>
    Public Function DefaultSchemeForCompany(Optional ByRef ShowMessage As Boolean = False) As Short
        Try
            ' Isnull turns a missing Data2 into 'Y', so the fallback notice is shown unless the
            ' rule explicitly holds another value.
            mysql = "SELECT Data1, Isnull(Data2,'Y') Data2 from rulemst where ruleid = 12"
            Dim dataReader = F2Help.GetDataReaderObj(mysql, Databases.Hospital)
            If dataReader.hasrows = True Then

                dataReader.read()
                ' Trim and ToUpper let values such as ' y ' still switch the notice on.
                ShowMessage = IIf(Trim(dataReader.item("Data2")).ToUpper = "Y", True, False)
                DefaultSchemeForCompany = IIf(IsDBNull(dataReader.item("Data1")) = True, 0, dataReader.item("Data1"))

            End If
            F2Help.CloseDataReader(dataReader)
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, ex.Source)
            DefaultSchemeForCompany = 0
        End Try
    End Function

    ''' <summary>
    ''' Opens callexec from the current directory with its associated program, but only when
    ''' clickname is exactly "button1". Any other value just shows an error box. hwnd is never
    ''' assigned, so 0 is passed as the owner window.
    ''' </summary>
    Public Sub callExecute(ByRef clickname As String, ByRef callexec As String)
        Dim intShowCmd As Object = vbNormalFocus
        Dim hwnd As Integer

        If clickname = "button1" Then
            ' The path is built from CurDir, so it depends on the process's current directory at
            ' the moment of the call, not on where the program lives.
            ShellExecute(hwnd, "open", CurDir() & "\" & callexec, vbNullString, vbNullString, intShowCmd)
        Else
            MsgBox("error value not passed", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the help file and topic for HelpID in the helpid table and opens each non-empty
    ''' file name from the current directory through HtmlHelp. The trimmed modulename is passed as
    ''' the topic argument.
    ''' </summary>
    Public Sub DisHelp(ByRef HelpID As Short)
        Dim hwnd As Object
        Dim r As Integer
        Dim modulename As String
        Dim filename As String
        Try
            Mysql = "select * from helpid where helpid = " & HelpID
            clsgen1 = F2Help.GetDataset(Mysql, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                    ' Null file and module names become empty strings, and rows with an empty file
                    ' name are skipped rather than raising.
                    filename = Trim(IIf(IsDBNull(clsgen1.Tables(0).Rows(i).Item("filename")) = True, "", clsgen1.Tables(0).Rows(i).Item("filename")))
                    modulename = Trim(IIf(IsDBNull(clsgen1.Tables(0).Rows(i).Item("modulename")) = True, "", clsgen1.Tables(0).Rows(i).Item("modulename")))
                    If filename <> "" Then
                        ' The return value r is not checked, and the cursor is set back to default
                        ' after each help window opens.
                        r = HtmlHelp(hwnd, CurDir() & "\" & filename, 0, modulename)
                        Cursor.Current = Cursors.Default
                    End If
                Next
            End If
            clsgen1.Dispose()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Information, GV_PRODUCTNAME)
        End Try
    End Sub

    Private _ShowRtNotFoundMsg As Boolean = True
    ''' <summary>
    ''' Defaults to True. Only calRate reads it, to decide whether a missing rate row raises a
    ''' message box. Turning it off still leaves calRate returning True with ErrMsg1 set.
    ''' </summary>
    Public Property ShowRateNotFoundMsg() As Boolean
        Get
            Return _ShowRtNotFoundMsg
        End Get
        Set(ByVal value As Boolean)
            _ShowRtNotFoundMsg = value
        End Set
    End Property

    ''' <summary>
    ''' Fills Rate, MinRate, MaxRate and rate_change_type from srv_mst_rt for the resolved scheme,
    ''' charge, service and patient class. It returns False on success and True when a scheme,
    ''' admission date, cut-off date or rate row is missing, or when any step throws.
    ''' </summary>
    Public Function calRate(ByRef lvArCd As Short, ByRef lvChrgCd As Integer, ByRef lvSrvCd As Integer, ByRef lvPtnClsCd As Integer, Optional ByRef lvfree_flag As String = vbNullString, Optional ByRef Rate As Double = 0, Optional ByRef MinRate As Double = 0, Optional ByRef MaxRate As Double = 0, Optional ByRef rate_change_type As Integer = 0, Optional ByRef ErrMsg1 As String = vbNullString, Optional ByRef lvIpNo As Integer = 0) As Boolean
        Dim str As String
        Dim iSchemeCd As Short
        Dim adm_dt As Date
        Dim Rs_rulemst As New DataSet

        Try
            Dim lvCopyRt As String
            lvCopyRt = "Contoso Medisoft Inc"
            calRate = False
            ' Scheme resolution must run in this order: the default first, then the company
            ' scheme, which overwrites iSchemeCd when a company code is given.
            If CalDefScheme(iSchemeCd) = True Then
                calRate = True
                Exit Function
            End If
            If Val(lvArCd) <> 0 Then
                If CalCompanyScheme(iSchemeCd, lvArCd, lvChrgCd, lvSrvCd) = True Then
                    calRate = True
                    Exit Function
                End If
            End If

            'For Populating The Appropriate Rate Based On The Admitter Date
            Dim cut_off_date As Date
            str = ""
            ' Outpatient or no admission number: the current rate columns (_1) are used without
            ' any date check.
            If Val(lvIpNo) = 0 Then
                str = "Select  std_rt_1 , min_std_rt_1 , max_std_rt_1 " & _
                  "from srv_mst_rt  Where scheme_cd = " & iSchemeCd & " " & _
                  " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                  " And srv_cd = " & Val(lvSrvCd) & " " & _
                  " And ptn_cls_cd = " & Val(lvPtnClsCd)

            Else
                If Val(lvIpNo) > 0 Then
                    ' The admission number is written inside quotes here, unlike the numeric
                    ' filters in the rate queries.
                    str = "Select adm_dt from ip_ptn_vst where ip_no='" & lvIpNo & "'"
                End If
                clsgen1 = F2Help.GetDataset(str, Databases.Hospital)
                If clsgen1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                        If Len(Trim(clsgen1.Tables(0).Rows(i).Item("adm_dt"))) = 0 Then
                            MsgBox("The Admission Date Is Empty..Please Check In The Database", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            clsgen1.Dispose()
                            Return True
                        End If
                        adm_dt = CDate(clsgen1.Tables(0).Rows(i).Item("adm_dt"))
                        str = "select data1 from rulemst where ruleId=224"
                        Rs_rulemst = F2Help.GetDataset(str, Databases.Hospital)
                        If Rs_rulemst.Tables(0).Rows.Count > 0 Then
                            cut_off_date = CDate(Rs_rulemst.Tables(0).Rows(i).Item("data1"))
                        Else
                            Rs_rulemst.Dispose()
                            MsgBox("Please Enter The Cut Off Date In The Rule Master", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If

                        str = ""
                        Rs_rulemst.Dispose()
                        ' An admission on or after the cut-off date uses the _1 columns, an
                        ' earlier one the _2 columns. For example, with a cut-off of the first of
                        ' a month, a patient admitted the day before is charged from std_rt_2.
                        If adm_dt >= cut_off_date Then
                            str = "Select  std_rt_1 , min_std_rt_1 , max_std_rt_1 " & _
                              "from srv_mst_rt  Where scheme_cd = " & iSchemeCd & " " & _
                              " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                              " And srv_cd = " & Val(lvSrvCd) & " " & _
                              " And ptn_cls_cd = " & Val(lvPtnClsCd)

                        Else
                            ' The _2 min and max columns are aliased to the _1 names so the read
                            ' loop below can handle both queries. std_rt_2 is not aliased, which
                            ' is why Rate is read by position.
                            str = "Select  std_rt_2 , min_std_rt_2 min_std_rt_1 , max_std_rt_2 max_std_rt_1 " & _
                             "from srv_mst_rt  Where scheme_cd = " & iSchemeCd & " " & _
                             " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                             " And srv_cd = " & Val(lvSrvCd) & " " & _
                             " And ptn_cls_cd = " & Val(lvPtnClsCd)
                        End If
                    Next
                End If
                clsgen1.Dispose()
            End If


            clsgen1 = F2Help.GetDataset(str, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                    MinRate = clsgen1.Tables(0).Rows(i).Item("min_std_rt_1")
                    MaxRate = clsgen1.Tables(0).Rows(i).Item("max_std_rt_1")
                    ' Column 0 is std_rt_1 or std_rt_2 depending on which query ran, so reading by
                    ' index covers both.
                    Rate = clsgen1.Tables(0).Rows(i).Item(0)
                    'RateChangeType (1 = Only Rate, Cannot be changed, 2=Min Max Value Acceptable, 3 Any Value)

                    If lvfree_flag = "F" Then
                        rate_change_type = 1
                    Else
                        ' Type 1 means the rate is fixed, 2 means a value within min and max is
                        ' allowed, and 3 means any value. Examples: free flag "F" gives 1; rate 0
                        ' gives 3; rate 500 with min 500 and max 500 gives 1; rate 500 with min 0
                        ' and max 0 gives 1; rate 500 with min 400 and max 600 gives 2.
                        If Rate = 0 Then
                            rate_change_type = 3
                        Else
                            If Rate = MaxRate And Rate = MinRate Then
                                rate_change_type = 1
                            ElseIf MaxRate = 0 And MinRate = 0 Then
                                rate_change_type = 1
                            Else
                                rate_change_type = 2
                            End If
                        End If
                    End If
                Next i
            Else
                ' No rate row: ErrMsg1 here is the parameter, not the module field, so the caller
                ' receives this message.
                calRate = True
                ErrMsg1 = "Enter record in service rate master for scheme code " & iSchemeCd
                If ShowRateNotFoundMsg Then MsgBox(ErrMsg1, MsgBoxStyle.Information, GV_PRODUCTNAME)
            End If
            clsgen1.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)
            ' Any exception, including a null rate column that cannot be converted to Double, is
            ' reported and ends in True.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Puts a component's percentage or amount into CompVal. Returns True when the scheme or the
    ''' component row is missing or the look-up fails. The scheme and cut-off steps are the same as
    ''' in calRate.
    ''' </summary>
    Public Function CompRate(ByRef lvArCd As Object, ByRef lvChrgCd As Object, ByRef lvSrvCd As Object, ByRef lvCompChrgCd As Object, ByRef lvCompSrvCd As Object, ByRef lvPtnClsCd As Object, ByRef lvCompNo As Object, Optional ByRef lvfree_flag As Object = Nothing, Optional ByRef CompVal As Object = Nothing, Optional ByRef ErrMsg1 As Object = Nothing, Optional ByRef lvIpNo As Object = Nothing) As Boolean
        ' The amount parameters are Objects, so every code is passed through Val before it goes
        ' into the SQL. Text such as "12A" becomes 12.
        Dim strsql As String
        Dim CopyRt As String
        Dim iSchemeCd As Short
        Dim adm_dt As Date
        Dim Rs_rulemst As New DataSet
        Dim cut_off_date As Date
        Try
            CopyRt = "Contoso Medisoft Inc"
            CompRate = False
            If CalDefScheme(iSchemeCd) = True Then
                CompRate = True
                Exit Function
            End If

            If Val(lvArCd) <> 0 Then
                If CalCompanyScheme(iSchemeCd, lvArCd, lvChrgCd, lvSrvCd) = True Then
                    CompRate = True
                    Exit Function
                End If
            End If

            'For Populating The Appropriate Rate Based On The Admitter Date
            strsql = ""
            If Val(lvIpNo) = 0 Then
                strsql = "Select prcnt_amt_1 AS [prcnt_amt] from srv_cmpnt_amt where " & _
                "Scheme_Cd = " & iSchemeCd & " and  " & _
                "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                "srv_cd = " & Val(lvSrvCd) & " and " & _
                "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                "cmpnt_no=" & Val(lvCompNo) & " and " & _
                "ptn_cls_cd= " & Val(lvPtnClsCd)

            Else
                If Val(lvIpNo) > 0 Then
                    ' Single quotes in the admission number are doubled before being placed inside
                    ' the quoted literal.
                    strsql = "Select adm_dt from ip_ptn_vst where ip_no='" & Replace(CStr(lvIpNo), "'", "''") & "'"
                End If
                clsgen1 = F2Help.GetDataset(strsql, Databases.Hospital)
                If clsgen1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                        If Len(Trim(clsgen1.Tables(0).Rows(i).Item("adm_dt"))) = 0 Then
                            clsgen1.Dispose()
                            MsgBox("The Admission Date Is Empty..Please Check In The Database", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If
                        adm_dt = CDate(clsgen1.Tables(0).Rows(i).Item("adm_dt"))
                        strsql = "select data1 from rulemst where ruleId=224"
                        Rs_rulemst = F2Help.GetDataset(strsql, Databases.Hospital)
                        If Rs_rulemst.Tables(0).Rows.Count > 0 Then
                            cut_off_date = CDate(Rs_rulemst.Tables(0).Rows(i).Item("data1"))
                        Else
                            Rs_rulemst.Dispose()
                            MsgBox("Please Enter The Cut Off Date In The Rule Master", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If

                        strsql = ""
                        Rs_rulemst.Dispose()
                        If adm_dt >= cut_off_date Then

                            ' Both branches alias their column to prcnt_amt, so the single read
                            ' below works whichever side of the cut-off the admission falls on.
                            strsql = "Select prcnt_amt_1 [prcnt_amt] from srv_cmpnt_amt where " & _
                               "Scheme_Cd = " & iSchemeCd & " and  " & _
                               "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                               "srv_cd = " & Val(lvSrvCd) & " and " & _
                               "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                               "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                               "cmpnt_no=" & Val(lvCompNo) & " and " & _
                               "ptn_cls_cd= " & Val(lvPtnClsCd)
                        Else
                            strsql = "Select prcnt_amt_2 AS [prcnt_amt] from srv_cmpnt_amt where " & _
                               "Scheme_Cd = " & iSchemeCd & " and  " & _
                               "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                               "srv_cd = " & Val(lvSrvCd) & " and " & _
                               "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                               "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                               "cmpnt_no=" & Val(lvCompNo) & " and " & _
                               "ptn_cls_cd= " & Val(lvPtnClsCd)

                        End If
                    Next
                End If
                clsgen1.Dispose()
            End If

            clsgen1 = F2Help.GetDataset(strsql, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                    ' When several component rows match, CompVal ends up holding the last one.
                    CompVal = clsgen1.Tables(0).Rows(i).Item("prcnt_amt")
                Next
            Else
                ' A missing component row leaves CompVal unchanged and only signals True. No
                ' message is shown and ErrMsg1 is not set.
                CompRate = True
            End If
            Rs_rulemst.Dispose()
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)
            CompRate = True
        End Try
    End Function

    ''' <summary>
    ''' Same look-up as the CompRate overload without an amount, plus a step that turns the stored
    ''' value into an amount for component number 4, using the transaction amount. Returns True on a
    ''' missing scheme, admission date, cut-off date or component row, or on any exception.
    ''' </summary>
    Public Function CompRate(ByRef lvArCd As Object, ByRef lvChrgCd As Object, ByRef lvSrvCd As Object, ByVal lvTrnAmount As Double, ByRef lvCompChrgCd As Object, ByRef lvCompSrvCd As Object, ByRef lvPtnClsCd As Object, ByRef lvCompNo As Object, Optional ByRef lvfree_flag As Object = Nothing, Optional ByRef CompVal As Object = Nothing, Optional ByRef ErrMsg1 As Object = Nothing, Optional ByRef lvIpNo As Object = Nothing) As Boolean
        Dim strsql As String
        Dim CopyRt As String
        Dim iSchemeCd As Short
        Dim adm_dt As Date
        Dim Rs_rulemst As New DataSet
        Dim cut_off_date As Date
        Try
            CopyRt = "Contoso Medisoft Inc"
            CompRate = False
            If CalDefScheme(iSchemeCd) = True Then
                CompRate = True
                Exit Function
            End If

            If Val(lvArCd) <> 0 Then
                If CalCompanyScheme(iSchemeCd, lvArCd, lvChrgCd, lvSrvCd) = True Then
                    CompRate = True
                    Exit Function
                End If
            End If

            'For Populating The Appropriate Rate Based On The Admitter Date
            strsql = ""
            ' Outpatient or no admission number: prcnt_amt_1 is read directly without comparing
            ' any dates.
            If Val(lvIpNo) = 0 Then
                strsql = "Select prcnt_amt_1 AS [prcnt_amt] from srv_cmpnt_amt where " & _
                "Scheme_Cd = " & iSchemeCd & " and  " & _
                "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                "srv_cd = " & Val(lvSrvCd) & " and " & _
                "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                "cmpnt_no=" & Val(lvCompNo) & " and " & _
                "ptn_cls_cd= " & Val(lvPtnClsCd)

            Else
                If Val(lvIpNo) > 0 Then
                    strsql = "Select adm_dt from ip_ptn_vst where ip_no='" & Replace(CStr(lvIpNo), "'", "''") & "'"
                End If
                clsgen1 = F2Help.GetDataset(strsql, Databases.Hospital)
                If clsgen1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                        If Len(Trim(clsgen1.Tables(0).Rows(i).Item("adm_dt"))) = 0 Then
                            clsgen1.Dispose()
                            MsgBox("The Admission Date Is Empty..Please Check In The Database", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If
                        adm_dt = CDate(clsgen1.Tables(0).Rows(i).Item("adm_dt"))
                        strsql = "select data1 from rulemst where ruleId=224"
                        Rs_rulemst = F2Help.GetDataset(strsql, Databases.Hospital)
                        If Rs_rulemst.Tables(0).Rows.Count > 0 Then
                            cut_off_date = CDate(Rs_rulemst.Tables(0).Rows(i).Item("data1"))
                        Else
                            Rs_rulemst.Dispose()
                            MsgBox("Please Enter The Cut Off Date In The Rule Master", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If

                        strsql = ""
                        Rs_rulemst.Dispose()
                        ' The cut-off test matches calRate: an admission on or after the rule-224
                        ' date reads prcnt_amt_1, an earlier one reads prcnt_amt_2.
                        If adm_dt >= cut_off_date Then

                            strsql = "Select prcnt_amt_1 [prcnt_amt] from srv_cmpnt_amt where " & _
                               "Scheme_Cd = " & iSchemeCd & " and  " & _
                               "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                               "srv_cd = " & Val(lvSrvCd) & " and " & _
                               "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                               "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                               "cmpnt_no=" & Val(lvCompNo) & " and " & _
                               "ptn_cls_cd= " & Val(lvPtnClsCd)
                        Else
                            strsql = "Select prcnt_amt_2 AS [prcnt_amt] from srv_cmpnt_amt where " & _
                               "Scheme_Cd = " & iSchemeCd & " and  " & _
                               "chrg_cd = " & Val(lvChrgCd) & "  and " & _
                               "srv_cd = " & Val(lvSrvCd) & " and " & _
                               "chrg_cd_cmpnt = " & Val(lvCompChrgCd) & " and " & _
                               "srv_cd_cmpnt=" & Val(lvCompSrvCd) & " and " & _
                               "cmpnt_no=" & Val(lvCompNo) & " and " & _
                               "ptn_cls_cd= " & Val(lvPtnClsCd)

                        End If
                    Next
                End If
                clsgen1.Dispose()
            End If

            clsgen1 = F2Help.GetDataset(strsql, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                    CompVal = clsgen1.Tables(0).Rows(i).Item("prcnt_amt")
                Next
            Else
                CompRate = True
            End If
            Rs_rulemst.Dispose()
            ' Only component number 4 treats the stored value as a percentage of lvTrnAmount. For
            ' example, an amount of 2000 with a stored 15 gives 2000 * 15 / 100 = 300. Other
            ' component numbers return the stored value as it is.
            If lvCompNo = 4 Then
                CompVal = lvTrnAmount * CompVal / 100
            End If
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)
            CompRate = True
        End Try
    End Function

    ''' <summary>
    ''' Returns in Rs_srv_cmpnt the rows from srv_cmpnt that link a charge and service to their
    ''' component charge and service codes in the resolved scheme. CompVal is read here as the
    ''' component number to filter on, not written back.
    ''' </summary>
    Public Function CompRateMst(ByRef lvArCd As Short, ByRef lvChrgCd As Integer, ByRef lvSrvCd As Integer, Optional ByRef Rs_srv_cmpnt As DataSet = Nothing, Optional ByRef CompVal As Integer = 0, Optional ByRef ErrMsg1 As String = vbNullString) As Boolean
        Dim strsql As String
        Dim iSchemeCd As Short
        Try
            CompRateMst = False
            If CalDefScheme(iSchemeCd) = True Then
                CompRateMst = True
                Exit Function
            End If

            If Val(lvArCd) <> 0 Then
                If CalCompanyScheme(iSchemeCd, lvArCd, lvChrgCd, lvSrvCd) = True Then
                    CompRateMst = True
                    Exit Function
                End If
            End If


            ' This query has no patient class or admission-date filter, so the component mapping
            ' is the same for every class and date.
            strsql = "Select chrg_cd,srv_cd ,chrg_cd_cmpnt ,srv_cd_cmpnt from srv_cmpnt where " & _
           "Scheme_Cd = " & iSchemeCd & " and  " & _
           "chrg_cd = " & Val(lvChrgCd) & "  and " & _
           "srv_cd = " & Val(lvSrvCd) & " and " & _
           "cmpnt_no=" & Val(CompVal)

            clsgen1 = F2Help.GetDataset(strsql, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                ' The caller gets the same DataSet object as clsgen1, not a copy.
                Rs_srv_cmpnt = clsgen1
            Else
                ' No mapping rows: True is returned with ErrMsg1 cleared to an empty string, and
                ' no message box is shown.
                CompRateMst = True
                ErrMsg1 = ""
            End If
            clsgen1.Dispose()
        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)
            CompRateMst = True
        End Try
    End Function
    ''' <summary>
    ''' Puts the share percentage from srv_mst_rt into Share. Returns True when the scheme or the
    ''' rate row is missing or the look-up fails.
    ''' </summary>
    Public Function calShare(ByRef lvChrgCd As Integer, ByRef lvSrvCd As Integer, ByRef lvPtnClsCd As Integer, ByRef lvArCd As Integer, ByRef Share As Double, Optional ByRef ErrMsg1 As String = vbNullString, Optional ByRef lvIpNo As Integer = 0) As Boolean
        ' Scheme resolution and admission-date handling follow the same steps as calRate. Only the
        ' column read differs: prcnt_amt instead of the rate columns.
        Dim str As String
        Dim iSchemeCd As Short
        Dim adm_dt As Date
        Dim Rs_rulemst As New DataSet
        Try
            Dim lvCopyRt As String
            lvCopyRt = "Contoso Medisoft Inc"
            calShare = False
            If CalDefScheme(iSchemeCd) = True Then
                calShare = True
                Exit Function
            End If
            If Val(lvArCd) <> 0 Then
                If CalCompanyScheme(iSchemeCd, lvArCd, lvChrgCd, lvSrvCd) = True Then
                    calShare = True
                    Exit Function
                End If
            End If
            'For Populating The Appropriate Rate Based On The Admitter Date
            Dim cut_off_date As Date
            str = ""
            ' Outpatient or no admission number: prcnt_amt_1 is taken without any date comparison.
            If Val(lvIpNo) = 0 Then
                str = "Select  prcnt_amt_1 as prcnt_amt from srv_mst_rt Where scheme_cd = " & iSchemeCd & " " & _
                  " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                  " And srv_cd = " & Val(lvSrvCd) & " " & _
                  " And ptn_cls_cd = " & Val(lvPtnClsCd)

            Else
                If Val(lvIpNo) > 0 Then
                    str = "Select adm_dt from ip_ptn_vst where ip_no='" & lvIpNo & "'"
                End If
                clsgen1 = F2Help.GetDataset(str, Databases.Hospital)
                If clsgen1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                        If Len(Trim(clsgen1.Tables(0).Rows(i).Item("adm_dt"))) = 0 Then
                            MsgBox("The Admission Date Is Empty..Please Check In The Database", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If
                        adm_dt = CDate(clsgen1.Tables(0).Rows(i).Item("adm_dt"))
                        str = "select data1 from rulemst where ruleId=224"
                        Rs_rulemst = F2Help.GetDataset(str, Databases.Hospital)
                        If Rs_rulemst.Tables(0).Rows.Count > 0 Then
                            cut_off_date = CDate(Rs_rulemst.Tables(0).Rows(i).Item("data1"))
                        Else
                            MsgBox("Please Enter The Cut Off Date In The Rule Master", MsgBoxStyle.Information, GV_PRODUCTNAME)
                            Return True
                        End If
                        str = ""
                        Rs_rulemst.Dispose()
                        ' An admission on or after the rule-224 cut-off reads prcnt_amt_1, an
                        ' earlier one prcnt_amt_2. Both are aliased to prcnt_amt for the read
                        ' below.
                        If adm_dt >= cut_off_date Then
                            str = "Select  prcnt_amt_1 as prcnt_amt from srv_mst_rt Where scheme_cd = " & iSchemeCd & " " & _
                             " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                             " And srv_cd = " & Val(lvSrvCd) & " " & _
                             " And ptn_cls_cd = " & Val(lvPtnClsCd)
                        Else

                            str = "Select  prcnt_amt_2 as prcnt_amt from srv_mst_rt Where scheme_cd = " & iSchemeCd & " " & _
                              " And chrg_Cd = " & Val(lvChrgCd) & " " & _
                              " And srv_cd = " & Val(lvSrvCd) & " " & _
                              " And ptn_cls_cd = " & Val(lvPtnClsCd)

                        End If
                    Next
                End If
                clsgen1.Dispose()
            End If

            clsgen1 = F2Help.GetDataset(str, Databases.Hospital)
            If clsgen1.Tables(0).Rows.Count > 0 Then
                For i = 0 To clsgen1.Tables(0).Rows.Count - 1
                    ' With several matching rows, Share ends up holding the last one. A null value
                    ' cannot convert to Double, so it raises and the Catch returns True.
                    Share = clsgen1.Tables(0).Rows(i).Item("prcnt_amt")
                Next i
            Else
                calShare = True
            End If
            clsgen1.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)
            calShare = True
        End Try
    End Function

End Module
