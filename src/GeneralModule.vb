Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Supplies shared database, dialog, date, money and form helpers for a Windows Forms application
''' whose data sits in several databases reached through the Hospital connection. Most routines
''' write SQL into the shared Mysql field, fetch a DataSet with GetDataset (or the shared reader dr
''' with GetDataReader), and copy a value from the last or only row into a return value, a control
''' or a module-level global. Several globals form a side channel between caller and callee: errmsg
''' reads gv_mmodcode, gv_merrcode, gv_value, gv_text and gv_val, which a caller sets first, and
''' leaves the dialog result in gv_response. The spell-out routines depend on strCurr holding at
''' least four "/"-separated parts, the layout setCurrency builds. Textbox colouring works only
''' after SetControlColors has attached the focus and state handlers.
''' </summary>
Public Module GeneralModule

    ''' <summary>
    ''' Scratch SQL text that nearly every routine here overwrites, so a caller cannot rely on its
    ''' value surviving a call to another helper in this module.
    ''' </summary>
    Public Mysql As String
    ''' <summary>
    ''' Module and message codes read by the parameterless errmsg to select a row of
    ''' hospital..errmsg; ChkSysLock and codedecode set them just before calling it.
    ''' </summary>
    Public gv_merrcode, gv_mmodcode As Integer
    ''' <summary>
    ''' Holds the MsgBoxResult of the last dialog shown by any errmsg overload, so a caller can test
    ''' which button was pressed after the call returns.
    ''' </summary>
    Public gv_response As Object
    ''' <summary>
    ''' Extra value that errmsg appends after gv_text when gv_value is non-zero, or when no message
    ''' row is found and gv_text is not empty.
    ''' </summary>
    Public gv_val As Object
    ''' <summary>
    ''' Switch read by errmsg: zero shows the stored message alone, any other value appends gv_text
    ''' and gv_val to it.
    ''' </summary>
    Public gv_value As Integer
    Public gv_text As Object
    ''' <summary>
    ''' Server date cached by GetDate; when the query returns no rows it keeps whatever date it held
    ''' before.
    ''' </summary>
    Public mv_sysdate As Date
    ''' <summary>
    ''' Revision date copied from HSP_IN_DT by ChkSysLock, and only when the system is not locked.
    ''' </summary>
    Public Gv_RevDt As Date
    ''' <summary>
    ''' Text of the last message built by errmsg, kept after the dialog closes.
    ''' </summary>
    Public gv_err As String
    Public lstItems As Object
    ''' <summary>
    ''' Cut-off date text read from rule 56 by CutOffDateCheck.
    ''' </summary>
    Public strCutOffDt As String
    ''' <summary>
    ''' strStrDiv is set by GetStoreDivLoc; strCurr is split on "/" by CONVERT_TOWORD, which reads
    ''' part 2 as the grouping flag and part 3 as the decimal-unit name, so it needs at least four
    ''' parts.
    ''' </summary>
    Public strStrDiv, strCurr As String
    Public intStrLoc As Integer
    ''' <summary>
    ''' Filter selectors for FillNstRequestListBox and FillNstRequest: charge-wise filters on
    ''' chrg_cd, patient-wise filters on ip_no.
    ''' </summary>
    Public Const ConstChargeWise = 1
    Public Const ConstPatientWise = 2

    Public Const constIpNo As Integer = 1
    Public Const constIpName As Integer = 2
    Public Const constDcd As Integer = 3
    Public Const constReqDt As Integer = 4

    ''' <summary>
    ''' FilterType values for GetName choosing a doctor, patient or authority lookup.
    ''' </summary>
    Public Const ConstDocName As Integer = 1
    Public Const ConstPtnName As Integer = 2
    Public Const ConstAuthority As Integer = 3
    ''' <summary>
    ''' Message strings; setButtons fills m11 to m17 each time it runs.
    ''' </summary>
    Public m11, m12, m13, m14, m15, m16, m17, m18, m19, m20 As String

    ''' <summary>
    ''' Sizes are in twips; setRes800 divides each by 15 to get pixels, so 12000 and 9000 become 800
    ''' by 600.
    ''' </summary>
    Public Const frmWidth = 12000  '800
    Public Const frmHeight = 9000     '600

    Public Const conWardCd As Byte = 2
    Public GV_PRODUCTNAME As String = "CAREWORKS - HMIS"

    ''' <summary>
    ''' Word tables and digit buffer shared by both spell-out functions; each call refills units,
    ''' tens and the used denom slots, and mamt holds the 12 characters of the formatted amount.
    ''' </summary>
    Public units(20) As String
    Public tens(20) As String
    Public denom(20) As String
    Public mamt(20) As String

    ''' <summary>
    ''' Textbox background colours applied by TxtSetHandlers and its event handlers: grey for
    ''' read-only or disabled, white for editable, yellow while focused.
    ''' </summary>
    Private TextboxClrReadonly As Color = Color.FromArgb(242, 242, 242)
    Private TextboxClrEditable As Color = Color.White
    Private TextboxClrFocused As Color = Color.FromArgb(251, 249, 172)

    ''' <summary>
    ''' Chooses the connection that GetDataset uses; almost every query here passes Hospital and
    ''' reaches other databases through prefixes such as pharma.. or Fa_Ac_main.. in the SQL text.
    ''' </summary>
    Public Enum Databases As Integer
        Hospital = 0
        Pharma = 1
        Fa_Ac_Main = 2
        Attpaydb = 3
        LIS = 4
        EMR = 5
    End Enum

    ''' <summary>
    ''' Returns the GST registration number cached by hspname; until hspname has run it is Nothing.
    ''' </summary>
    Public ReadOnly Property GetHospitalGSTNo() As String
        Get
            Return _GetHospitalGSTNo
        End Get
    End Property
    Private _GetHospitalGSTNo As String

    ''' <summary>
    ''' Returns True when this is the only running process with this executable name; otherwise rule
    ''' 102 decides whether a second copy may keep running.
    ''' </summary>
    Public Function ChkPreviousInstance(ByVal frm As Form) As Boolean
        Dim cnt As Integer
        'Write Code to check Previous Instance
        cnt = UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName))
        ' GetProcessesByName includes the current process, so UBound is the count minus one; two
        ' running copies give an array of 2 and cnt = 1.
        If cnt > 0 Then
            Dim TblName, Field, Where As String

            TblName = "RULEMST"
            Field = "DATA1"
            Where = "ruleid=102"
            ' Only a DATA1 of exactly "N" blocks the second copy; any other value, including ""
            ' when the rule row is missing, lets it continue and the function returns False.
            If GetDcd1(Field, TblName, Where) = "N" Then
                MsgBox("Application is already open.", MsgBoxStyle.Critical, GV_PRODUCTNAME)
                ' Kill ends the process at once, after the modal message box is dismissed, without
                ' running form closing events.
                Process.GetCurrentProcess.Kill()
            End If
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Puts the hospital long name on the label and caches the GST number, then loads two logo
    ''' images from netid rows 1051 and 1052; frm is late-bound, so it must expose controls named
    ''' Image7 and Image6 or the call fails at run time.
    ''' </summary>
    Public Sub hspname(ByRef gv_ctrlname3 As Label, ByRef frm As Object)
        Dim ds As New DataSet
        ' ISNULL turns a missing GST number into an empty string so it can be stored in the String
        ' field without a DBNull conversion error.
        Mysql = "SELECT hsp_lng_nm, ISNULL(HspGSTRegNo,'') HspGSTRegNo FROM Hospital..instal"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                gv_ctrlname3.Text = ds.Tables(0).Rows(i).Item("hsp_lng_nm")
                _GetHospitalGSTNo = ds.Tables(0).Rows(i).Item("HspGSTRegNo")
            Next
        End If

        Mysql = "SELECT  * FROM netid WHERE srno = 1051"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ' The file path is netid.path & "\" & netid.tablename; Image.FromFile throws if
                ' that file is absent and keeps the file open while the image is alive.
                frm.Image7.Image = Image.FromFile(ds.Tables(0).Rows(i).Item("path") & "\" & (ds.Tables(0).Rows(i).Item("tablename")))
            Next
        End If

        Mysql = "SELECT  * FROM netid WHERE srno = 1052"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                frm.Image6.Image = Image.FromFile(ds.Tables(0).Rows(i).Item("path") & "\" & (ds.Tables(0).Rows(i).Item("tablename")))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Shows the stored message chosen by the global gv_mmodcode and gv_merrcode; the box style is
    ''' the sum of the vbyesno, icon and vbdefaultbutton columns, for example 4 (Yes/No) + 32
    ''' (question) + 256 (second button default) = 292.
    ''' </summary>
    Public Sub errmsg()
        Dim button As Object
        Mysql = "SELECT srno, msg, icon, ISNULL(title,'') title, mod_no, vbdefaultbutton, vbyesno, seconds " & _
                  "  FROM hospital..errmsg " & _
                  "WHERE  mod_no = " & gv_mmodcode & " AND srno = " & gv_merrcode
        ' GetDataReader fills the shared reader dr that the loop reads; CloseDataReader releases
        ' it at the end.
        GetDataReader(Mysql)
        If dr.HasRows = True Then
            ' If several rows match, one box appears per row and gv_response keeps the answer to
            ' the last one.
            Do While dr.Read
                If gv_value = 0 Then
                    button = CDbl(dr.Item("vbyesno")) + CDbl(dr.Item("icon")) + CDbl(dr.Item("vbdefaultbutton"))
                    gv_response = MsgBox(dr.Item("msg"), button, dr.Item("title").ToString)
                Else

                    gv_err = dr.Item("msg") & " " & gv_text & " " & gv_val
                    button = CDbl(dr.Item("vbyesno")) + CDbl(dr.Item("icon")) + CDbl(dr.Item("vbdefaultbutton"))
                    gv_response = MsgBox(gv_err, button, dr.Item("title").ToString)
                End If
            Loop
        Else
            ' With no stored message, gv_text followed by gv_val is shown under the product title,
            ' and only when gv_text is non-empty; otherwise nothing appears and gv_response is
            ' unchanged.
            If gv_text <> "" Then
                gv_err = gv_text & " " & gv_val
                gv_response = MsgBox(gv_err, button, GV_PRODUCTNAME)
            End If
        End If
        CloseDataReader(dr)
    End Sub
    ''' <summary>
    ''' Same behaviour as the parameterless overload, but the codes come from the parameters, which
    ''' hide the globals of the same name, so gv_mmodcode and gv_merrcode are neither read nor
    ''' changed.
    ''' </summary>
    Public Sub errmsg(ByVal gv_mmodcode As Int16, ByVal gv_merrcode As Int16)
        Dim button As Object
        Mysql = "SELECT srno, msg, icon, ISNULL(title,'') title, mod_no, vbdefaultbutton, vbyesno, seconds " & _
                  "  FROM hospital..errmsg " & _
                  "WHERE  mod_no = " & gv_mmodcode & " AND srno = " & gv_merrcode
        GetDataReader(Mysql)
        If dr.HasRows = True Then
            Do While dr.Read
                If gv_value = 0 Then
                    button = CDbl(dr.Item("vbyesno")) + CDbl(dr.Item("icon")) + CDbl(dr.Item("vbdefaultbutton"))
                    gv_response = MsgBox(dr.Item("msg"), button, dr.Item("title").ToString)
                Else

                    gv_err = dr.Item("msg") & " " & gv_text & " " & gv_val
                    button = CDbl(dr.Item("vbyesno")) + CDbl(dr.Item("icon")) + CDbl(dr.Item("vbdefaultbutton"))
                    gv_response = MsgBox(gv_err, button, dr.Item("title").ToString)
                End If
            Loop
        Else
            If gv_text <> "" Then
                gv_err = gv_text & " " & gv_val
                gv_response = MsgBox(gv_err, button, GV_PRODUCTNAME)
            End If
        End If
        CloseDataReader(dr)
    End Sub

    ''' <summary>
    ''' Treats the stored message as a composite format string filled from Args, for example msg
    ''' "Bill {0} saved" with Args "1024" gives "Bill 1024 saved"; a placeholder index beyond the
    ''' number of Args makes String.Format throw a FormatException.
    ''' </summary>
    Public Sub errmsg(ByVal gv_mmodcode As Int16, ByVal gv_merrcode As Int16, ByVal ParamArray Args() As String)
        ' Integer rather than Object, so in the fallback branch the box gets style 0, an OK button
        ' only.
        Dim button As Integer
        Dim title As String = ""

        Mysql = "SELECT msg, ISNULL(title,'') title, vbyesno, icon, vbdefaultbutton " & _
                   "   FROM hospital..errmsg " & _
                   "   WHERE  mod_no = " & gv_mmodcode & " AND srno = " & gv_merrcode
        GetDataReader(Mysql)

        If dr.HasRows = True Then
            Do While dr.Read
                button = CDbl(dr.Item("vbyesno")) + CDbl(dr.Item("icon")) + CDbl(dr.Item("vbdefaultbutton"))
                ' The String array is passed through as the Object array of String.Format, so each
                ' element fills one placeholder in order.
                gv_err = String.Format(dr.Item("msg"), Args)
                title = dr.Item("title").ToString
                If gv_value = 0 Then
                    gv_response = MsgBox(gv_err, button, title)
                Else
                    gv_err = gv_err & " " & gv_text & " " & gv_val
                    gv_response = MsgBox(gv_err, button, title)
                End If
            Loop
        Else
            If gv_text <> "" Then
                gv_err = gv_text & " " & gv_val
                gv_response = MsgBox(gv_err, button, GV_PRODUCTNAME)
            End If
        End If
        CloseDataReader(dr)
    End Sub

    ''' <summary>
    ''' Reads the current date from the server so every client uses the same date; SQL Server style
    ''' 103 returns dd/mm/yyyy text, which the implicit conversion to Date reads by the current
    ''' culture.
    ''' </summary>
    Public Function GetDate() As Date
        If DbType = DatabaseType.eOracle Then
            Mysql = "select sysdate from dual"
        ElseIf DbType = DatabaseType.eSqlServer Then
            Mysql = "select convert(char,getdate(),103)"
        End If
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        ' A NULL result falls back to "01/01/0001", the minimum Date; no rows at all leaves
        ' mv_sysdate as it was.
        If ds.Tables(0).Rows.Count > 0 Then mv_sysdate = IIf(IsDBNull(ds.Tables(0).Rows(0).Item(0)) = False, ds.Tables(0).Rows(0).Item(0), "01/01/0001")
        ds.Dispose()

        Return mv_sysdate
    End Function
    ''' <summary>
    ''' Returns the server time as text: style 108 gives hh:mi:ss in 24-hour form, and convert to
    ''' char without a length pads it to 30 characters; the Oracle branch returns the full sysdate
    ''' value as a string.
    ''' </summary>
    Public Function GetTime() As String
        Dim strTime As String
        If DbType = DatabaseType.eOracle Then
            Mysql = "select sysdate from dual"
        ElseIf DbType = DatabaseType.eSqlServer Then
            Mysql = "select convert(char,getdate(),108)"
        End If
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        ' A NULL value gives "00:00".
        If ds.Tables(0).Rows.Count > 0 Then strTime = IIf(IsDBNull(ds.Tables(0).Rows(0).Item(0)) = False, ds.Tables(0).Rows(0).Item(0), "00:00")
        Return strTime
    End Function
    ''' <summary>
    ''' Parses day-first text with "-", "." or "/" as separators, for example "dd-mm-yyyy": after
    ''' replacement the first "/" is at 3 and the last at 6, so day = Mid(1,2), month = Mid(4,2) and
    ''' year = Mid(7); DateSerial rolls overflow over, so month 13 becomes January of the following
    ''' year.
    ''' </summary>
    Public Function GetDateTime(ByVal strDt As String) As Date
        Dim dtResult As Date
        Dim strInputDate As String
        strInputDate = strDt
        strInputDate = Replace(strInputDate, "-", "/")
        strInputDate = Replace(strInputDate, ".", "/")

        'Take the DDMMYYYY date apart
        Dim j, k, mon, day, yr As Integer
        ' Text with no separator gives j = 0, and the Mid call for the day then gets a length of
        ' -1 and raises an error.
        j = InStr(strInputDate, "/") 'Returns the index of the first dash
        k = InStrRev(strInputDate, "/") 'Returns the index of the last dash

        'Take the DD part and convert it to Int. The day
        day = Mid(strInputDate, 1, Val(j) - 1)
        'Take the MM part and convert it to Int. The month
        mon = Mid(strInputDate, j + 1, k - (j + 1))
        'Take the YY part and convert it to Int. The year
        yr = Mid(strInputDate, k + 1)
        'Build the date from the given parts
        dtResult = DateSerial(yr, mon, day)
        Return dtResult
    End Function
    ''' <summary>
    ''' Checks a late-bound textbox: blank text is accepted untouched, text that IsDate rejects
    ''' under the current culture is cleared with a message and refocused, and valid text is
    ''' rewritten as dd/MM/yyyy.
    ''' </summary>
    Public Function cheDate(ByRef txtDate As Object) As Boolean
        If Trim(txtDate.Text) <> "" Then
            If Not (IsDate(txtDate.Text)) Then
                MsgBox("Invalid date", MsgBoxStyle.Information, GV_PRODUCTNAME)
                txtDate.Text = ""
                txtDate.Focus()
            Else
                txtDate.Text = VB6.Format(txtDate.Text, "dd/MM/yyyy")
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills three read-only textboxes with the years, months and days from dt1 up to the server
    ''' date from GetDate, and returns the given date unchanged.
    ''' </summary>
    Public Function GetYMD1(ByVal dt1 As Date, ByRef txty As TextBox, ByRef txtM As TextBox, ByRef txtD As TextBox) As Date
        Dim intYV, intMV, intDV As Integer
        Dim dt As Date

        ' dt is the date given, dt1 the server's date.
        dt = dt1
        dt1 = GetDate()
        ' DateDiff "m" counts month boundaries crossed, not whole months: from day 20 of one month
        ' to day 5 fourteen months later gives 14, so 1 year and 2 months before the day
        ' correction below.
        intYV = Int(DateDiff("m", dt, dt1) / 12)
        intMV = (DateDiff("m", dt, dt1)) Mod 12


        ' When the later day-of-month is smaller, the days borrow the length of the starting
        ' date's month; with a 31-day starting month, day 20 to day 5 gives 31 - 20 + 5 = 16 days.
        Select Case Month(dt)
            Case 1, 3, 5, 7, 8, 10, 12
                If DateAndTime.Day(dt) > DateAndTime.Day(dt1) Then
                    intDV = 31 - DateAndTime.Day(dt) + DateAndTime.Day(dt1)
                Else
                    intDV = DateAndTime.Day(dt1) - DateAndTime.Day(dt)
                End If

            Case 2
                ' February counts 29 days whenever the year divides by 4.
                If Year(dt) Mod 4 = 0 Then
                    If DateAndTime.Day(dt) > DateAndTime.Day(dt1) Then
                        intDV = 29 - DateAndTime.Day(dt) + DateAndTime.Day(dt1)
                    Else
                        intDV = DateAndTime.Day(dt1) - DateAndTime.Day(dt)
                    End If
                Else
                    If DateAndTime.Day(dt) > DateAndTime.Day(dt1) Then
                        intDV = 28 - DateAndTime.Day(dt) + DateAndTime.Day(dt1)
                    Else
                        intDV = DateAndTime.Day(dt1) - DateAndTime.Day(dt)
                    End If

                End If
            Case 4, 6, 9, 11
                If DateAndTime.Day(dt) > DateAndTime.Day(dt1) Then
                    intDV = 30 - DateAndTime.Day(dt) + DateAndTime.Day(dt1)
                Else
                    intDV = DateAndTime.Day(dt1) - DateAndTime.Day(dt)
                End If

        End Select

        ' The borrowed days cost one month: in the example above 2 months becomes 1, giving 1
        ' year, 1 month, 16 days.
        If DateAndTime.Day(dt) > DateAndTime.Day(dt1) Then
            intMV = intMV - 1
        End If
        ' A negative month count only arises when the boundary count is a multiple of 12; 12
        ' boundaries with an unreached day go from 1 year, -1 months to 0 years, 11 months.
        If intMV < 0 Then intMV = intMV + 12 : intYV = intYV - 1
        txty.Text = CStr(intYV)
        txtM.Text = CStr(intMV)
        txtD.Text = CStr(intDV)
        txty.ReadOnly = True
        txtM.ReadOnly = True
        txtD.ReadOnly = True
        Return dt
    End Function
    ''' <summary>
    ''' Parses day-first text like GetDateTime and shows the age in years, months and days up to the
    ''' local machine's date; on success it returns the parsed date and makes the boxes read-only,
    ''' and any rejected input clears all three boxes and returns the default Date.
    ''' </summary>
    Public Function GetYMD(ByVal strDt As String, ByRef txty As TextBox, ByRef txtM As TextBox, ByRef txtD As TextBox) As Date
        Dim d1 As Date
        Const MinYear As Integer = 1850
        Const MaxYear As Integer = 2200
        Dim strInputDate As String
        strInputDate = strDt
        ' Remove all "." and "-" characters with "/" character.
        strInputDate = Replace(strInputDate, "-", "/")
        strInputDate = Replace(strInputDate, ".", "/")

        'Take the DDMMYYYY date apart
        Dim j, k, mon, intDay, yr As Integer
        j = InStr(strInputDate, "/") 'Returns the index of the first dash
        k = InStrRev(strInputDate, "/") 'Returns the index of the last dash
        Dim intYear, intMonth, Day1, Ytot, Mtot, Dtot As Integer

        ' j equals k both when there is one separator and when there is none (0 = 0); either way
        ' the boxes are left untouched and the default Date is returned.
        If j = k Then ' Single /

            GoTo ExitGetYMD

        Else   ' Multiple /


            'Take the DD part and convert it to Int. The day
            intDay = Mid(strInputDate, 1, Val(j) - 1)
            'Take the MM part and convert it to Int. The month
            mon = Mid(strInputDate, j + 1, k - (j + 1))
            'Take the YY part and convert it to Int. The year
            yr = Mid(strInputDate, k + 1)

            ' The year must be after 1850 and not later than the current year.
            If Val(yr) <= MinYear Or Val(yr) > Year(Date.Today) Then
                txty.Text = ""
                txtM.Text = ""
                txtD.Text = ""

            Else
                If Not Len(yr) = 4 Then
                    txty.Text = ""
                    txtM.Text = ""
                    txtD.Text = ""
                Else

                    ' A day or month of 0 passes these range checks; DateSerial then counts back
                    ' one unit, so month 0 means December of the year before.
                    If Val(intDay) > 31 Or Val(intDay) < 0 Then
                        txty.Text = ""
                        txtM.Text = ""
                        txtD.Text = ""
                    Else
                        If Val(mon) > 12 Or Val(mon) < 0 Then
                            txty.Text = ""
                            txtM.Text = ""
                            txtD.Text = ""

                        Else
                            If Val(yr) > MaxYear Or Val(yr) < 0 Then
                                txty.Text = ""
                                txtM.Text = ""
                                txtD.Text = ""
                            Else

                                ' DateSerial rolls days beyond the month's end forward, so day 31
                                ' in a 30-day month becomes the 1st of the next month; a result
                                ' after today is rejected.
                                d1 = DateSerial(yr, mon, intDay)
                                If d1 > Date.Today Then
                                    txty.Text = ""
                                    txtM.Text = ""
                                    txtD.Text = ""
                                Else

                                    intYear = Year(Date.Today())
                                    intMonth = Month(Date.Today())
                                    Day1 = DateAndTime.Day(Date.Today())

                                    ' Dtot starts as the length of the current month, with the
                                    ' full Gregorian leap rule, and is the number of days borrowed
                                    ' when today's day is smaller than the birth day.
                                    Select Case intMonth
                                        Case 1
                                            Dtot = 31
                                        Case 2
                                            If intYear Mod 4 = 0 Then
                                                Dtot = 29
                                                If intYear Mod 100 = 0 Then
                                                    If intYear Mod 400 = 0 Then
                                                        Dtot = 29
                                                    Else
                                                        Dtot = 28
                                                    End If
                                                End If
                                            Else
                                                Dtot = 28
                                            End If
                                        Case 3
                                            Dtot = 31
                                        Case 4
                                            Dtot = 30
                                        Case 5
                                            Dtot = 31
                                        Case 6
                                            Dtot = 30
                                        Case 7
                                            Dtot = 31
                                        Case 8
                                            Dtot = 31
                                        Case 9
                                            Dtot = 30
                                        Case 10
                                            Dtot = 31
                                        Case 11
                                            Dtot = 30
                                        Case 12
                                            Dtot = 31

                                    End Select

                                    If Not Date.Today < d1 Then


                                        ' With today on day 5 of a 30-day month and a birth day of
                                        ' 20, days = 5 + 30 - 20 = 15, and one month is borrowed
                                        ' from the current month.
                                        If Day1 < intDay Then

                                            Dtot = Day1 + Dtot - intDay
                                            intMonth = intMonth - 1

                                            txtD.Text = CStr(Dtot)
                                            txtD.ReadOnly = True
                                        Else

                                            Dtot = Day1 - intDay

                                            txtD.Text = CStr(Dtot)
                                            txtD.ReadOnly = True
                                        End If
                                    Else

                                    End If

                                    If Not Date.Today < d1 Then

                                        ' If the current month, after any borrow, is before the
                                        ' birth month, a year is borrowed: current month 3 and
                                        ' birth month 7 give 3 + 12 - 7 = 8 months.
                                        If intMonth < mon Then

                                            Mtot = intMonth + 12 - mon
                                            intYear = intYear - 1

                                            txtM.Text = CStr(Mtot)
                                            txtM.ReadOnly = True
                                        Else

                                            Mtot = intMonth - mon
                                            txtM.Text = CStr(Mtot)
                                            txtM.ReadOnly = True
                                        End If
                                    End If
                                    If Not Date.Today < d1 Then
                                        ' Years are the current year, after any borrow, minus the
                                        ' birth year; an equal or earlier year shows "0".
                                        If intYear > yr Then

                                            Ytot = intYear - yr
                                            txty.Text = CStr(Ytot)
                                            txty.ReadOnly = True


                                        Else
                                            txty.Text = "0"
                                            txty.ReadOnly = True

                                        End If
                                    End If
                                    Return d1
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If

' Every rejected input path ends here, and the function then returns the default Date.
ExitGetYMD:

    End Function
    ''' <summary>
    ''' Starts each external program listed under netid row 6001, using path &amp; "\" &amp;
    ''' tablename as the command line; Shell raises an error if that file cannot be started.
    ''' </summary>
    Public Sub HotKey()
        Mysql = "Select PATH,TABLENAME from hospital..netid where srno =6001"
        Dim ds As New DataSet
        Dim ret As Object
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For iCnt As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ret = Shell(ds.Tables(0).Rows(iCnt).Item("PATH") & "\" & ds.Tables(0).Rows(iCnt).Item("TABLENAME"), AppWinStyle.NormalFocus)
            Next

        End If
        ds.Dispose()
    End Sub

    ''' <summary>
    ''' Runs any caller-supplied query against the Hospital connection and returns the first column
    ''' of the last row as text; NULL values and empty results both give "".
    ''' </summary>
    Public Function GetFieldValue(ByRef strQuery As String) As String
        GetFieldValue = ""
        Dim ds As New DataSet
        ds = GetDataset(strQuery, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                GetFieldValue = IIf(IsDBNull(ds.Tables(0).Rows(i).Item(0)) = True, "", ds.Tables(0).Rows(i).Item(0))
            Next
        End If
        Return GetFieldValue
    End Function
    ''' <summary>
    ''' Copies rev_dt of the last HSP_IN_DT row into RevDate and returns it; with no rows it returns
    ''' whatever RevDate already held.
    ''' </summary>
    Public Function GetRevDate() As Date
        Mysql = "Select rev_dt from Hsp_in_dt"
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                RevDate = ds.Tables(0).Rows(i).Item(0)
            Next
        End If
        ds.Dispose()
        Return RevDate
    End Function
    ''' <summary>
    ''' Loads the stored date format into strDateFormat, appending "" so a NULL becomes an empty
    ''' string, and then works out the machine's own date order.
    ''' </summary>
    Public Sub GetDateFormat()
        Mysql = "Select DateFormat from hospital..Instal"
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                strDateFormat = ds.Tables(0).Rows(i).Item("DateFormat") & ""
            Next
        End If

        ' CDate reads "01/02/2001" by the current culture: a day-first culture yields February,
        ' month 2, and a month-first culture yields January, month 1.
        If Month(CDate("01/02/2001")) = 2 Then
            strCtrPanelDateFormat = "DD/MM/YYYY"
        Else
            strCtrPanelDateFormat = "MM/DD/YYYY"
        End If

    End Sub
    ''' <summary>
    ''' Returns DATA1 of rule 12, or 0 when the rule row is missing or NULL; the result is an
    ''' Object, so it may hold text rather than a number.
    ''' </summary>
    Public Function setHospScheme() As Object
        setHospScheme = 0
        Mysql = "SELECT DATA1 FROM hospital..RULEMST WHERE RULEID = 12"
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                setHospScheme = IIf(IsDBNull(ds.Tables(0).Rows(i).Item("data1")), 0, ds.Tables(0).Rows(i).Item("data1"))
            Next
        Else
            setHospScheme = 0
        End If
    End Function

    ''' <summary>
    ''' Looks up the description of a code within a code group; doubling single quotes keeps values
    ''' that contain apostrophes inside the string literals; the last row wins and no rows give "".
    ''' </summary>
    Public Function GetDcd(ByRef Typ As String, ByRef cd As String) As String
        GetDcd = ""
        Mysql = " Select CODEDESC from hospital..codedtl where GRPCODE = '" & Replace(Typ, "'", "''") & "' and CODE='" & Replace(cd, "'", "''") & "'"
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                GetDcd = ds.Tables(0).Rows(i).Item("CODEDESC")
            Next
        Else
            GetDcd = ""
        End If
        ds.Dispose() : ds = Nothing
    End Function

    '==========================================================
    '   ''This Function Take 1) Field Name 2) Table Name 3 ) Where Condition 
    Public Function GetDcd(ByRef FieldName As String, ByRef TableName As String, ByRef WhereClause As String, Optional ByVal ForDatabase As Databases = Databases.Hospital) As String
        ' Field, table and where text are pasted into the query as given, so they must be valid
        ' SQL fragments; an empty where clause omits WHERE; returns the first row's first column
        ' as text, or "" for NULL or no rows.
        Mysql = "SELECT " & FieldName & " FROM  " & TableName
        If WhereClause.ToString <> "" Then Mysql &= " WHERE " & WhereClause
        Dim ds As New DataSet : GetDcd = ""
        ds = GetDataset(Mysql, ForDatabase)
        If ds.Tables(0).Rows.Count > 0 Then
            GetDcd = IIf(IsDBNull(ds.Tables(0).Rows(0).Item(0)) = True, "", ds.Tables(0).Rows(0).Item(0).ToString)
        Else : GetDcd = ""
        End If
        ds.Dispose() : ds = Nothing
    End Function
    ''' <summary>
    ''' Always appends WHERE, so sWhere must not be empty; the last row's first column is returned,
    ''' and that column must not be NULL, since DBNull cannot be converted to String here.
    ''' </summary>
    Public Function GetDcd1(ByRef sDcdFieldName As String, ByRef sTable As String, ByRef sWhere As String) As String
        'This Function Take 1) String Field Name 2) Table Name 3 ) Where Condition 
        Mysql = "Select " & sDcdFieldName & " from  " & sTable & " Where " & sWhere
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                GetDcd1 = ds.Tables(0).Rows(i).Item(0)
            Next
        Else
            GetDcd1 = ""
        End If
        ds.Dispose() : ds = Nothing
    End Function

    'Code for gettiing path from NETID table
    Private Function GetNetID(ByVal IntSrno As Integer) As String
        ' Builds path\tablename in SQL; with the default null concatenation setting a NULL in
        ' either column makes the whole value NULL, which comes back as ""; any error is shown and
        ' "" is returned.
        Dim strPath As String = ""
        Try
            strQuery = "SELECT [PAth] + '\' + [tablename]  path from NETID where SRNO =" & IntSrno
            Dim drClone As Object
            ' GetDataReaderObj returns a separate reader, so the shared dr used by errmsg is not
            ' disturbed; it is closed through F2Help.CloseDataReader.
            drClone = GetDataReaderObj(strQuery)
            If drClone.HASROWS = True Then
                While drClone.read
                    strPath = IIf(IsDBNull(drClone.item("Path")) = True, "", drClone.item("Path"))
                End While
            End If
            F2Help.CloseDataReader(drClone)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try
        Return strPath.ToString
    End Function
    '==========================================================
    'Code start
    Public Function Cd_DCDValue(ByVal lngType As Long, ByVal intCd As Integer) As String
        ' Returns the Dcd text for a type and code pair from Cd_Dcd; the last row wins and no rows
        ' give "".
        Dim ds As New DataSet
        Mysql = "Select Dcd from Cd_Dcd where Typ = " & lngType & " and Cd = " & intCd
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                Cd_DCDValue = ds.Tables(0).Rows(i).Item("Dcd")
            Next
        Else
            Cd_DCDValue = ""
        End If
        ds.Dispose()
    End Function

    ''================================================================================
    'Name of Function: ChkSysLock
    'Synopsis:         This function Check Whether System is Lock or Not.If Lock Then It Shutdown Application.
    'Return:           If system is lock then it will return -1
    '================================================================================
    Public Function ChkSysLock() As Boolean
        ' Reads HSP_IN_DT: a sys_lck of "0" shows stored message 100/13 and then ends the process;
        ' any other value stores rev_dt in Gv_RevDt and returns False; with no rows it returns
        ' False and Gv_RevDt is left unchanged.
        Dim Ds As New DataSet

        Mysql = "SELECT rev_dt,sys_lck FROM hospital.dbo.HSP_IN_DT"
        Ds = GetDataset(Mysql, Databases.Hospital)
        If Ds.Tables(0).Rows.Count > 0 Then
            For lvCnt As Integer = 0 To Ds.Tables(0).Rows.Count - 1
                If Ds.Tables(0).Rows(lvCnt).Item("sys_lck") = "0" Then
                    gv_mmodcode = 100
                    gv_merrcode = 13
                    errmsg()
                    ' MsgBox is modal, so the process ends only after the user dismisses the lock
                    ' message.
                    Process.GetCurrentProcess.Kill()
                    ChkSysLock = True
                Else
                    Gv_RevDt = Ds.Tables(0).Rows(lvCnt).Item("rev_dt")
                    ChkSysLock = False
                End If
            Next
        End If
        Ds.Dispose()
    End Function
    ''================================================================================
    'Name of Function: CalcROffDiff
    'Synopsis:         This function calculates the round off difference.
    '                  Example: If input value is 5.55 then return value is .45
    ' Return:          Round off difference.
    ''================================================================================

    Public Function CalcROff(ByVal ActualAmt As Double, Optional ByRef ConcAmt As Double = 0) As Double
        ' Rounds the net amount ActualAmt - ConcAmt to whole units and returns it, writing the
        ' adjustment back into ConcAmt; 5.55 gives CLng 6, so ConcAmt = 0.45 and the result is
        ' 6.00, while 5.25 gives ConcAmt = -0.25 and 5.00.
        Dim diffAmt As Double
        Dim tempAmt As Double
        diffAmt = ActualAmt - ConcAmt
        ' A net amount of zero returns 0 and leaves ConcAmt as passed in.
        If Val(diffAmt) = 0 Then Exit Function
        tempAmt = Math.Round(CLng(Val(diffAmt)) - Val(diffAmt), 2)
        ' CLng rounds halves to even, so the adjustment lies between -0.5 and 0.5; it reaches 0.5
        ' only for values such as 5.5 (CLng 6), and the else branch then turns it into -0.5,
        ' giving 5.00, while 4.5 gives CLng 4, -0.5 and 4.00.
        If tempAmt < 0.5 Then 'Round Down logic for less than equal ro 49 paisa

            ConcAmt = tempAmt

        Else  'for .5 or greater than 50 paise
            ConcAmt = (1 - (tempAmt)) * -1
        End If
        ' Format returns text with two decimals, which is converted back to Double on return.
        CalcROff = Format((Val(diffAmt)) + Val(ConcAmt), "#0.00")

    End Function
    ''' <summary>
    ''' Rounds to a whole number with halves going away from zero and returns the rounded value
    ''' minus the original, placing the rounded value in AmountRounded: 10.5 gives 11 and +0.50,
    ''' 10.49 gives 10 and -0.49; any error shows a message and returns 0.
    ''' </summary>
    Public Function CalROffDiff(ByVal AmountOriginal As Double, ByRef AmountRounded As Double) As Double
        Dim dblDiff As Double = 0

        Try
            AmountRounded = Math.Round(AmountOriginal, 0, MidpointRounding.AwayFromZero)
            dblDiff = AmountRounded - AmountOriginal
            If dblDiff <> 0 Then
                'we have to round differnce to avoid infinute difference
                dblDiff = VB6.Format(dblDiff, "#0.00")
            End If

            CalROffDiff = dblDiff


        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, ex.Source)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the user answers Yes to the exit question.
    ''' </summary>
    Public Function ExitProc(ByVal Caption As String, Optional ByVal FAchk As Boolean = False) As Boolean

        If MsgBox("Do you want to exit?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, GV_PRODUCTNAME) = MsgBoxResult.Yes Then
            ExitProc = True
        Else
            ExitProc = False

        End If
    End Function
    ''' <summary>
    ''' Same Yes/No exit question as ExitProc, taking a form instead of the optional flag; True only
    ''' on Yes.
    ''' </summary>
    Public Function ExitFormProc(ByVal Caption As String, ByVal frm As Form) As Boolean

        If MsgBox("Do you want to exit?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, GV_PRODUCTNAME) = MsgBoxResult.Yes Then
            ExitFormProc = True
        Else
            ExitFormProc = False

        End If
    End Function

    ''' <summary>
    ''' Type 1 returns the text as given; type 2 blanks anything Val reads as zero, such as "0.00"
    ''' or non-numeric "abc"; any other type returns Nothing.
    ''' </summary>
    Public Function fmDis(ByVal lvtype As Integer, ByVal lvdata As String) As String
        If lvtype = 1 Then
            fmDis = IIf(IsDBNull(lvdata), "", lvdata)
        ElseIf lvtype = 2 Then
            fmDis = IIf(IsDBNull(lvdata) = True Or Val(lvdata) = 0, "", lvdata)
        End If
    End Function
    ''' <summary>
    ''' Spells a positive amount in words: the whole part as at most nine digits in two-digit
    ''' groups, then the fraction as two digits named by part 3 of strCurr; a part 2 of "N" gives
    ''' crore and lakh groups, anything else billion and million labels.
    ''' </summary>
    Public Function CONVERT_TOWORD(ByVal amt As Double) As String
        Dim n As String
        Dim i As Integer
        Dim amtfrmt() As String = Split(strCurr, "/")
        ' Zero returns an empty string; strCurr must already hold at least four "/"-separated
        ' parts or the indexing below fails.
        If amt = 0 Then Return ""
        CONVERT_TOWORD = " "

        units(0) = "One "
        units(1) = "Two "
        units(2) = "Three "
        units(3) = "Four "
        units(4) = "Five "
        units(5) = "Six "
        units(6) = "Seven "
        units(7) = "Eight "
        units(8) = "Nine "
        units(9) = "Ten "
        units(10) = "Eleven "
        units(11) = "Twelve "
        units(12) = "Thirteen "
        units(13) = "Fourteen "
        units(14) = "Fifteen "
        units(15) = "Sixteen "
        units(16) = "Seventeen "
        units(17) = "Eighteen "
        units(18) = "Nineteen "
        units(19) = "Twenty "

        tens(0) = "Ten "
        tens(1) = "Twenty "
        tens(2) = "Thirty "
        tens(3) = "Forty "
        tens(4) = "Fifty "
        tens(5) = "Sixty "
        tens(6) = "Seventy "
        tens(7) = "Eighty "
        tens(8) = "Ninety "
        If UCase(amtfrmt(2)) = "N" Or LCase(amtfrmt(2)) = "N" Then
            denom(0) = "Crores"
            denom(2) = "Lakhs"
        Else
            denom(0) = "Billions"
            denom(2) = "Millions"
        End If
        denom(4) = "Thousand"
        denom(6) = "Hundred"
        denom(9) = "And "
        ' The picture gives 12 characters: slots 0-1, 2-3 and 4-5 are the two-digit groups, 6 the
        ' hundreds digit, 7-8 the last two digits, 9 the decimal point and 10-11 the fraction; the
        ' slots assume at most nine whole digits.
        n = Format(amt, "000000000.00")

        For i = 0 To 11
            mamt(i) = Mid(n, i + 1, 1)
        Next i

        ' Changing i inside the loop makes it visit 0, 2, 4, 6, then 7 (6 - 1 + 2), 9 and 10 (9 -
        ' 1 + 2); slots 7 and 10 use empty denom entries, so only their words are added.
        For i = 0 To 11 Step 2
            If i = 6 Then
                If Val(mamt(i)) > 0 Then CONVERT_TOWORD = CONVERT_TOWORD & units(Val(mamt(i)) - 1) & denom(i) & " "
                ' "And" goes before the last two digits only when there is no fraction, a hundreds
                ' digit and a non-zero tens or units digit, so 105 gives "One Hundred And Five
                ' Only."; with a fraction the "And" from denom(9) comes before the fraction words
                ' instead.
                If Val(mamt(10)) = 0 And Val(mamt(11)) = 0 And Val(mamt(i)) > 0 And (Val(mamt(i + 1)) <> 0 Or Val(mamt(i + 2)) <> 0) Then CONVERT_TOWORD = CONVERT_TOWORD & "And "
                i = i - 1
            ElseIf i = 9 Then
                If Val(mamt(10)) > 0 Or Val(mamt(11)) > 0 Then CONVERT_TOWORD = CONVERT_TOWORD & denom(i)
                i = i - 1
            Else
                ' Worked example in crore/lakh mode, 1234567.50 formatted as "001234567.50": 12
                ' gives "Twelve Lakhs", 34 "Thirty Four Thousand", 5 "Five Hundred", 67 "Sixty
                ' Seven", then "And", 50 "Fifty", the decimal name and " Only."
                If Val(mamt(i)) = 0 And Val(mamt(i + 1)) > 0 Then
                    CONVERT_TOWORD = CONVERT_TOWORD & units(Val(mamt(i + 1)) - 1)
                    ' A single 1 in the crore or lakh group drops the trailing "s", giving "One
                    ' Lakh" rather than "One Lakhs".
                    If Val(mamt(i + 1)) = 1 And (denom(i) = "Crores" Or denom(i) = "Lakhs") Then
                        CONVERT_TOWORD = CONVERT_TOWORD & Left(denom(i), Len(denom(i)) - 1) & " "
                    Else
                        CONVERT_TOWORD = CONVERT_TOWORD & denom(i) & " "
                    End If
                ElseIf Val(mamt(i)) > 0 And Val(mamt(i + 1)) = 0 Then
                    CONVERT_TOWORD = CONVERT_TOWORD & tens(Val(mamt(i)) - 1) & denom(i) & " "
                ElseIf Val(mamt(i)) > 0 And Val(mamt(i + 1)) > 0 Then
                    ' Pairs from 11 to 20 use the teens entries directly, so 12 maps to units(11)
                    ' = "Twelve "; larger pairs combine a tens word with a units word.
                    If Val(mamt(i) & mamt(i + 1)) <= 20 Then
                        CONVERT_TOWORD = CONVERT_TOWORD & units(Val(mamt(i) & mamt(i + 1)) - 1) & denom(i) & " "
                    ElseIf Val(mamt(i) & mamt(i)) >= 20 Then
                        CONVERT_TOWORD = CONVERT_TOWORD & tens(Val(mamt(i)) - 1) & units(Val(mamt(i + 1)) - 1) _
                                     & denom(i) & " "
                    End If
                End If
            End If
        Next i
        If Val(mamt(10)) > 0 Or Val(mamt(11)) > 0 Then
            CONVERT_TOWORD = CONVERT_TOWORD & amtfrmt(3) & " Only."
        Else
            'For A simple Number 
            CONVERT_TOWORD = CONVERT_TOWORD & "Only."
        End If


    End Function
    ''' <summary>
    ''' Spells an amount exactly as CONVERT_TOWORD does, except when the million/lakh group holds a
    ''' single digit other than a one-lakh case: 500000 becomes "Five Hundred Thousand Only."
    ''' instead of "Five Lakhs Only.", and in million mode 100000 becomes "One Hundred Thousand".
    ''' </summary>
    Public Function CONVERT_TOWORDnEW(ByVal amt As Double) As String
        Dim n As String
        Dim i As Integer
        Dim amtfrmt() As String = Split(strCurr, "/")
        If amt = 0 Then Return ""
        CONVERT_TOWORDnEW = " "

        units(0) = "One "
        units(1) = "Two "
        units(2) = "Three "
        units(3) = "Four "
        units(4) = "Five "
        units(5) = "Six "
        units(6) = "Seven "
        units(7) = "Eight "
        units(8) = "Nine "
        units(9) = "Ten "
        units(10) = "Eleven "
        units(11) = "Twelve "
        units(12) = "Thirteen "
        units(13) = "Fourteen "
        units(14) = "Fifteen "
        units(15) = "Sixteen "
        units(16) = "Seventeen "
        units(17) = "Eighteen "
        units(18) = "Nineteen "
        units(19) = "Twenty "

        tens(0) = "Ten "
        tens(1) = "Twenty "
        tens(2) = "Thirty "
        tens(3) = "Forty "
        tens(4) = "Fifty "
        tens(5) = "Sixty "
        tens(6) = "Seventy "
        tens(7) = "Eighty "
        tens(8) = "Ninety "
        If UCase(amtfrmt(2)) = "N" Or LCase(amtfrmt(2)) = "N" Then
            denom(0) = "Crores"
            denom(2) = "Lakhs"
        Else
            denom(0) = "Billions"
            denom(2) = "Millions"
        End If
        denom(4) = "Thousand"
        denom(6) = "Hundred"
        denom(9) = "And "
        n = Format(amt, "000000000.00")

        For i = 0 To 11
            mamt(i) = Mid(n, i + 1, 1)
        Next i

        For i = 0 To 11 Step 2
            If i = 6 Then
                If Val(mamt(i)) > 0 Then CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & units(Val(mamt(i)) - 1) & denom(i) & " "
                If Val(mamt(10)) = 0 And Val(mamt(11)) = 0 And Val(mamt(i)) > 0 And (Val(mamt(i + 1)) <> 0 Or Val(mamt(i + 2)) <> 0) Then CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & "And "
                i = i - 1
            ElseIf i = 9 Then
                If Val(mamt(10)) > 0 Or Val(mamt(11)) > 0 Then CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & denom(i)
                i = i - 1
            Else
                If Val(mamt(i)) = 0 And Val(mamt(i + 1)) > 0 Then
                    CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & units(Val(mamt(i + 1)) - 1)
                    If Val(mamt(i + 1)) = 1 And (denom(i) = "Crores" Or denom(i) = "Lakhs") Then
                        CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & Left(denom(i), Len(denom(i)) - 1) & " "
                    Else
                        ' For slot 2 the word is followed by denom(6), "Hundred", and "Thousand"
                        ' is added only when the thousands group is 00, so 5 in slot 3 with 000
                        ' after it reads "Five Hundred Thousand".
                        If i = 2 Then
                            CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & denom(2 + 4) & " "
                            If Val(mamt(4)) = 0 And Val(mamt(5)) = 0 Then CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & denom(4) & " "
                        Else
                            CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & denom(i) & " "
                        End If
                    End If
                ElseIf Val(mamt(i)) > 0 And Val(mamt(i + 1)) = 0 Then
                    CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & tens(Val(mamt(i)) - 1) & denom(i) & " "
                ElseIf Val(mamt(i)) > 0 And Val(mamt(i + 1)) > 0 Then
                    If Val(mamt(i) & mamt(i + 1)) <= 20 Then
                        CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & units(Val(mamt(i) & mamt(i + 1)) - 1) & denom(i) & " "
                    ElseIf Val(mamt(i) & mamt(i)) >= 20 Then
                        CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & tens(Val(mamt(i)) - 1) & units(Val(mamt(i + 1)) - 1) _
                                     & denom(i) & " "
                    End If
                End If
            End If
        Next i
        If Val(mamt(10)) > 0 Or Val(mamt(11)) > 0 Then
            CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & amtfrmt(3) & " Only."
        Else
            'For A simple Number 
            CONVERT_TOWORDnEW = CONVERT_TOWORDnEW & "Only."
        End If


    End Function

    ''' <summary>
    ''' Returns SQL text, not results: with the default flag it selects purchase-order references of
    ''' receipts dated after the rule 56 cut-off, with True it selects purchase-order ids dated
    ''' after it; when no active rule row exists it returns "".
    ''' </summary>
    Public Function CutOffDateCheck(Optional ByVal PoDateCheck As Boolean = False) As String
        Dim ds As New DataSet
        Mysql = "Select data1 from hospital..Rulemst where ruleid = 56 and detflag='Y'"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ' The stored cut-off is kept in strCutOffDt, then reformatted as yyyy-mm-dd text
                ' so the server reads the literal without depending on its language settings.
                strCutOffDt = CStr(ds.Tables(0).Rows(i).Item("data1"))
                If PoDateCheck = False Then
                    CutOffDateCheck = "select distinct rcpdetailporef from pharma..rcpt_main a, pharma..rcpt_detail b " & _
                    " where a.rcpmaingen=b.rcpdetailimcode and rcpmaindt > '" & VB6.Format(strCutOffDt, "yyyy-mm-dd") & "' "
                ElseIf PoDateCheck = True Then
                    CutOffDateCheck = "select distinct pomainidn from pharma..Po_Header a " & _
                    " where a.pomaindate > '" & VB6.Format(strCutOffDt, "yyyy-mm-dd") & "'"
                End If
            Next
        Else
            CutOffDateCheck = ""
        End If
        ds.Dispose()
    End Function
    ''' <summary>
    ''' Loads the current user's defaults from var_def, using the user id held in the application's
    ''' registry settings, and puts them into late-bound list controls through SelectedValue.
    ''' </summary>
    Public Sub DefaultValue(ByVal CashDept As Object, ByVal WingCd As Object, ByVal ptnclscd As Object, Optional ByVal VouchDeptCd As Object = Nothing)
        Dim Typecd As String
        Dim ds As New DataSet
        Dim UsrID As String
        Dim i, j As Integer
        UsrID = GetSetting("SS-CareWorks", "Main", "UserId", "")
        Mysql = "select csh_dept_cd,wing_cd ,vch_chrg_cd,ptn_cls_cd from hospital..var_def where usr_id = '" & Replace(UsrID, "'", "''") & "'"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Each inner loop sets the same value once per list item, so the outcome is one
                ' assignment; an empty list is left untouched.
                For j = 0 To CashDept.Items.Count - 1
                    Typecd = ds.Tables(0).Rows(i).Item("csh_dept_cd")
                    CashDept.SelectedValue = Typecd
                Next
                For j = 0 To WingCd.Items.Count - 1
                    Typecd = ds.Tables(0).Rows(i).Item("wing_cd")
                    WingCd.SelectedValue = Typecd
                Next
                For j = 0 To ptnclscd.Items.Count - 1
                    Typecd = ds.Tables(0).Rows(i).Item("ptn_cls_cd")
                    ptnclscd.SelectedValue = Typecd
                Next
                ' TypeName of Nothing is "Nothing", so the voucher department control is set only
                ' when the caller passes one.
                If TypeName(VouchDeptCd) <> "Nothing" Then
                    Typecd = ds.Tables(0).Rows(i).Item("vch_chrg_cd")
                    VouchDeptCd.SelectedValue = Typecd
                End If
            Next i
        End If
        ds.Dispose()
    End Sub

    ''' <summary>
    ''' Same defaults as DefaultValue, written into textboxes; a wing code of 0 shows as blank.
    ''' </summary>
    Public Sub DefaultValue1(ByVal CashDept As TextBox, ByVal WingCd As TextBox, Optional ByVal VouchDeptCd As TextBox = Nothing)
        Dim UsrID As String
        Dim ds As New DataSet
        Dim i As Integer
        UsrID = GetSetting("SS-CareWorks", "Main", "UserId", "")
        Mysql = "select csh_dept_cd,wing_cd ,vch_chrg_cd from hospital..var_def where usr_id = '" & Replace(UsrID, "'", "''") & "'"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                CashDept.Text = ds.Tables(0).Rows(i).Item("csh_dept_cd")
                If ds.Tables(0).Rows(i).Item("wing_cd") = 0 Then WingCd.Text = "" Else WingCd.Text = ds.Tables(0).Rows(i).Item("wing_cd")
                If TypeName(VouchDeptCd) <> "Nothing" Then VouchDeptCd.Text = ds.Tables(0).Rows(i).Item("vch_chrg_cd")
            Next
        End If
        ds.Dispose()
    End Sub
    ''' <summary>
    ''' Builds the full name as title plus last, first and middle names: "O" looks up a patient
    ''' number and "I" an inpatient number through ip_ptn_vst; other types, no rows and non-numeric
    ''' text (Val gives 0) return "".
    ''' </summary>
    Public Function DisplayPtnName(ByVal Typ As String, ByVal ptnno As TextBox) As String
        Dim ds As New DataSet, strSQL As String = "", i As Integer = 0

        Select Case UCase(Typ)
            Case "O"
                strSQL = "select (dcd + ' '  + ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) PtnName  from hospital..ptn_mst1 , hospital..cd_dcd where  ptn_mst1.ttl_cd = cd_dcd.cd And Typ = 3 And ptn_no =  " & Val(ptnno.Text)
            Case "I"
                strSQL = "select (dcd + ' '  + ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) PtnName   from hospital..ptn_mst1 , hospital..ip_ptn_vst , hospital..cd_dcd where  ptn_mst1.ttl_cd = cd_dcd.cd And Typ = 3 And ip_ptn_vst.ptn_no = ptn_mst1.ptn_no  and ip_ptn_vst.ip_no = " & Val(ptnno.Text)
        End Select
        If strSQL <> "" Then
            ds = GetDataset(strSQL, Databases.Hospital)
            If ds.Tables(0).Rows.Count > 0 Then
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    DisplayPtnName = ds.Tables(0).Rows(i).Item("ptnname")
                Next
            Else
                DisplayPtnName = ""
            End If
            ds.Dispose()
        Else
            DisplayPtnName = ""
        End If
    End Function
    ''' <summary>
    ''' Adds five columns in the order FillNstRequestListBox writes its sub-items; calling it again
    ''' on the same list adds a second set of columns.
    ''' </summary>
    Public Sub SetListHeader(ByVal Lst As ListView)
        Dim ColHead As ColumnHeader
        With Lst
            ColHead = Lst.Columns.Add("reqno", "Request No", 1000)
            ColHead = Lst.Columns.Add("ipno", "Ip No", 1000)
            ColHead = Lst.Columns.Add("name", "Name", 3000)
            ColHead = Lst.Columns.Add("wardno", "Ward", 1000)
            ColHead = Lst.Columns.Add("reqdate", "Request Date And Time", 1000)
            Lst.View = View.Details
        End With
    End Sub
    ''' <summary>
    ''' Lists requests whose lines are not yet at ord_status 5, with ward description from cd_dcd
    ''' type 2 and patient name; the list is cleared only when rows come back, so an empty result
    ''' leaves earlier items in place.
    ''' </summary>
    Public Sub FillNstRequestListBox(ByVal Lst As ListView, ByVal Typ As Integer, ByVal Filter1 As Long, Optional ByVal Filter2 As Integer = 0)
        Dim MyTime As String
        Dim ds As New DataSet
        Mysql = "select Distinct a.req_no,dcd,a.ip_no,req_date,req_time,(ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) Ptnname " & _
                " from hospital..nst_tst_ord_det a,hospital..ip_ptn_vst b,hospital..cd_dcd c ,hospital..ptn_mst1 d " & _
                " where a.ip_no=b.ip_no and b.wrd_Cd = c.cd and c.typ=2 and " & _
                " a.req_no <> 0 and d.ptn_no = b.ptn_no "

        Select Case Typ
            ' Charge-wise filters by chrg_cd and patient-wise by inpatient number; any other Typ
            ' adds no filter.
            Case ConstChargeWise
                Mysql &= " and chrg_cd= " & Filter1
            Case ConstPatientWise
                Mysql &= " and a.ip_no = " & Filter1
        End Select
        ' Status 5 is what NstSave writes, so saved lines drop out of these lists.
        Mysql &= " and ord_status <> 5"

        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            Lst.Items.Clear()
            For iCnt As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ' Items(iCnt) relies on the Clear above so that each new row's index matches iCnt.
                Lst.Items.Add(ds.Tables(0).Rows(iCnt).Item("Req_no"))
                Lst.Items(iCnt).SubItems.Add(ds.Tables(0).Rows(iCnt).Item("ip_no"))
                Lst.Items(iCnt).SubItems.Add(ds.Tables(0).Rows(iCnt).Item("Ptnname"))
                Lst.Items(iCnt).SubItems.Add(ds.Tables(0).Rows(iCnt).Item("dcd"))
                ' Date and time come from separate columns and are shown as dd/MM/yyyy HH:mm.
                MyTime = Format(ds.Tables(0).Rows(iCnt).Item("req_date"), "dd/MM/yyyy") & " " & Format(ds.Tables(0).Rows(iCnt).Item("req_time"), "HH:mm")
                Lst.Items(iCnt).SubItems.Add(MyTime)
            Next
            If Lst.Items.Count > 0 Then
                Lst.Visible = True
                Lst.Items(0).Selected = True
                Lst.Focus()
            End If
        End If
        ds.Dispose()
    End Sub
    ''' <summary>
    ''' Runs the same query as FillNstRequestListBox but returns one row as text joined by "||" in
    ''' the order request, inpatient number, name, ward, date and time; with several rows only the
    ''' last is returned, and no rows give "".
    ''' </summary>
    Public Function FillNstRequest(ByVal Typ As Integer, ByVal Filter1 As Long, Optional ByVal Filter2 As Integer = 0) As String
        Dim MyTime, Nstnumber, Ipnumber, Ptnname, dcd As String
        Dim ds As New DataSet
        Mysql = "select Distinct a.req_no,dcd,a.ip_no,req_date,req_time,(ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) Ptnname " & _
                " from hospital..nst_tst_ord_det a,hospital..ip_ptn_vst b,hospital..cd_dcd c ,hospital..ptn_mst1 d " & _
                " where a.ip_no=b.ip_no and b.wrd_Cd = c.cd and c.typ=2 and " & _
                " a.req_no <> 0 and d.ptn_no = b.ptn_no "


        Select Case Typ
            Case ConstChargeWise
                Mysql &= " and chrg_cd= " & Filter1
            Case ConstPatientWise
                Mysql &= " and a.ip_no = " & Filter1
        End Select
        Mysql &= " and ord_status <> 5"

        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For iCnt As Integer = 0 To ds.Tables(0).Rows.Count - 1
                Nstnumber = ds.Tables(0).Rows(iCnt).Item("Req_no")
                dcd = ds.Tables(0).Rows(iCnt).Item("dcd")
                Ipnumber = ds.Tables(0).Rows(iCnt).Item("ip_no")
                Ptnname = ds.Tables(0).Rows(iCnt).Item("Ptnname")
                MyTime = Format(ds.Tables(0).Rows(iCnt).Item("req_date"), "dd/MM/yyyy") & " " & Format(ds.Tables(0).Rows(iCnt).Item("req_time"), "HH:mm")
                FillNstRequest = Nstnumber & "||" & Ipnumber & "||" & Ptnname & "||" & dcd & "||" & MyTime
            Next
        Else
            FillNstRequest = ""
        End If

        ds.Dispose()
    End Function
    ''' <summary>
    ''' Rounds a positive amount to two decimals through FormatCurrency, whose currency text is
    ''' converted back to Double on return; zero, negative or non-numeric text gives 0.
    ''' </summary>
    Public Function FormatAmt(ByVal Amt As TextBox) As Double
        If Val(Amt.Text) > 0 Then
            FormatAmt = FormatCurrency(Amt.Text, 2)
        Else
            FormatAmt = 0.0
        End If
    End Function

    ''' <summary>
    ''' Fills the division tag and location tag textboxes from the accounts database's division and
    ''' location tables; with several rows in either, the last one wins.
    ''' </summary>
    Public Sub GetDivLoc(ByVal TxtDiv As TextBox, ByVal TxtLoc As TextBox)
        Dim ds As New DataSet, i As Integer

        Mysql = "SELECT * FROM Fa_Ac_main..acmaindivs"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                TxtDiv.Text = ds.Tables(0).Rows(i).Item("ACmnDivtag")

            Next
        End If
        ds.Dispose()
        Mysql = "SELECT * FROM fa_Ac_main..acmainLocs"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                TxtLoc.Text = ds.Tables(0).Rows(i).Item("ACmnlstag")

            Next
        End If
        ds.Dispose()
    End Sub
    ''' <summary>
    ''' Returns a titled full name for a doctor, a patient (by inpatient number when PatientType is
    ''' "I", otherwise by patient number) or an authority, picked by FilterType; no rows give "".
    ''' </summary>
    Public Function GetName(ByVal FilterType As Integer, ByVal PtnDocNo As Long, Optional ByVal PatientType As String = "") As String
        Dim ds As New DataSet
        Select Case FilterType
            Case ConstDocName
                Mysql = "Select (b.dcd + ' ' + doc_lst_nm + ' ' + doc_frst_nm + ' ' + doc_mid_nm) as FullName from hospital..doc_mst a , hospital..cd_Dcd b " & _
                                     "where a.ttl_cd = b.cd and b.typ = 3 and Doc_cd = " & PtnDocNo

            Case ConstPtnName
                If PatientType = "I" Then
                    Mysql = "select  (b.dcd + ' ' + ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) as FullName from hospital..Ptn_Mst1 a, hospital..cd_Dcd b , hospital..ip_ptn_vst c where " & _
                       "a.ttl_cd = b.cd and b.typ = 3 and c.ptn_no = a.ptn_no and c.ip_no = " & PtnDocNo
                Else
                    Mysql = "select  (b.dcd + ' ' + ptn_lst_nm + ' ' + ptn_frst_nm + ' ' + ptn_mid_nm) as FullName from hospital..Ptn_Mst1 a, hospital..cd_Dcd b where " & _
                            "a.ttl_cd = b.cd and b.typ = 3 and ptn_no = " & PtnDocNo
                End If
            Case ConstAuthority
                Mysql = "select (b.Dcd + ' ' + athrty_lst_nm + ' ' + athrty_frst_nm + ' ' + athrty_mid_nm) as FullName " & _
                    " from hospital..athrty_mst a, hospital..cd_dcd b " & _
                    " where a.athrty_ttl_cd = b.cd " & _
                    "and b.typ = 3 " & _
                    "and a.athrty_cd = " & PtnDocNo
        End Select
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                GetName = ds.Tables(0).Rows(i).Item("FullName")
            Next
        Else
            GetName = ""
        End If

        ds.Dispose()
    End Function

    ''' <summary>
    ''' Captions are assigned by parameter position: the first label shows "Surname", the third
    ''' "Name" and the second "Father/Husband".
    ''' </summary>
    Public Sub GetPatientCaption(ByVal FirstName As Label, ByVal LastName As Label, ByVal MiddleName As Label)

        FirstName.Text = "Surname"
        MiddleName.Text = "Name"
        LastName.Text = "Father/Husband"
    End Sub
    ''' <summary>
    ''' Loads the store's account division and location into strStrDiv and intStrLoc and returns
    ''' True; when the store is not found it shows a message and returns False, leaving both globals
    ''' unchanged.
    ''' </summary>
    Public Function GetStoreDivLoc(ByVal str_cd As Long) As Boolean
        Dim ds As New DataSet, i As Integer

        Mysql = "SELECT ACmnDivnum,ACmnlsnum FROM Pharma..Str_mst where str_cd =" & Val(str_cd)
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                strStrDiv = ds.Tables(0).Rows(i).Item("ACmnDivnum")
                intStrLoc = ds.Tables(0).Rows(i).Item("ACmnlsnum")
                GetStoreDivLoc = True
            Next
        Else
            MsgBox("For Store Code " & str_cd & " No Division and Location is set in Store Master." & vbCrLf & " Please Set that in Store Master", MsgBoxStyle.Critical, GV_PRODUCTNAME)
            GetStoreDivLoc = False
        End If
        ds.Dispose()
    End Function

    ''' <summary>
    ''' Unlike GetDate, returns the server's full date and time; no rows return the default Date.
    ''' </summary>
    Public Function GetServerDateTime() As Date
        Dim ds As New DataSet
        If DbType = DatabaseType.eOracle Then
            Mysql = "select sysdate from dual"
        Else
            Mysql = "select GetDate()"
        End If
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                GetServerDateTime = ds.Tables(0).Rows(i).Item(0)
            Next
        End If
        ds.Dispose()
    End Function
    ''' <summary>
    ''' Marks a request line as done (ord_status 5) and stores its lab, voucher and reference
    ''' numbers, matching on charge, request, test code and inpatient number, inside a unit of work
    ''' begun by BeginExecution and ended by CommitExecution, or by RollBackExecution with a message
    ''' on any error.
    ''' </summary>
    Public Sub NstSave(ByVal chrg_cd As Long, ByVal srv_cd As Long, ByVal Ip_No As Long, ByVal ReqNo As Long, ByVal vch_no As Long, ByVal Ref_no As Long, ByVal LabRefNo As Long)
        Dim DB As DBRequest
        Dim obj As DBOraFactory
        Try
            obj = New DBOraFactory
            obj.BeginExecution("Y")
            Mysql = "update hospital..nst_tst_ord_det set ord_status = 5 , LabRefNo = " & Val(LabRefNo) & ", VoucherNo = " & Val(vch_no) & " , RefNo = " & Val(Ref_no) & "  " & _
            "where chrg_Cd = " & Val(chrg_cd) & " and req_no = " & Val(ReqNo) & " and tst_code = " & Val(srv_cd) & " and ip_no = " & Val(Ip_No)
            DB = New DBRequest
            With DB
                .Command = Mysql
                .CommandType = CommandType.Text
                .Role = DBRequest.UserRole.Admin
                .Transactional = True
            End With
            obj.ExecuteNonQuery(DB)
            obj.CommitExecution()
        Catch ex As Exception
            obj.RollBackExecution()
            MsgBox(ex.Message, MsgBoxStyle.Information, GV_PRODUCTNAME)
        End Try

    End Sub
    ''' <summary>
    ''' Appends the distinct charge descriptions still pending for this request to the list without
    ''' clearing it, then shows and focuses the list when it has items.
    ''' </summary>
    Public Sub NstChrg(ByVal IpNo As Long, ByVal ReqNo As Long, ByVal Lst As ListBox)
        Dim ds As New DataSet, i As Integer
        Mysql = "select Distinct a.Chrg_CD, b.Chrg_dcd from hospital..nst_tst_ord_det a, hospital..chrg_mst b where a.ip_no = " & Val(IpNo) & " and req_no = " & Val(ReqNo) & "  and a.chrg_CD = b.chrg_CD and ord_status <> 5 "
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                Lst.Items.Add(ds.Tables(0).Rows(i).Item("Chrg_dcd"))
            Next
        End If
        ds.Dispose()
        If Lst.Items.Count <> 0 Then
            Lst.Visible = True
            Lst.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Appends the service descriptions still pending under one charge of the request, showing and
    ''' focusing the list when it has items.
    ''' </summary>
    Public Sub NstService(ByVal chrg_cd As Long, ByVal Ip_No As Long, ByVal ReqNo As Long, ByVal Lst As ListBox)
        Dim ds As New DataSet, i As Integer
        Mysql = "select  tst_code, srv_desc from hospital..nst_tst_ord_det a, hospital..srv_mst b " & _
                " Where Ip_No = " & Val(Ip_No) & " And a.Chrg_cd = " & Val(chrg_cd) & " And req_no = " & Val(ReqNo) & _
                " and tst_code = srv_Cd and a.chrg_CD = b.chrg_cd and ord_status <> 5"

        ds = GetDataset(Mysql, Databases.Hospital)

        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                Lst.Items.Add(ds.Tables(0).Rows(i).Item("srv_desc"))
            Next
        End If
        ds.Dispose()
        If Lst.Items.Count <> 0 Then
            Lst.Visible = True
            Lst.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Formats a number with Indian grouping, three digits then pairs: 1234567.5 gives groups 567,
    ''' then 34 and 12, so "12,34,567" plus ".50"; inner groups are zero-padded, so 1005 gives
    ''' "1,005".
    ''' </summary>
    Public Function putCommas1(ByVal myNumber As Double) As String
        On Error GoTo Err_Line
        Dim nResults As String
        Dim nFraction As Double
        Dim lngGroup As Long
        nFraction = myNumber - Int(myNumber)
        myNumber = Fix(myNumber)
        lngGroup = myNumber Mod 1000
        myNumber = myNumber \ 1000
        If myNumber < 1 Then
            nResults = lngGroup
        Else
            nResults = Format(lngGroup, "#000")
            While myNumber > 0
                lngGroup = myNumber Mod 100
                myNumber = myNumber \ 100
                If myNumber > 0 Then
                    nResults = Format(lngGroup, "#00") & "," & nResults
                Else
                    nResults = lngGroup & "," & nResults
                End If
            End While
        End If
        ' The fraction picture always shows two decimals, so a whole number ends in ".00".
        putCommas1 = nResults & Format(nFraction, ".#0")

        Exit Function
' On any error the message is shown and the function returns Nothing.
Err_Line:

        MsgBox(Err.Description, MsgBoxStyle.Critical, "Error")
    End Function
    ''' <summary>
    ''' Appends descriptions to the list: selection 1 reads cd_dcd entries of the given type sorted
    ''' by description, 2 reads bank names, and any other value returns without changes; the list is
    ''' not cleared first.
    ''' </summary>
    Public Sub RemarkHelp(ByVal iSelection As Int32, ByVal Lst As ListBox, ByVal txtCd As TextBox, ByVal lTop As Long, Optional ByVal Typ As Int32 = 0)

        Dim ItemText As String = ""
        Dim ds As New DataSet, i As Integer

        Select Case iSelection
            Case 1
                Mysql = "Select cd,dcd from hospital..cd_dcd where typ =" & Typ & " order by dcd"
            Case 2
                Mysql = "select bnk_cd as cd , bnk_nm as dcd from hospital..bnk_gl"
            Case Else
                Exit Sub
        End Select

        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ItemText = ds.Tables(0).Rows(i).Item("dcd")
                Lst.Items.Add(ItemText)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets an empty selection at position 0 and replaces it with "", which leaves the text
    ''' unchanged and the caret at the start, then hides the selection highlight.
    ''' </summary>
    Public Sub RistrictRichTextBoxCopy(ByVal rt As TextBox)

        With rt
            .SelectionStart = 0   'select the first character in the RichTextBox
            .SelectionLength = 0  'select all characters in the RichtTextBox
            .SelectedText = ""  'only allow blank characters to be placed in the selected text
            '               so we just copy blanks over the whole text
            .HideSelection = True 'hide the text that has been "selected"
        End With

    End Sub
    ''' <summary>
    ''' Styles only the form's direct child buttons, radio buttons and panels (controls inside a
    ''' panel keep the panel's font unless set themselves), optionally fills a footer label, reloads
    ''' the m11 to m17 messages, sets the title and then hands the form to setForm.
    ''' </summary>
    Public Sub setButtons(ByRef frm As Form, Optional ByVal Lbl As Label = Nothing)

        Dim oControl As Control

        For Each oControl In frm.Controls
            If (TypeOf oControl Is Button) Then
                oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                oControl.ForeColor = Color.Black
            End If
            If (TypeOf oControl Is RadioButton) Then
                oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                oControl.ForeColor = Color.Black
            End If
            If (TypeOf oControl Is Panel) Then
                oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                oControl.ForeColor = Color.Black
            End If
        Next

        If Lbl IsNot Nothing Then
            With Lbl
                .Text = "Selraro Systems && Services Limited"
                .ForeColor = Color.Gray
                .BackColor = Color.White
                .Font = New Font("MS Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            End With
        End If

        m11 = "No records found"       'No records found
        m12 = " Printer is not connected"       'Printer is not connected

        m13 = " A valid Patient number must be keyed in"
        m14 = "An error has occurred"       'An error has occurred
        m15 = "Table is missing"     'Table is missing
        m16 = "Sure you want to EXIT ?"
        m17 = "Data SAVE successful"

        frm.Text = GV_PRODUCTNAME
        setForm(frm)


    End Sub
    ''' <summary>
    ''' Runs a stored procedure keyed by the security context codes and the form name, which returns
    ''' one row per control property; only TEXTBOX rows whose PropertyName is "CharacterCasing" take
    ''' effect, and any error is shown in a message box.
    ''' </summary>
    Public Sub SetControlsProperties(ByVal FormName As Form)
        Dim ds As DataSet
        Dim ctrl As Object = Nothing
        Dim sControlType, sControlName, sPropertyValue As String

        Try
            Mysql = "EXEC hospital.dbo.spselcwfrmsetup '" & Replace(Security.gv_CoCode, "'", "''") & "', " & Security.gv_DivCode & ", " & Security.gv_LocCode & ", " & Security.gv_modcd & ", " & Security.gv_submodcd & ", '" & Replace(FormName.Name, "'", "''") & "'"
            'Return value ControlType, ControlName, FormProperty, PropertyName, PropertyValue
            ds = GetDataset(Mysql, Databases.Hospital)

            With ds
                If .Tables(0).Rows.Count > 0 Then
                    Dim iRows As Int32
                    Dim dr As DataRow

                    For iRows = 0 To .Tables(0).Rows.Count - 1
                        dr = .Tables(0).Rows(iRows)

                        sControlType = dr("controltype").ToString.ToUpper
                        sControlName = dr("controlname").ToString.ToUpper
                        sPropertyValue = dr("PropertyValue").ToString.ToUpper

                        If sControlType = "TEXTBOX" Then
                            Dim lstTextbox As New List(Of Control)
                            Dim txtbox As TextBox

                            ' The search walks the whole control tree again for every row,
                            ' matching names case-insensitively.
                            FindControlsRecursive(lstTextbox, FormName, GetType(TextBox))

                            For Each txtbox In lstTextbox
                                If txtbox.Name.ToString.ToUpper = sControlName Then
                                    ctrl = txtbox
                                    Exit For
                                End If
                            Next

                            If ctrl IsNot Nothing Then
                                Select Case dr("Propertyname").ToString
                                    Case "CharacterCasing"
                                        ' The upper-cased value is assigned through late binding,
                                        ' so it must convert to a CharacterCasing value.
                                        ctrl.CharacterCasing = sPropertyValue
                                    Case Else

                                End Select
                            End If
                            ' Reset so a name not found in the next row does not reuse this row's
                            ' control.
                            ctrl = Nothing
                        End If
                        dr = Nothing
                    Next
                End If
            End With

            ds.Clear()
            ds.Dispose()
            ds = Nothing
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, ex.Source)
        End Try

    End Sub

    ''' <summary>
    ''' Attaches colouring handlers to every TextBox under parent at any depth; calling it twice on
    ''' the same controls attaches them twice, which repeats the same colour changes.
    ''' </summary>
    Public Sub SetControlColors(ByVal parent As Control)
        For Each txtBox As TextBox In FindControlsRecursive(New List(Of Control), parent, GetType(TextBox))
            TxtSetHandlers(txtBox)
        Next
    End Sub
    ''' <summary>
    ''' Depth-first search that includes parent itself; the exact type comparison means subclasses
    ''' of the requested type are not collected.
    ''' </summary>
    Private Function FindControlsRecursive(ByVal list As List(Of Control), ByVal parent As Control, ByVal ctrlType As Type) As List(Of Control)
        If parent Is Nothing Then Return list
        If parent.GetType Is ctrlType Then
            list.Add(parent)
        End If

        For Each ctl As Control In parent.Controls
            FindControlsRecursive(list, ctl, ctrlType)
        Next

        Return list
    End Function

    ''' <summary>
    ''' Sets the starting colour from the current ReadOnly and Enabled state, then keeps it in step
    ''' on focus, blur and state changes.
    ''' </summary>
    Private Sub TxtSetHandlers(ByVal txt As TextBox)
        AddHandler txt.Enter, AddressOf TxtEnter
        AddHandler txt.LostFocus, AddressOf TxtLostFocus
        AddHandler txt.EnabledChanged, AddressOf TxtEnabledChanged
        AddHandler txt.ReadOnlyChanged, AddressOf TxtEnabledChanged

        If txt.ReadOnly Or (txt.Enabled = False) Then
            txt.BackColor = TextboxClrReadonly
        Else
            txt.BackColor = TextboxClrEditable
        End If

    End Sub

    ''' <summary>
    ''' sender is late-bound, so these handlers only work on controls with Enabled, ReadOnly and
    ''' BackColor members.
    ''' </summary>
    Private Sub TxtEnter(ByVal sender As Object, ByVal e As EventArgs)
        If sender.Enabled = True And sender.ReadOnly = False Then
            sender.BackColor = TextboxClrFocused
        End If
    End Sub

    Private Sub TxtLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If sender.Enabled = True And sender.ReadOnly = False Then
            sender.BackColor = TextboxClrEditable
        End If
    End Sub

    Private Sub TxtEnabledChanged(ByVal sender As Object, ByVal e As EventArgs)
        If sender.Enabled = True And sender.ReadOnly = False Then
            sender.BackColor = TextboxClrEditable
        Else
            sender.BackColor = TextboxClrReadonly
        End If

    End Sub

    ''' <summary>
    ''' Styles only the form's direct children, suppressing any error: textboxes bold, labels named
    ''' LABEL1 or LABEL2 as 18-point headings and other labels regular, buttons regular, which
    ''' replaces the bold font setButtons gives them if this runs later.
    ''' </summary>
    Public Sub setControls(ByVal frm As Form)
        On Error Resume Next
        Dim oControl As Control
        Dim enu As System.Collections.IEnumerator = frm.Controls.GetEnumerator
        While enu.MoveNext
            oControl = CType(enu.Current, Control)
            If (TypeOf oControl Is TextBox) Then
                oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                oControl.ForeColor = Color.Black
            End If
            If (TypeOf oControl Is Label) Then
                If UCase(oControl.Name) = "LABEL1" Or UCase(oControl.Name) = "LABEL2" Then
                    oControl.Font = New Font("MS Sans Serif", 18, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                    oControl.ForeColor = Color.Black
                Else
                    oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    oControl.ForeColor = Color.Black
                End If
            End If
            If (TypeOf oControl Is Button) Then
                oControl.Font = New Font("MS Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                oControl.ForeColor = Color.Black
            End If
        End While
        If TypeOf enu Is IDisposable Then
            CType(enu, IDisposable).Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Builds "Symbol/CurrName/CurrConversion/DecimalName", the layout CONVERT_TOWORD splits
    ''' strCurr into; with several rows the last wins, and no rows return Nothing.
    ''' </summary>
    Public Function setCurrency() As String
        Dim ds As New DataSet
        Mysql = "select * from Hospital..CurrencySetupMst"
        'Return valu Curr_Code,Symbol,CurrName,CurrConversion,DecimalName,Detflag 
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For iCnt As Int32 = 0 To ds.Tables(0).Rows.Count - 1
                Dim Str As String = ds.Tables(0).Rows(iCnt).Item("Symbol") & "/" & ds.Tables(0).Rows(iCnt).Item("CurrName") & "/" & ds.Tables(0).Rows(iCnt).Item("CurrConversion") & "/" & ds.Tables(0).Rows(iCnt).Item("DecimalName")
                setCurrency = Str
            Next
        End If
        ds.Dispose()
    End Function
    ''' <summary>
    ''' Same layout for one currency code; a code that is not found returns "".
    ''' </summary>
    Public Function setCurrencyByCode(ByVal CurrencyCode As Integer) As String
        Dim ds As New DataSet, iCnt As Integer
        Dim Str As String = ""
        Mysql = "select * from Hospital..CurrencySetupMst WHERE Curr_Code = " & CurrencyCode
        'Return valu Curr_Code,Symbol,CurrName,CurrConversion,DecimalName,Detflag 
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For iCnt = 0 To ds.Tables(0).Rows.Count - 1
                Str = ds.Tables(0).Rows(iCnt).Item("Symbol") & "/" & ds.Tables(0).Rows(iCnt).Item("CurrName") & "/" & ds.Tables(0).Rows(iCnt).Item("CurrConversion") & "/" & ds.Tables(0).Rows(iCnt).Item("DecimalName")
                setCurrencyByCode = Str
            Next
        End If
        ds.Dispose()
        setCurrencyByCode = Str
    End Function
    ''' <summary>
    ''' Sets the form to 800 by 600 pixels in the normal window state; On Error Resume Next makes a
    ''' missing form a silent no-op.
    ''' </summary>
    Public Sub setRes800(Optional ByVal frm As Form = Nothing)

        On Error Resume Next
        frm.Width = frmWidth \ 15
        frm.Height = frmHeight \ 15
        frm.WindowState = FormWindowState.Normal

    End Sub
    ''' <summary>
    ''' Late-bound grid cell call: selects the cell through Col and Row, turns on word wrap and
    ''' grows the row to MaxTextCellHeight when it is shorter, never shrinking it.
    ''' </summary>
    Public Sub SetWordWrap(ByVal Spd As Object, ByVal Col As Integer, ByVal Row As Integer)
        With Spd
            .Col = Col
            .Row = Row
            .CellType = 5   '//change the cell type to be plain text
            .TypeTextWordWrap = True ' '//enable word wrap
            If .RowHeight(.Row) < .MaxTextCellHeight Then .RowHeight(.Row) = .MaxTextCellHeight
        End With
    End Sub
    ''' <summary>
    ''' Acts only when the row is shorter than MaxTextCellHeight, enabling multi-line editing and
    ''' word wrap; the 15-unit increase is replaced straight away by the maximum height.
    ''' </summary>
    Public Sub SetWordWrapRunTIme(ByVal Spd As Object, ByVal Col As Long, ByVal Row As Long)


        With Spd
            .Col = Col
            .Row = Row

            If .RowHeight(.Row) < .MaxTextCellHeight Then
                .RowHeight(Row) = .RowHeight(Row) + 15
                .TypeEditMultiLine = True   ' 'allow CR/LF in the celll
                .TypeTextWordWrap = True ' '//enable word wrap
                .RowHeight(Row) = .MaxTextCellHeight
            End If
        End With

    End Sub
    ''' <summary>
    ''' Zeroes the ByRef character code when it is not allowed for the type: 1 keeps digits and "/",
    ''' 2 digits and ":", 3 digits and ".", 4 digits only; every type also keeps 0, 8 (backspace),
    ''' 13 (enter) and codes above 122.
    ''' </summary>
    Public Function ValidateField(ByRef Typ As Integer, ByRef key As Integer)
        Mysql = ""
        Select Case Typ
            Case 1

                Select Case key
                    Case 1 To 7, 9 To 12, 14 To 46, 58 To 122
                        key = 0
                End Select
            Case 2
                Select Case key
                    Case 1 To 7, 9 To 12, 14 To 47, 59 To 122
                        key = 0
                End Select
            Case 3
                Select Case key
                    Case 1 To 7, 9 To 12, 14 To 45, 47, 58 To 122
                        key = 0
                End Select
            Case 4
                Select Case key
                    Case 1 To 7, 9 To 12, 14 To 47, 58 To 122
                        key = 0
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Returns False with a message only when the from-date is later than the to-date; equal dates
    ''' are accepted.
    ''' </summary>
    Public Function ValidateFromToDate(ByRef Frmdt As Date, ByRef Todt As Date) As Boolean

        If (IsDate(Frmdt)) And (IsDate(Todt)) Then
            If Frmdt > Todt Then
                MsgBox("From Date Can Not Be Greater Than To Date", MsgBoxStyle.Information, GV_PRODUCTNAME)
                ValidateFromToDate = False
                Exit Function
            End If
        End If
        ValidateFromToDate = True
    End Function
    ''' <summary>
    ''' Enables the cash, cheque and optional card options from the user's var_def flags, matching
    ''' the user id case-insensitively; only "Y" enables an option, and with no row a message is
    ''' shown and the options are left as they were.
    ''' </summary>
    Public Function cheStlmt(ByVal lvUsrID As String, ByRef objCash As RadioButton, ByRef objChq As RadioButton, Optional ByRef objcard As RadioButton = Nothing) As Object
        Mysql = "select cash_flg,chq_flg, card_flg from hospital..var_def where upper(usr_id) = '" & UCase(Replace(lvUsrID, "'", "''")) & "'"
        Dim ds As New DataSet
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                If ds.Tables(0).Rows(i).Item("cash_flg") = "Y" Then
                    objCash.Enabled = True
                Else
                    objCash.Enabled = False
                End If
                If ds.Tables(0).Rows(i).Item("chq_flg") = "Y" Then
                    objChq.Enabled = True
                Else
                    objChq.Enabled = False
                End If
                If objcard IsNot Nothing Then
                    If ds.Tables(0).Rows(i).Item("card_flg") = "Y" Then
                        objcard.Enabled = True
                    Else
                        objcard.Enabled = False
                    End If
                End If
            Next
        Else
            MsgBox("No Permission for the settlement. Give access in security Module", MsgBoxStyle.Information, GV_PRODUCTNAME)
        End If
    End Function
    ''' <summary>
    ''' Left-aligns text in a field of vNum characters: (5, "abc") gives "abc  "; longer text is cut
    ''' to vNum before trimming, so (3, " abcdef") gives "ab ".
    ''' </summary>
    Public Function NumAlign2(ByVal vNum As Int16, ByVal vString As String) As String
        Dim nSpace As String

        If Len(Trim(vString)) < vNum Then
            nSpace = Space(vNum - Len(Trim(vString)))
            NumAlign2 = Trim(vString) & nSpace
        Else
            vString = Left(vString, vNum)
            nSpace = Space(vNum - Len(Trim(vString)))
            NumAlign2 = Trim(vString) & nSpace
        End If
    End Function
    ''' <summary>
    ''' Right-aligns text in a field of vNum characters: (6, "12.5") gives "  12.5"; longer text is
    ''' cut from the left end as in NumAlign2.
    ''' </summary>
    Public Function NumAlign(ByVal vNum As Int16, ByVal vString As String) As String
        Dim nSpace As String

        If Len(Trim(vString)) < vNum Then
            nSpace = Space(vNum - Len(Trim(vString)))
            NumAlign = nSpace & Trim(vString)
        Else
            vString = Left(vString, vNum)
            nSpace = Space(vNum - Len(Trim(vString)))
            NumAlign = nSpace & Trim(vString)
        End If
    End Function
    ''' <summary>
    ''' Shows the description for a code of a given type; when none is found the description is
    ''' cleared, and for a gv_func of "LostFocus" in any case the message gv_mmod/gv_merr is shown
    ''' through the globals, the code control is cleared and refocused.
    ''' </summary>
    Public Sub codedecode(ByRef gv_ctrlname As Control, ByRef gv_mtype As String, ByRef gv_mcode As String, ByRef gv_mmod As Integer, ByRef gv_merr As Integer, ByRef gv_func As String, ByRef gv_ctrlname1 As Control, Optional ByRef OrderBy As String = "")
        ' Find the user describtion for any code field
        ' gv_function used to pass LostFocus or LostFocusDetail

        Dim ds As New DataSet
        ' Val turns non-numeric type or code text into 0; the optional order-by text is appended
        ' as given.
        Mysql = "select dcd from cd_Dcd where typ = " & Val(gv_mtype) & " and cd = " & Val(gv_mcode) & IIf(Trim(OrderBy) = "", "", " order by " & OrderBy)
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                gv_ctrlname.Text = ds.Tables(0).Rows(i).Item("dcd")
            Next
        Else
            gv_ctrlname.Text = ""
            If (UCase(gv_func) = UCase("Lostfocus")) Then
                gv_mmodcode = gv_mmod
                gv_merrcode = gv_merr
                errmsg()
                gv_ctrlname1.Text = ""
                gv_ctrlname1.Focus()
                Exit Sub
            End If
        End If
        ds.Dispose()
    End Sub
    ''' <summary>
    ''' On Enter moves focus to the first control if it is enabled, otherwise to the second if that
    ''' is enabled; other keys do nothing.
    ''' </summary>
    Public Sub setyourfocus(ByRef gv_control As Control, ByRef gv_keyno As Short, ByRef gv_control1 As Control)

        If gv_keyno = Keys.Enter Then
            If gv_control.Enabled = True Then
                gv_control.Focus()
            Else
                If gv_control1.Enabled = True Then
                    gv_control1.Focus()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the label to the installation's patient-number caption, or "Ptn. No." when it is NULL.
    ''' </summary>
    Public Sub ptn_no_disp(ByRef gv_ctrl As Label)
        Dim ds As New DataSet
        Mysql = "SELECT ISNULL(disp_ptn_no,'Ptn. No.') disp_ptn_no FROM instal"
        ds = GetDataset(Mysql, Databases.Hospital)
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                gv_ctrl.Text = ds.Tables(0).Rows(i).Item("disp_ptn_no")
            Next
        End If
        ds.Dispose()
    End Sub

    ''' <summary>
    ''' Accepts digits plus the space, backspace and enter codes (32, 8 and 13), which match their
    ''' character codes.
    ''' </summary>
    Public Function KeyCheck(ByRef Num As Short) As Boolean
        If (Num >= Asc("0") And Num <= Asc("9")) Or _
            Num = System.Windows.Forms.Keys.Space Or _
            Num = System.Windows.Forms.Keys.Back Or _
            Num = System.Windows.Forms.Keys.Enter Then
            KeyCheck = True
        Else
            KeyCheck = False
        End If
    End Function
    ''' <summary>
    ''' Writes the exception text to errorlog with the computer name and the stored user id, adding
    ''' module and sub-module details when NetID is positive and found, then shows the exception
    ''' message; if logging itself fails only a posting-error message appears.
    ''' </summary>
    Public Sub PostError(ByVal Exc As Exception, Optional ByVal NetID As Integer = 0)

        Dim Errdec As String = Exc.ToString
        Dim drModule As Object
        Dim MainSQL As Object
        Dim compname As String = My.Computer.Name.ToString
        Dim UsrID As String

        UsrID = GetSetting("SS-CAREWORKS", "MAIN", "USERID", "")
        ' The exception text is placed inside a quoted SQL literal, so a quote left in it would
        ' end the literal early.
        Errdec = Replace(Errdec, "'", "") ' remove Single quote 

        Try
            ' The WHERE on b.netid drops rows with no matching module, so the left joins act as
            ' inner joins for that table.
            strQuery = " select b.netid, a.modcd, a.modname, b.submodcd, b.submodname " & _
                      " From mainmodule a left join  module b on b.modcd = a.modcd " & _
                      "left join netid c on c.srno =b.netid " & _
                      " where(b.netid = " & Val(NetID) & ")"

            If NetID > 0 Then
                drModule = GetDataReaderObj(strQuery, Databases.Hospital)

                If drModule.hasrows = True Then
                    ' Only the first matching module row is used.
                    drModule.read()
                    MainSQL = "INSERT INTO errorlog (OnDate,CompName,NetID,ModCd,ModDcd,SubModCd,SubModDcd,UsrID,ErrDcd) VALUES (GETDATE(),'" & Replace(compname, "'", "''") & "'," & NetID & "," & drModule.item("modcd") & ",'" & Replace(drModule.item("modname").ToString, "'", "''") & "'," & drModule.item("submodcd") & ",'" & Replace(drModule.item("submodname").ToString, "'", "''") & "','" & Replace(UsrID, "'", "''") & "','" & Errdec.ToString & "')"
                    ExecuteQuery(MainSQL)
                Else
                    MainSQL = "INSERT INTO errorlog (OnDate,CompName,UsrID,ErrDcd) VALUES (GETDATE(),'" & Replace(compname, "'", "''") & "','" & Replace(UsrID, "'", "''") & "','" & Errdec & "')"
                    ExecuteQuery(MainSQL)
                End If
                CloseDataReader(drModule)
            Else
                MainSQL = "INSERT INTO errorlog (OnDate,CompName,UsrID,ErrDcd) VALUES (GETDATE(),'" & Replace(compname, "'", "''") & "','" & Replace(UsrID, "'", "''") & "','" & Errdec & "')"
                ExecuteQuery(MainSQL)
            End If
            MsgBox(Exc.Message, MsgBoxStyle.Critical, GV_PRODUCTNAME)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error at Posting error.")
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Copies a grid cell's value into VarData as text; an empty cell gives "", and a DBNull value
    ''' also gives "" through ToString.
    ''' </summary>
    Public Sub GetText(ByRef spdControl As DataGridView, ByVal Col As Integer, ByVal Row As Integer, ByRef VarData As String)
        Dim strTemp As String
        If spdControl.Rows(Row).Cells(Col).Value Is Nothing Then
            strTemp = ""
        Else
            strTemp = spdControl.Rows(Row).Cells(Col).Value.ToString
        End If
        VarData = IIf(strTemp = "", "", strTemp)
    End Sub
    ''' <summary>
    ''' Writes the value straight into the cell; a row or column outside the grid throws.
    ''' </summary>
    Public Sub SetText(ByRef DataGridViewControl As DataGridView, ByVal Col As Integer, ByVal Row As Integer, ByVal Value As Object)
        DataGridViewControl.Rows(Row).Cells(Col).Value = Value
    End Sub
    Private Sub FormatDatagridviewCell(ByVal Datagridview As DataGridView, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer, Optional ByVal NumberofDigitsAfterDecimal As Integer = 2)

        ' Replaces a numeric value with formatted text, for example 1234.5 becomes "1,234.50"
        ' under a culture using comma grouping, so the cell then holds a String.
        If IsNumeric(Datagridview.Rows(RowNumber).Cells(ColumnNumber).Value) Then Datagridview.Rows(RowNumber).Cells(ColumnNumber).Value = FormatNumber(Datagridview.Rows(RowNumber).Cells(ColumnNumber).Value, NumberofDigitsAfterDecimal)
    End Sub
    ''' <summary>
    ''' Intended for a CellPainting handler: in column 0 of data rows it paints the background,
    ''' draws the image at 16 by 16, draws the text shifted right by the image's own width, copies
    ''' the text to the tooltip and marks the event handled; header cells and other columns keep
    ''' their default painting.
    ''' </summary>
    Public Sub SetDataGridViewCellIcon(ByVal CtrlDatagridview As DataGridView, ByVal CtrlImage As Image, ByVal e As DataGridViewCellPaintingEventArgs)

        Dim sCellValue As String
        If e.Value Is Nothing Then
            sCellValue = ""
        Else
            sCellValue = e.Value.ToString()
        End If
        If (e.RowIndex >= 0 AndAlso e.ColumnIndex = 0) Then
            e.PaintBackground(e.ClipBounds, False)
            CtrlDatagridview(e.ColumnIndex, e.RowIndex).ToolTipText = sCellValue
            Dim textLocation As PointF = e.CellBounds.Location
            textLocation.X += CtrlImage.Width
            e.Graphics.DrawImage(CtrlImage, e.CellBounds.X, e.CellBounds.Y, 16, 16)
            e.Graphics.DrawString(sCellValue, e.CellStyle.Font, Brushes.Black, textLocation)
            e.Handled = True
        End If
    End Sub

End Module
