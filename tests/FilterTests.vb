Imports V = CommonModule.TextBoxDataValidator.ValidationTypes

Public Class FilterTests
    ''' <summary>
    ''' Puts the caret after the existing text and reports whether ValidateTextBox swallowed the key
    ''' by setting Handled.
    ''' </summary>
    Private Shared Function Refused(ByVal type As TextBoxDataValidator.ValidationTypes, ByVal text As String, ByVal key As Char) As Boolean
        Dim box As New TextBox With {.Text = text}
        box.Select(text.Length, 0)
        Dim e As New KeyPressEventArgs(key)
        ValidateTextBox(type, box, e)
        Return e.Handled
    End Function

    ''' <summary>
    ''' Formats each case like "Numeric 5 accepted", so a single array comparison shows every result
    ''' at once.
    ''' </summary>
    Private Shared Function K(ByVal type As ValidationTypes, ByVal text As String, ByVal key As Char) As String
        Return type.ToString() & " " & text & key & " " & If(Refused(type, text, key), "refused", "accepted")
    End Function

    ''' <summary>
    ''' ValidateField takes the key code by reference and sets it to 0 to refuse the key, so the
    ''' result is the original code or 0.
    ''' </summary>
    Private Shared Function Field(ByVal type As Integer, ByVal key As Char) As Integer
        Dim code As Integer = AscW(key)
        ValidateField(type, code)
        Return code
    End Function

    <Fact>
    Public Sub EachValidationTypeAcceptsAndRefusesItsKeys()
        ' Decimal types take one dot only, the minus only at the start and only once, Currency
        ' also takes a comma, date boxes take "/" but not "-" or letters, Numeric refuses a space,
        ' and the capitalising types refuse digits or symbols as their base type does.
        Dim cases As String() = {K(V.None, "", "a"c), K(V.Alphabetical, "", "a"c), K(V.Alphabetical, "", "1"c), K(V.Alphanumeric, "", "1"c), K(V.Alphanumeric, "", "-"c),
                                 K(V.Numeric, "", "5"c), K(V.Numeric, "", "a"c), K(V.Numeric, "", " "c), K(V.NumericDecimal, "1", "."c), K(V.NumericDecimal, "1.5", "."c),
                                 K(V.NumericDecimal, "", "x"c), K(V.NumericDecimalWithMinusSign, "", "-"c), K(V.NumericDecimalWithMinusSign, "-1", "-"c),
                                 K(V.Currency, "1", ","c), K(V.Currency, "1.5", "."c), K(V.Currency, "", "x"c), K(V.DateTextBox, "1", "/"c), K(V.DateTextBox, "1", "a"c),
                                 K(V.DateTextBox, "1", "-"c), K(V.CapitaliseEachWordAlphabetical, "", "1"c), K(V.CapitaliseEachWordAlphanumeric, "", "%"c)}
        Assert.Equal({"None a accepted", "Alphabetical a accepted", "Alphabetical 1 refused", "Alphanumeric 1 accepted", "Alphanumeric - refused",
                      "Numeric 5 accepted", "Numeric a refused", "Numeric   refused", "NumericDecimal 1. accepted", "NumericDecimal 1.5. refused",
                      "NumericDecimal x refused", "NumericDecimalWithMinusSign - accepted", "NumericDecimalWithMinusSign -1- refused",
                      "Currency 1, accepted", "Currency 1.5. refused", "Currency x refused", "DateTextBox 1/ accepted", "DateTextBox 1a refused",
                      "DateTextBox 1- refused", "CapitaliseEachWordAlphabetical 1 refused", "CapitaliseEachWordAlphanumeric % refused"}, cases)
    End Sub

    <Fact>
    Public Sub WordsStartWithACapital()
        Dim box As New TextBox
        ' The loop appends only keys left unhandled, yet each word starts with a capital, so at a
        ' word start ValidateTextBox writes the capital itself and handles the key.
        For Each key As Char In "ram kumar 2"
            Dim e As New KeyPressEventArgs(key)
            ValidateTextBox(ValidationTypes.CapitaliseEachWordAlphanumeric, box, e)
            If Not e.Handled Then box.AppendText(key)
        Next
        Assert.Equal("Ram Kumar 2", box.Text)
        box.Select(0, 3)
        ValidateTextBox(ValidationTypes.CapitaliseEachWordAlphanumeric, box, New KeyPressEventArgs("s"c))
        ' At the start of the text, the capital replaces the selected "Ram" instead of being
        ' inserted before it.
        Assert.Equal("S Kumar 2", box.Text)
    End Sub

    ''' <summary>
    ''' Shows a form with two text boxes and pumps messages after focusing the first, so focus is
    ''' real before the test body runs.
    ''' </summary>
    Private Shared Sub OnShownForm(ByVal test As Action(Of Form, TextBox, TextBox))
        Using frm As New Form, first As New TextBox, second As New TextBox With {.Top = 30}
            frm.Controls.AddRange({first, second})
            frm.Show()
            frm.Activate()
            first.Focus()
            Application.DoEvents()
            test(frm, first, second)
        End Using
    End Sub

    <Fact>
    Public Sub EnterMovesOnToTheNextControl()
        ' SendKeys reaches the focused control of the active window, which the window manager makes active.
        Using frm As New Form, first As New TextBox, second As New TextBox With {.Top = 30}
            frm.Controls.AddRange({first, second})
            Dim seen As New List(Of String)
            Dim ticks As Integer = 0
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    ' Waits up to 50 ticks of 100 ms for the form to become active, because focus
                    ' changes only happen in the active window.
                    If Form.ActiveForm IsNot frm AndAlso ticks < 50 Then Return
                    Select Case seen.Count
                        Case 0
                            first.Focus()
                            Dim enter As New KeyPressEventArgs(ChrW(13))
                            ' With the last argument True, Enter is not marked handled but moves
                            ' focus to the next control, which the following tick checks.
                            ValidateTextBox(V.Numeric, first, enter, True)
                            seen.Add("Enter handled " & enter.Handled)
                        Case 1
                            seen.Add("second " & second.Focused)
                            frm.Close()
                    End Select
                End Sub
            timer.Start()
            frm.ShowDialog()
            timer.Dispose()
            Assert.Equal({"Enter handled False", "second True"}, seen.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FocusGoesToTheFirstEnabledControl()
        OnShownForm(Sub(frm, first, second)
                        ' With key 13, setyourfocus keeps focus on the first control while it is
                        ' enabled and moves to the next one once it is disabled.
                        setyourfocus(first, 13, second)
                        Assert.True(first.Focused)
                        first.Enabled = False
                        setyourfocus(first, 13, second)
                        Assert.True(second.Focused)
                    End Sub)
    End Sub

    <Fact>
    Public Sub NumericKeyChecks()
        OnShownForm(Sub(frm, first, second)
                        first.Text = "12.5"
                        Dim results As New List(Of Short)
                        ' numericCheck returns the key to accept it or 0 to refuse it: on "12.5"
                        ' the minus, a second dot and a letter give 0, and "7" stays 55.
                        For Each k As Short In {Asc("-"), Asc("7"), Asc("."), Asc("a")}
                            Dim key As Short = k
                            results.Add(numericCheck(key, True, False, True))
                        Next
                        Dim dot As Short = Asc(".")
                        results.Add(numericCheck(dot, False, True))
                        first.Text = "12"
                        dot = Asc(".")
                        ' On "12", which has no dot yet, the dot passes as 46.
                        results.Add(numericCheck(dot, False, False, True))
                        Assert.Equal(New Short() {0, 55, 0, 0, 0, 46}, results.ToArray())
                    End Sub)
        ' KeyCheck accepts digits and a space (32) and refuses letters.
        Assert.Equal({True, True, False}, {KeyCheck(Asc("5")), KeyCheck(32), KeyCheck(Asc("a"))})
        ' Type 1 refuses letters but keeps "/", type 2 keeps ":" but refuses "/", type 3 keeps
        ' ".", and type 4 refuses "." but keeps digits.
        Assert.Equal({0, 47, 58, 0, 46, 0, 55}, {Field(1, "A"c), Field(1, "/"c), Field(2, ":"c), Field(2, "/"c), Field(3, "."c), Field(4, "."c), Field(4, "7"c)})
    End Sub
End Class
