Imports System.Globalization
Public Module TextBoxDataValidator
    Public Enum ValidationTypes
        None = 0
        Alphabetical = 1
        Alphanumeric = 2
        Numeric = 3
        NumericDecimal = 4
        Currency = 5
        DateTextBox = 6
        CapitaliseEachWordAlphabetical = 7
        CapitaliseEachWordAlphanumeric = 8
        CapitaliseEachWordAll = 9
        NumericDecimalWithMinusSign = 10

    End Enum
    ''' <summary>
    ''' The separators and currency symbol are read once, when the module first loads. A culture
    ''' change after that is not picked up. CChar uses only the first character of each.
    ''' </summary>
    Private DSep As String = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
    Private GSep As String = NumberFormatInfo.CurrentInfo.NumberGroupSeparator
    Private CSym As String = NumberFormatInfo.CurrentInfo.CurrencySymbol
    ''' <summary>
    ''' This is module-level state, so every text box using this helper shares it. A space typed in
    ''' one box marks the next letter in another box as a word start.
    ''' </summary>
    Private LastWasSpace As Boolean = False
    Public Sub ValidateTextBox(ByVal ValidationType As ValidationTypes, ByRef Sender As TextBox, ByRef e As KeyPressEventArgs, Optional ByVal FocusNextOnEnter As Boolean = False)
        Try

        
        Dim s As String = e.KeyChar
        s = s.ToUpper
        If e.KeyChar = ChrW(Keys.Back) Then
            'this is backspace remember if last char was space
            Try
                ' The index is the character before the one being deleted. When the caret is at 0
                ' or 1 the index is negative, the exception is swallowed, and LastWasSpace keeps
                ' its previous value.
                If Sender.Text(Sender.SelectionStart - 2) = " " Then
                    LastWasSpace = True
                Else
                    LastWasSpace = False
                End If
            Catch ex As Exception
            End Try

        ElseIf Char.IsControl(e.KeyChar) Then
            'do nothing above to capture backspace and return del
            e.Handled = False
        ElseIf e.KeyChar = ChrW(162) Then
            'TEMP added to solve problem in current version of textboxDatavalidator to not allow cent symbol
            e.Handled = False
        ElseIf e.KeyChar = ChrW(163) Then
            'TEMP added to solve problem in current version of textboxDatavalidator to not allow pound symbol
            e.Handled = False
        ElseIf e.KeyChar = Chr(32) And ValidationType <> ValidationTypes.Numeric And ValidationType <> ValidationTypes.NumericDecimal And ValidationType <> ValidationTypes.NumericDecimalWithMinusSign And ValidationType <> ValidationTypes.Currency And ValidationType <> ValidationTypes.DateTextBox Then
            'Space key pressed
            e.Handled = False
            LastWasSpace = True
        Else
            ' Only keys that are not control characters, cent or pound reach this point, space only in
            ' the number and date modes, which refuse it. Enter and backspace are accepted in every mode.
            Select Case ValidationType

                Case ValidationTypes.Alphabetical
                    If Char.IsLetter(e.KeyChar) = False Then
                        e.Handled = True
                    End If
                Case ValidationTypes.Numeric
                    If Char.IsNumber(e.KeyChar) = False Then
                        e.Handled = True
                    End If
                Case ValidationTypes.Alphanumeric
                    If Char.IsLetterOrDigit(e.KeyChar) = False Then
                        e.Handled = True
                    End If
                Case ValidationTypes.NumericDecimal
                    ' If NOT Numeric then assume it is number and remember not to allow second Separater key as decimalsep
                    If Char.IsNumber(e.KeyChar) = False Then
                        'error here if number comes outside current culture locale
                        If e.KeyChar = CChar(DSep) Then
                            ' The text left after the selection is replaced is checked, so a
                            ' separator may overwrite a selection holding the first one.
                            If (Sender.Text.Remove(Sender.SelectionStart, Sender.SelectionLength).Contains(DSep)) Then e.Handled = True
                        Else
                            e.Handled = True
                            Exit Select
                        End If
                    End If
                Case ValidationTypes.NumericDecimalWithMinusSign
                    If Char.IsNumber(e.KeyChar) = False Then
                        If e.KeyChar = CChar(DSep) Then
                            If (Sender.Text.Remove(Sender.SelectionStart, Sender.SelectionLength).Contains(DSep)) Then e.Handled = True
                        ElseIf e.KeyChar = "-" Then
                            ' The minus sign is accepted once, at the start.
                            If (Sender.Text.Contains("-")) Or Sender.SelectionStart > 0 Then e.Handled = True
                        Else
                            e.Handled = True
                            Exit Select
                        End If
                    End If
                Case ValidationTypes.Currency
                    ' If NOT Numeric then assume it is number and remember not to allow second Separater key as decimalsep
                    If Char.IsNumber(e.KeyChar) = False Then
                        ' Group separators are accepted any number of times, in any position.
                        If e.KeyChar = CChar(GSep) Then
                            'group sep is ,
                            e.Handled = False
                        ElseIf e.KeyChar = CChar(DSep) Then
                            'decimal sep is .
                            If (Sender.Text.Remove(Sender.SelectionStart, Sender.SelectionLength).Contains(DSep)) Then e.Handled = True
                        ElseIf e.KeyChar = CChar(CSym) Then
                            'Currency Symbol is $
                            e.Handled = False
                        Else
                            e.Handled = True
                            Exit Select
                        End If
                    End If
                Case ValidationTypes.DateTextBox
                    '{"Alphabet Keys and Symbols}
                    If InStr(" !~`#@$%^&*()_+|-=\{}[]:;<>?,.""'""ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz", e.KeyChar) > 0 Then
                        e.Handled = True
                    End If
                Case ValidationTypes.CapitaliseEachWordAlphabetical
                    If Char.IsNumber(e.KeyChar) = True Then
                        'NUMBER
                        e.Handled = True
                        Exit Sub
                    Else
                        If Char.IsLetter(e.KeyChar) = True Then
                            'char is Letter
                            e.Handled = False
                            Capitalise(Sender, e, s)
                        Else
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                Case ValidationTypes.CapitaliseEachWordAlphanumeric
                    If Char.IsNumber(e.KeyChar) = True Then
                        'NUMBER
                        e.Handled = False
                        Capitalise(Sender, e, s)
                    Else
                        'char is Letter
                        If Char.IsLetter(e.KeyChar) = True Then
                            e.Handled = False
                            Capitalise(Sender, e, s)
                        Else
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                Case ValidationTypes.CapitaliseEachWordAll
                    Capitalise(Sender, e, s)
                Case ValidationTypes.None
                    'Do nothing
            End Select
        End If
        ''uses ascii to detect the enterkey
        If FocusNextOnEnter And Asc(e.KeyChar) = Keys.Enter Then
            ' Enter is a control character and is left unhandled. The TAB moves focus to the next
            ' control in tab order.
            SendKeys.Send("{TAB}")
        End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ValidateTextBox")
        End Try
    End Sub

    Private Sub Capitalise(ByRef Sender As System.Windows.Forms.TextBox, ByRef e As System.Windows.Forms.KeyPressEventArgs, ByVal c As String)
        'If s begins with a letter then capitalise it
        If Sender.SelectionStart = 0 Then
            LastWasSpace = True
        End If
        ' When a word starts, the keystroke is suppressed and its upper-case form takes the place of
        ' the selection at the caret. The caret then moves past it.
        If LastWasSpace = True Then
            e.Handled = True
            Sender.SelectedText = c
            ' Only the first letter after a space, a backspace over a space, or position 0 is
            ' capitalised. Later letters stay as typed.
            LastWasSpace = False
        End If
    End Sub

#Region "FormatTextBox"
    Private Sub FormatTextbox(ByRef Sender As System.Windows.Forms.TextBox, Optional ByVal NumberofDigitsAfterDecimal As Integer = 2)
        If IsNumeric(Sender.Text) Then
            'convert to number to remove any decimals
            Sender.Text = FormatNumber(Val(Sender.Text), NumberofDigitsAfterDecimal)
        End If
    End Sub
#End Region
End Module
