' Shared helpers for the Windows Forms screens: keypress filters, date and time formatting and
' checks, form captions looked up from the module table, null-to-default conversion, and helpers
' for grid controls. Each keypress filter returns the key code or 0, and numericCheck chains them.
' setForm builds its query text in Mysql, reads it through dr using GetDataReader, and closes dr
' with CloseDataReader before it styles the controls. Most grid helpers take a late-bound Object
' and set its current Row and Col before assigning cell properties, because those assignments act
' on the current position.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports Microsoft.VisualBasic.Compatibility
Public Module modCommonFunction
    ''' <summary>
    ''' A public query field; GenerateProcString's ByRef parameter of the same name hides it, so
    ''' that sub fills the variable the caller passes and not necessarily this field.
    ''' </summary>
    Public strQuery As String
    ''' <summary>
    ''' Chooses the value that NullChkRtnValue and SpdGetValue return for an empty input. Numbering
    ''' starts at 1, so SpdGetValue can treat 0 (Nothing) as "no type given".
    ''' </summary>
    Public Enum FieldType
        StringType = 1
        IntegerType = 2
        DateType = 3
        VariantType = 4
        TableType = 5

    End Enum
    Public strDateFormat As String
    Public strCtrPanelDateFormat As String

    Public RevDate As Date
    ''' <summary>
    ''' The border sides are bit flags, so they can be OR-ed together: all four give 1 Or 2 Or 4 Or
    ''' 8 = 15, which SpdSetBorder uses.
    ''' </summary>
    Public Const SS_BORDER_TYPE_LEFT As Integer = &H1 ' /* left border */
    Public Const SS_BORDER_TYPE_RIGHT As Integer = &H2 ' /* right border */
    Public Const SS_BORDER_TYPE_TOP As Integer = &H4 ' /* top border */
    Public Const SS_BORDER_TYPE_BOTTOM As Integer = &H8 ' /* bottom border */

    Public Const SS_BORDER_STYLE_SOLID As Integer = &H1 ' /* solid line */
    Public Const SS_BORDER_STYLE_DEFAULT As Integer = &H0 ' /* get the border style from window (default) */

    ''' <summary>
    ''' Assigned to the grid's Action property by SpdSetBorder, after the border type, style and
    ''' colour are set.
    ''' </summary>
    Public Const SS_ACTION_SET_CELL_BORDER As Integer = 16
    Public Const SS_OP_MODE_ROWMODE As Integer = 2


    ''' <summary>
    ''' Reads the focused control's text as it stands before this key is applied. A second "." is
    ''' rejected: with "12.5" already typed, a "." sets KeyAscii to 0 and the function returns 0.
    ''' Digits, Backspace, Enter and a first "." are returned unchanged, and any other key returns 0
    ''' with KeyAscii left as it was.
    ''' </summary>
    Public Function dec_numcheck(ByRef KeyAscii As Short) As Short
        If InStr(VB6.GetActiveControl().Text, ".") <> 0 And KeyAscii = Asc(".") Then
            KeyAscii = 0
        ElseIf (KeyAscii >= Asc("0") And KeyAscii <= Asc("9")) Or KeyAscii = Keys.Back Or KeyAscii = Asc(".") Or KeyAscii = Keys.Enter Then
            dec_numcheck = KeyAscii
        Else
            dec_numcheck = 0
        End If
    End Function
    ''' <summary>
    ''' Passes digits, Backspace and Enter through, and returns 0 for anything else ("-" and "."
    ''' included). KeyAscii itself is not changed.
    ''' </summary>
    Public Function int_numcheck(ByRef KeyAscii As Short) As Short
        If (KeyAscii >= Asc("0") And KeyAscii <= Asc("9")) Or KeyAscii = Keys.Back Or KeyAscii = Keys.Enter Then
            int_numcheck = KeyAscii
        Else
            int_numcheck = 0
        End If
    End Function
    ''' <summary>
    ''' Has no declared return type, so it returns Object: 0 for "-", otherwise the key code.
    ''' </summary>
    Public Function IgnoreMinus(ByRef KeyAscii As Short)
        If KeyAscii = Asc("-") Then
            IgnoreMinus = 0
        Else
            IgnoreMinus = KeyAscii
        End If
    End Function
    ''' <summary>
    ''' Runs the selected filters in the order minus, integer, decimal. The first one that returns 0
    ''' clears KeyAscii and exits, so the result is 0. For example, with IntegerChk and DecimalChk
    ''' both set, a "." is rejected by int_numcheck and dec_numcheck never runs. With no flags set,
    ''' the key is returned unchanged.
    ''' </summary>
    Public Function numericCheck(ByRef KeyAscii As Short, Optional ByRef IgnoreMinusChk As Boolean = False, Optional ByRef IntegerChk As Boolean = False, Optional ByRef DecimalChk As Boolean = False) As Short
        If IgnoreMinusChk Then
            If IgnoreMinus(KeyAscii) = 0 Then
                KeyAscii = 0
                Exit Function
            End If
        End If
        If IntegerChk Then
            If int_numcheck(KeyAscii) = 0 Then
                KeyAscii = 0
                Exit Function
            End If
        End If
        If DecimalChk Then
            If dec_numcheck(KeyAscii) = 0 Then
                KeyAscii = 0
                Exit Function
            End If
        End If
        numericCheck = KeyAscii
    End Function
    ''' <summary>
    ''' On Enter, queues a Tab to move focus to the next control, then Alt+Down for the control that
    ''' now has focus. KeyAscii is not cleared here.
    ''' </summary>
    Public Sub GenKeypressEvent(ByRef KeyAscii As Short)
        If KeyAscii = Keys.Enter Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
            System.Windows.Forms.SendKeys.Send("%{DOWN}")
        End If
    End Sub
    ''' <summary>
    ''' The caption starts as GV_PRODUCTNAME and is replaced by submodname only when the lookup
    ''' returns a row. Any exception is caught and dropped, so the steps after the failing one,
    ''' including the colour and property setup, do not run.
    ''' </summary>
    Public Sub setForm(ByRef frm As System.Windows.Forms.Form)

        frm.Text = GV_PRODUCTNAME

        Try
            Mysql = "select submodname from hospital.dbo.module (nolock)  where modcd = " & gv_modcd & " and submodcd = " & gv_submodcd
            GetDataReader(Mysql, Databases.Hospital)

            If dr.hasrows = True Then
                dr.read()
                frm.Text = dr.item("submodname").ToString
            Else

            End If
            ' dr is not local to this method, so it is closed before the styling calls run.
            CloseDataReader(dr)
            'Calling the procedure for setting the control colors...
            SetControlColors(frm)

            SetControlsProperties(frm)

        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Does the same lookup as the other overload, but without a Try block, so a failure reaches
    ''' the caller. When a label is passed, it also shows the name right-aligned in that label.
    ''' </summary>
    Public Sub setForm(ByRef frm As System.Windows.Forms.Form, ByRef RightSideLabelName As System.Windows.Forms.Label)


        frm.Text = GV_PRODUCTNAME

        Mysql = "select submodname from module  where modcd = " & gv_modcd & " and submodcd = " & gv_submodcd
        GetDataReader(Mysql, Databases.Hospital)

        If dr.hasrows = True Then
            dr.read()
            frm.Text = dr.item("submodname").ToString
            If RightSideLabelName Is Nothing = False Then
                RightSideLabelName.TextAlign = ContentAlignment.MiddleRight
                RightSideLabelName.Text = dr.item("submodname").ToString
            End If

        Else

        End If
        CloseDataReader(dr)
        'Calling the procedure for setting the control colors...
        SetControlColors(frm)

        SetControlsProperties(frm)
    End Sub
    ''' <summary>
    ''' VB6 Format gives a 24-hour "hh" when no AM/PM is present: "2:05 PM" shows as "14:05:00"
    ''' here, while TimeSave gives "02:05:00 PM".
    ''' </summary>
    Public Function TimeDisplay(ByVal lvTime As String) As String
        TimeDisplay = VB6.Format(lvTime, "hh:mm:ss")
    End Function

    Public Function TimeSave(ByVal lvTime As String) As String
        TimeSave = VB6.Format(lvTime, "hh:mm:ss AM/PM")
    End Function


    ''' <summary>
    ''' "mm" here is the month because it does not follow an hour part. DateSave's "mmm" gives the
    ''' short month name instead.
    ''' </summary>
    Public Function DateDisplay(ByVal lvDate As String) As String
        DateDisplay = VB6.Format(lvDate, "dd/mm/yyyy")
    End Function
    Public Function DateSave(ByVal lvDate As String) As String
        DateSave = VB6.Format(lvDate, "dd-mmm-yyyy")
    End Function


    ''' <summary>
    ''' Combines the DateSave and TimeSave patterns into one string.
    ''' </summary>
    Public Function DateTimeSave(ByVal StrDateTime As String) As String
        DateTimeSave = VB6.Format(StrDateTime, "dd-mmm-yyyy hh:mm:ss AM/PM")
    End Function
    ''' <summary>
    ''' Nothing and DBNull both map to DefaultValue; any other value is returned as it is.
    ''' </summary>
    Public Function ChkIsnull(ByVal CheckObject As Object, ByVal DefaultValue As Object) As Object
        If CheckObject Is Nothing Then
            ChkIsnull = DefaultValue
        Else
            If IsDBNull(CheckObject) Then
                ChkIsnull = DefaultValue
            Else
                ChkIsnull = CheckObject
            End If
        End If
    End Function
    ''' <summary>
    ''' Checks run in order and stop at the first failure, which shows a message and moves focus to
    ''' the failing box. A blank To date is filled with the server date but still returns False, so
    ''' the user sees it before resubmitting. Non-date text is cleared. The range check is left to
    ''' ValidateFromToDate, after which only focus moves to the To box here.
    ''' </summary>
    Public Function ChkDate(ByVal FrDT As System.Windows.Forms.TextBox, ByVal ToDt As System.Windows.Forms.TextBox, ByVal MsgBoxCaption As String) As Boolean
        Dim FROMDATE As Date
        Dim TODATE As Date
        ChkDate = True
        If FrDT.Text = "" Then
            MsgBox("From Date cannot be blank", MsgBoxStyle.Critical, MsgBoxCaption)
            ChkDate = False
            FrDT.Focus()
        ElseIf ToDt.Text = "" Then
            MsgBox("To Date cannot be blank", MsgBoxStyle.Critical, MsgBoxCaption)
            ' This is the .NET Format, where "MM" is the month; that differs from the VB6 patterns
            ' above.
            ToDt.Text = Format(GetServerDateTime(), "dd/MM/yyyy")
            ChkDate = False
            ToDt.Focus()
        ElseIf Not IsDate(FrDT.Text) Then
            MsgBox("Invalid From Date ", MsgBoxStyle.Critical, MsgBoxCaption)
            FrDT.Text = ""
            ChkDate = False
            FrDT.Focus()
        ElseIf Not IsDate(ToDt.Text) Then
            MsgBox("Invalid To Date ", MsgBoxStyle.Critical, MsgBoxCaption)
            ChkDate = False
            ToDt.Text = ""
            ToDt.Focus()

        Else
            FROMDATE = CDate(FrDT.Text)
            TODATE = CDate(ToDt.Text)

            If Not ValidateFromToDate(FROMDATE, TODATE) Then
                ChkDate = False
                ToDt.Focus()
            Else

            End If
        End If
    End Function

    ''' <summary>
    ''' Unlike ChkDate, invalid text is left in the box and no range check is made.
    ''' </summary>
    Public Function ChkSingleDate(ByVal FrDT As System.Windows.Forms.TextBox, ByVal MsgBoxCaption As String) As Boolean

        ChkSingleDate = True
        If FrDT.Text = "" Then
            MsgBox("Date cannot be blank", MsgBoxStyle.Critical, MsgBoxCaption)
            ChkSingleDate = False
            FrDT.Focus()
        ElseIf Not IsDate(FrDT.Text) Then
            MsgBox("Invalid Date ", MsgBoxStyle.Critical, MsgBoxCaption)
            ChkSingleDate = False
            FrDT.Focus()
        Else
        End If
    End Function

    ''' <summary>
    ''' Splits the next line off strDoc1 into strDoc and leaves the trimmed remainder in strDoc1, so
    ''' callers can call it repeatedly until strDoc1 is empty.
    ''' </summary>
    Public Sub FindDelimiter(ByRef strDoc As String, ByRef strDoc1 As String, ByVal LineLength As Integer)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'This Function takes Declarations that is a Document(Here a message), Delimiter (Here:;- )and line
        'Length which should be return by This function in variable(strDoc1) , as argument such that the
        'string length should not cross the limit of line length, and the cut-off in the string should be
        'at DELIMITER only such that no word should break with break and Ouput comes in proper format.
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Dim strDelimiters As String
        Dim intPos As Integer
        Dim k, i As Integer
        k = 0
        strDelimiters = ".:;- "

        ' This default hard cut at LineLength is overwritten by each branch below.
        strDoc = Mid(strDoc1, 1, LineLength)

        ' When the character just past the limit is a delimiter, the line takes it as well, making
        ' it LineLength+1 characters long.
        If InStr(strDelimiters, Mid(strDoc1, LineLength + 1, 1)) <> 0 Then
            strDoc = Mid(strDoc1, 1, LineLength + 1)
            strDoc1 = Trim(Mid(strDoc1, LineLength + 2))
        Else
            ' Finds the rightmost delimiter of any kind within the first LineLength characters; k
            ' stays 0 when there is none.
            For i = 1 To Len(strDelimiters)
                intPos = InStrRev(strDoc, Mid(strDelimiters, i, 1))
                If intPos > k Then k = intPos
            Next
            ' Example with LineLength 10 and "Take two tablets daily": character 11 is "a", and
            ' the last delimiter in "Take two t" is the space at 9. strDoc becomes "Take two " and
            ' strDoc1 becomes "tablets daily". With no delimiter found, the cut falls at
            ' LineLength.
            strDoc = Mid(strDoc1, 1, CInt(IIf((k < 1), LineLength, k)))
            strDoc1 = Trim(Mid(strDoc1, CInt(IIf((k < 1), LineLength + 1, k + 1))))
        End If
    End Sub
    ''' <summary>
    ''' Builds the call text for the procedure. For "p" and 3 parameters the loop adds two
    ''' placeholders, giving " {call p(?, ?, ?) }". A count of 0 or 1 still yields one "?".
    ''' </summary>
    Public Sub GenerateProcString(ByRef strQuery As String, ByVal strProcedure As String, ByVal lngParameters As Long)
        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'This procedure takes the stored procedure name and the no. of parameters in the 
        'Stored procedure as input arguments and returns the string as a procedure calling
        'string to the calling API. The return string in the form:
        '{call procedure_name (?,?,?)}
        'calling string will be returned through the first argument.

        Dim lngCurParam As Integer

        strQuery = " {call " & strProcedure & "(?"
        For lngCurParam = 1 To lngParameters - 1
            strQuery = strQuery & ", ?"
        Next
        strQuery = strQuery & ") }"
    End Sub
    ''' <summary>
    ''' A DBNull field gives "" for StringType and 0 for IntegerType; a non-null field is returned
    ''' as it is.
    ''' </summary>
    Public Function NullChkRtnValue(ByVal RsField As Object, ByVal FieldType As modCommonFunction.FieldType) As Object
        If IsDBNull(RsField) Then
            Select Case FieldType
                Case modCommonFunction.FieldType.StringType
                    NullChkRtnValue = ""
                Case modCommonFunction.FieldType.IntegerType
                    NullChkRtnValue = 0
                Case modCommonFunction.FieldType.DateType

            End Select
        Else
            NullChkRtnValue = RsField
        End If
    End Function
    ''' <summary>
    ''' Finds the index for a value by setting SelectedValue, which needs a data-bound combo box
    ''' with a value member. It reads the index, then restores the earlier selection. The selection
    ''' changes twice, so selection-change handlers may run.
    ''' </summary>
    Public Function RtnCboListIdx(ByVal cboBoxFld As System.Windows.Forms.ComboBox, ByVal ItemDataValue As Long) As Long
        Dim lngCurIdx As Long
        'Saving Current index in list
        lngCurIdx = cboBoxFld.SelectedIndex
        cboBoxFld.SelectedValue = ItemDataValue
        'Setting Index in list to the item needed
        RtnCboListIdx = cboBoxFld.SelectedIndex
        'Changing idx to original value
        cboBoxFld.SelectedIndex = lngCurIdx
    End Function
    ''' <summary>
    ''' Reads the default printer's name from a new PrinterSettings and returns it only if that name
    ''' is among the installed printers; otherwise it returns "". No setting is changed.
    ''' </summary>
    Function SetDefaPrinter() As String
        Dim Prter As New Drawing.Printing.PrinterSettings
        Dim strPrinterName As String
        Dim strdefprint As String = ""
        strdefprint = Prter.PrinterName
        SetDefaPrinter = ""
        For Each strPrinterName In Drawing.Printing.PrinterSettings.InstalledPrinters
            If strPrinterName = strdefprint Then
                SetDefaPrinter = strPrinterName
                Exit For
            End If

        Next

    End Function

    ''' <summary>
    ''' Redraws the previous row black on white, then shows the new row on a pink background,
    ''' reapplying the border after each colour change. A value of -1 skips that row, for example
    ''' when there is no previous selection.
    ''' </summary>
    Public Sub SpdCurRowSetting(ByVal spdControl As Object, ByVal Row As Long, ByVal PreviousRow As Long)
        With spdControl
            If PreviousRow > -1 Then
                .Row = PreviousRow
                .Col = -1
                .ForeColor = QBColor(0)
                .BackColor = RGB(255, 255, 255)
                .Col = -1
                SpdSetBorder(spdControl)
            End If
            If Row > -1 Then
                .Row = Row
                .Col = -1
                .ForeColor = QBColor(0)
                .BackColor = RGB(252, 226, 234)
                .Col = -1
                SpdSetBorder(spdControl)

            End If
        End With
    End Sub
    ''' <summary>
    ''' Reads the key from Row in Col, plus Col2 and Col3 when they are non-zero. It then looks for
    ''' any other row, from 1 to MaxRows, that matches in all of those columns. Col3 counts only
    ''' when Col2 is set. An empty key in Col returns False without scanning.
    ''' </summary>
    Public Function spdDuplicateColValue(ByVal spdControl As Object, ByVal Col As Long, ByVal Row As Long, Optional ByVal Col2 As Long = 0, Optional ByVal Col3 As Long = 0) As Boolean
        Dim intRow As Long
        Dim strItemNo As Object
        Dim strItemNo2 As Object
        Dim strItemNo3 As Object
        Dim strRowItemNo As Object
        Dim strRowItemNo2 As Object
        Dim strRowItemNo3 As Object

        With spdControl
            .GetText(Col, Row, strItemNo)
            If Col2 <> 0 Then .GetText(Col2, Row, strItemNo2)
            If Col3 <> 0 Then .GetText(Col3, Row, strItemNo3)
            If strItemNo = "" Then Exit Function
            For intRow = 1 To .MaxRows
                .GetText(Col, intRow, strRowItemNo)
                If Col2 <> 0 Then .GetText(Col2, intRow, strRowItemNo2)
                If Col3 <> 0 Then .GetText(Col3, intRow, strRowItemNo3)
                If Col2 = 0 Then
                    If strRowItemNo = strItemNo And intRow <> Row Then
                        spdDuplicateColValue = True
                        Exit Function
                    End If
                ElseIf Col3 = 0 Then
                    If strRowItemNo = strItemNo And strRowItemNo2 = strItemNo2 And intRow <> Row Then
                        spdDuplicateColValue = True
                        Exit Function
                    End If
                Else
                    If strRowItemNo = strItemNo And strRowItemNo2 = strItemNo2 And strRowItemNo3 = strItemNo3 And intRow <> Row Then
                        spdDuplicateColValue = True
                        Exit Function
                    End If
                End If
            Next
            spdDuplicateColValue = False
        End With
    End Function

    ''' <summary>
    ''' When SendType is omitted it is Nothing (0) and becomes VariantType. Non-empty cells come
    ''' back as the string and are not converted.
    ''' </summary>
    Public Function SpdGetValue(ByVal spdControl As System.Windows.Forms.DataGridView, ByVal Row As Integer, ByVal Col As Integer, Optional ByVal SendType As FieldType = Nothing) As Object
        If IsDBNull(SendType) Or SendType = Nothing Then
            SendType = FieldType.VariantType
        End If
        Dim strValue As String = ""
        strValue = spdControl.Rows(Row).Cells(Col).Value
        ' Empty cells map as follows: StringType gives "", IntegerType gives 0, DateType gives
        ' CDate("00:00") (midnight on the Date type's base date), VariantType gives DBNull, and
        ' TableType gives the text "Null".
        Select Case SendType
            Case FieldType.StringType
                SpdGetValue = IIf(strValue = "", "", strValue)
            Case FieldType.IntegerType
                SpdGetValue = IIf(strValue = "", 0, strValue)
            Case FieldType.DateType
                If strValue = "" Then
                    SpdGetValue = CDate("00:00")
                Else
                    SpdGetValue = strValue
                End If
            Case FieldType.VariantType
                SpdGetValue = IIf(strValue = "", System.DBNull.Value, strValue)
            Case FieldType.TableType
                SpdGetValue = IIf(strValue = "", "Null", strValue)
        End Select

    End Function

    ''' <summary>
    ''' Puts the grid in row mode with permanent editing and no row headers. MaxRows is set to 0, so
    ''' callers must raise MaxRows before writing cells.
    ''' </summary>
    Public Sub spdInitialise(ByVal spdControl As Object)
        With spdControl
            .OperationMode = SS_OP_MODE_ROWMODE
            .EditModePermanent = True
            .EditEnterAction = 1
            .EditMode = True
            .MaxRows = 0
            .DisplayRowHeaders = False
            .Row = -1
            .LockBackColor = &HEAFFFF
            .AllowUserFormulas = True
            .SetRefStyle(2)
        End With

    End Sub
    ''' <summary>
    ''' Action is assigned last, so the type, style and colour are already in place when it runs on
    ''' the Row and Col the caller selected.
    ''' </summary>
    Public Sub SpdSetBorder(ByVal spdControl As Object)
        With spdControl
            .CellBorderType = SS_BORDER_TYPE_LEFT Or SS_BORDER_TYPE_RIGHT Or SS_BORDER_TYPE_TOP Or SS_BORDER_TYPE_BOTTOM
            .CellBorderStyle = SS_BORDER_STYLE_SOLID
            .CellBorderColor = RGB(0, 0, 0)
            .Action = SS_ACTION_SET_CELL_BORDER
        End With
    End Sub


    ''' <summary>
    ''' Goes through Col to Col2 inclusive, on whatever Row the caller has set. Type 2 columns get
    ''' float settings with a 0 to 99999999999 range; type 1 columns only get a minimum of 0.
    ''' </summary>
    Public Sub SpdSetCellType(ByVal spdControl As Object, ByVal Col As Long, ByVal Col2 As Long, ByVal CellType As Integer)
        Dim intCol As Integer
        With spdControl
            For intCol = Col To Col2
                .Col = intCol
                .CellType = CellType

                If CellType = 2 Then
                    .TypeFloatSeparator = True
                    .TypeFloatSepChar = 44
                    .TypeFloatMax = "99999999999"
                    .TypeFloatMin = "0"
                ElseIf CellType = 1 Then
                    .TypeIntegerMin = "0"
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Uses an inclusive range; when Col2 is less than Col, nothing changes.
    ''' </summary>
    Public Sub SpdSetColWidth(ByVal spdControl As Object, ByVal Col As Long, ByVal Col2 As Long, ByVal ColWidth As Integer)
        Dim intCol As Integer
        For intCol = Col To Col2
            spdControl.ColWidth(intCol) = ColWidth
        Next
    End Sub
    ''' <summary>
    ''' Only cell types 1 and 2 get a minimum; other types are skipped for every column.
    ''' </summary>
    Public Sub SpdSetMinValue(ByVal spdControl As Object, ByVal Col As Long, ByVal Col2 As Long, ByVal CellType As Integer, ByVal MinValue As Integer)
        Dim intCol As Integer
        For intCol = Col To Col2
            spdControl.Col = intCol
            If CellType = 2 Then
                spdControl.TypeFloatMin = MinValue
            ElseIf CellType = 1 Then
                spdControl.TypeIntegerMin = MinValue
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the attribute flags for the named directory, such as Hidden or ReadOnly, combined as
    ''' a bit set.
    ''' </summary>
    Public Function GetDirectoryAttributes(ByVal DirectoryName As String) As IO.FileAttributes
        Dim myDirectory As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(DirectoryName)
        Dim myAttributes As IO.FileAttributes = myDirectory.Attributes

        Return myAttributes
    End Function
    'Check if the given string is a valid URI
    Public Function IsValidURL(ByVal uriString As String, _
      ByVal uriKind As System.UriKind) As Boolean
        ' UriKind decides the test: with UriKind.Absolute a relative path returns False, while
        ' UriKind.RelativeOrAbsolute accepts either form.
        Dim myStatus As Boolean = System.Uri.IsWellFormedUriString(uriString, uriKind)
        Return myStatus
    End Function


End Module
