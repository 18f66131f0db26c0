Imports System.Drawing

Public Class LookupTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so the database is opened before every test in
    ''' this class.
    ''' </summary>
    Public Sub New()
        Database.Open()
    End Sub

    Public Class LogoForm
        Inherits Form
        Public Image6 As New PictureBox, Image7 As New PictureBox
    End Class

    <Fact>
    Public Sub CodesAndNamesWithAndWithoutARow()
        ' Unknown codes or filters give an empty string rather than an error. GetDcd takes either
        ' a group and a code, or a column, a table and a filter.
        Assert.Equal({"Male", "", "Female", "", "Male", "Mr.", ""},
                     {GetDcd("SEX", "M"), GetDcd("SEX", "X"), GetDcd("codedesc", "codedtl", "code = 'F'"), GetDcd("codedesc", "codedtl", "code = 'X'"), GetDcd1("codedesc", "codedtl", "grpcode = 'SEX' and code = 'M'"), Cd_DCDValue(3, 1), Cd_DCDValue(3, 9)})
        Assert.Equal({"Male", ""}, {GetFieldValue("select codedesc from codedtl where code = 'M'"), GetFieldValue("select codedesc from codedtl where code = 'X'")})
        Assert.Equal({"Mr. Shah Ravi M", "Mr. Rao Anil K", "Mr. Das Mira P", "Mr. Iyer Meena S", ""},
                     {GetName(1, 1), GetName(2, 900), GetName(2, 400, "I"), GetName(3, 1), GetName(1, 99)})
        Dim no As New TextBox With {.Text = "900"}
        ' DisplayPtnName reads the number from the text box: 900 with O and 500 with i reach the
        ' same patient, and 99 gives an empty name.
        Assert.Equal("Mr. Rao Anil K", DisplayPtnName("O", no))
        no.Text = "500"
        Assert.Equal("Mr. Rao Anil K", DisplayPtnName("i", no))
        no.Text = "99"
        Assert.Equal("", DisplayPtnName("O", no))
        Assert.Equal("1", setHospScheme())
    End Sub

    <Fact>
    Public Sub CodeDecodeShowsTheMessageWhenTheCodeIsUnknown()
        Dim name As New Label, code As New TextBox With {.Text = "99"}
        ' With a known code the label gets its description. The 7 and 1 select the message that an
        ' unknown code would show.
        codedecode(name, "3", "1", 7, 1, "Lostfocus", code)
        Assert.Equal("Mr.", name.Text)
        gv_value = 0
        ' With gv_value cleared, the unknown code shows message 7/1 without a suffix and empties
        ' both the label and the code box.
        Dim boxes = Dialogs.Answer(Sub() codedecode(name, "3", "99", 7, 1, "LostFocus", code))
        Assert.Equal("Save changes?", boxes.Single().Text)
        Assert.Equal("", name.Text & code.Text)
    End Sub

    <Fact>
    Public Sub HospitalNameGstNumberAndLogos()
        Dim here As String = Application.StartupPath
        ' Both netid rows read for the logos are pointed at the startup folder, where the pictures
        ' are then written.
        F2Help.ExecuteQuery("update netid set path = '" & here & "' where srno in (1051, 1052)")
        For Each logo As String In {"logo6.png", "logo7.png"}
            ' The logo path is built as path & "\" & file: the file is made both where Mono's IO
            ' mapping looks and under the literal name that System.Drawing opens.
            Using picture As New Bitmap(3, 2)
                picture.Save(here & "/" & logo)
                picture.Save(here & "\" & logo)
            End Using
        Next
        Dim name As New Label, frm As New LogoForm
        hspname(name, frm)
        Assert.Equal("City Hospital 29ABCDE1234F1Z5", name.Text & " " & GetHospitalGSTNo)
        ' Each test bitmap is 3 pixels wide, so Width proves that hspname loaded the written file.
        Assert.Equal(3, frm.Image6.Image.Width)
        Assert.Equal(3, frm.Image7.Image.Width)
        ptn_no_disp(name)
        Assert.Equal("UHID", name.Text)
    End Sub

    <Fact>
    Public Sub StoreDivisionAndLocation()
        Assert.True(GetStoreDivLoc(3))
        ' A successful lookup leaves its results in the globals strStrDiv and intStrLoc.
        Assert.Equal("1 1", strStrDiv & " " & intStrLoc)
        Dim result As Boolean = True
        Dim boxes = Dialogs.Answer(Sub() result = GetStoreDivLoc(99))
        Assert.False(result)
        Assert.StartsWith("For Store Code 99 No Division and Location is set", boxes.Single().Text)
        Dim div As New TextBox, loc As New TextBox
        GetDivLoc(div, loc)
        Assert.Equal("DIV1 LOC1", div.Text & " " & loc.Text)
    End Sub

    ''' <summary>
    ''' This builds a combo bound to a one-column table and adds it to the form, so that the binding
    ''' takes effect once the form is shown.
    ''' </summary>
    Private Shared Function BoundCombo(ByVal frm As Form, ByVal ParamArray values() As String) As ComboBox
        Dim table As New DataTable
        table.Columns.Add("cd")
        For Each v As String In values
            table.Rows.Add(v)
        Next
        Dim combo As New ComboBox With {.DataSource = table, .ValueMember = "cd", .DisplayMember = "cd"}
        frm.Controls.Add(combo)
        Return combo
    End Function

    <Fact>
    Public Sub DefaultsAndSettlementOfTheUserKeptInTheRegistry()
        ' DefaultValue and DefaultValue1 read the user id from this registry key. Finally removes
        ' the section so it does not outlive the test.
        SaveSetting("SS-CareWorks", "Main", "UserId", "deftester")
        Try
            Using frm As New Form
                Dim cash = BoundCombo(frm, "1", "3"), wing = BoundCombo(frm, "7", "9"), cls = BoundCombo(frm, "1", "2"), vouch = BoundCombo(frm, "8", "5")
                frm.Show()
                DefaultValue(cash, wing, cls, vouch)
                ' Each combo is moved to that user's default code, which has to be among its bound
                ' values: 3, 7, 1 and 8.
                Assert.Equal("3 7 1 8", cash.SelectedValue & " " & wing.SelectedValue & " " & cls.SelectedValue & " " & vouch.SelectedValue)
            End Using
            Dim cashBox As New TextBox, wingBox As New TextBox, vouchBox As New TextBox
            DefaultValue1(cashBox, wingBox, vouchBox)
            Assert.Equal("3 7 8", cashBox.Text & " " & wingBox.Text & " " & vouchBox.Text)
        Finally
            DeleteSetting("SS-CareWorks", "Main")
        End Try
        Dim byCash As New RadioButton, byCheque As New RadioButton, byCard As New RadioButton With {.Enabled = False}
        ' For this user cheStlmt enables cash and card, even though card started disabled, and
        ' disables cheque.
        cheStlmt("DefTester", byCash, byCheque, byCard)
        Assert.Equal("True False True", byCash.Enabled & " " & byCheque.Enabled & " " & byCard.Enabled)
        Dim boxes = Dialogs.Answer(Sub() cheStlmt("nobody", byCash, byCheque))
        Assert.StartsWith("No Permission for the settlement", boxes.Single().Text)
    End Sub

    <Fact>
    Public Sub CurrencyCutOffAndPaymentRule()
        ' setCurrency returns the slash-separated string that CONVERT_TOWORD reads from strCurr.
        strCurr = setCurrency()
        Assert.Equal("Rs/Rupees/N/Paise", strCurr)
        Assert.Equal(" One Lakh Only.", CONVERT_TOWORD(100000))
        Assert.Equal({"Rs/Rupees/N/Paise", ""}, {setCurrencyByCode(1), setCurrencyByCode(9)})
        ' CutOffDateCheck stores the cut-off in strCutOffDt and returns a receipt query filtered
        ' to dates after it. Passing True switches the filter to the purchase-order date column.
        Dim receipts As String = CutOffDateCheck()
        Assert.Equal(strCutOffDt, "2024-04-01")
        Assert.Contains("rcpmaindt > '2024-04-01'", receipts)
        Assert.Equal(0, F2Help.GetDataset(receipts).Tables(0).Rows.Count)
        Assert.Contains("pomaindate > '2024-04-01'", CutOffDateCheck(True))
        BlnShowPaymentInfo = False
        CheckPaymentInfoRule6288()
        Assert.True(BlnShowPaymentInfo)
    End Sub
End Class
