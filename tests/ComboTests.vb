''' <summary>
''' Exercises the autocomplete combo handlers on a shown form. KeyUp completes typed text from the
''' item list and selects the untyped tail, while Backspace keeps the text as typed. Leave selects
''' an item only on an exact text match, and RtnCboListIdx finds a bound row by its value. Each test
''' builds and disposes its own form, and the combo is on a visible form before any handler runs.
''' </summary>
Public Class ComboTests
    <Fact>
    Public Sub TypingCompletesAndLeavingSelectsTheExactItem()
        Using frm As New Form, combo As New ComboBox
            combo.Items.AddRange({"Paracetamol", "Pantoprazole", "Ibuprofen"})
            frm.Controls.Add(combo)
            frm.Show()
            combo.Text = "Par"
            ' Typing "Par" completes to the 11-letter "Paracetamol" with SelectionStart 3 and
            ' SelectionLength 8, so the typed 3 letters stay and the next keystroke overwrites the
            ' completed 8.
            AutoCompleteCombo_KeyUp(combo, New KeyEventArgs(Keys.R))
            Assert.Equal("Paracetamol 3 8", combo.Text & " " & combo.SelectionStart & " " & combo.SelectionLength)
            combo.Text = "pa"
            ' After Backspace the lowercase "pa" is left exactly as typed, with no completion to
            ' "Pantoprazole".
            AutoCompleteCombo_KeyUp(combo, New KeyEventArgs(Keys.Back))
            Assert.Equal("pa", combo.Text)
            combo.Text = "Ibuprofen"
            ' "Ibuprofen" matches the third item exactly, so Leave sets SelectedIndex 2, while the
            ' bare prefix "Ibu" leaves it at -1.
            AutoCompleteCombo_Leave(combo)
            Assert.Equal(2, combo.SelectedIndex)
            combo.Text = "Ibu"
            AutoCompleteCombo_Leave(combo)
            Assert.Equal(-1, combo.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ShiftAndControlKeysLeaveTheCompletion()
        Using frm As New Form, combo As New ComboBox
            combo.Items.AddRange({"Azithromycin 250 mg", "Amoxicillin 500 mg"})
            frm.Controls.Add(combo)
            frm.Show()
            ' Shift+A types a capital "A" and "z" and "i" follow, while the lone ShiftKey and
            ' ControlKey releases type nothing and must not disturb the completion, so "Azi" ends
            ' as "Azithromycin 250 mg" with 16 of its 19 characters selected.
            For Each typed As KeyEventArgs In {New KeyEventArgs(Keys.A Or Keys.Shift), New KeyEventArgs(Keys.ShiftKey), New KeyEventArgs(Keys.Z), New KeyEventArgs(Keys.ControlKey), New KeyEventArgs(Keys.I)}
                ' Each typed key replaces the current selection, as typing over a completed tail
                ' does.
                If typed.KeyCode <> Keys.ShiftKey AndAlso typed.KeyCode <> Keys.ControlKey Then combo.SelectedText = If(typed.Shift, "A", typed.KeyCode.ToString().ToLower())
                AutoCompleteCombo_KeyUp(combo, typed)
            Next
            Assert.Equal("Azithromycin 250 mg 3 16", combo.Text & " " & combo.SelectionStart & " " & combo.SelectionLength)
        End Using
    End Sub

    <Fact>
    Public Sub ListIndexOfAValueOnABoundCombo()
        Using frm As New Form, combo As New ComboBox
            Dim table As New DataTable
            table.Columns.Add("cd", GetType(Long))
            table.Columns.Add("dcd")
            table.Rows.Add(10L, "OPD")
            table.Rows.Add(20L, "IPD")
            combo.DataSource = table
            combo.ValueMember = "cd"
            combo.DisplayMember = "dcd"
            frm.Controls.Add(combo)
            frm.Show()
            combo.SelectedIndex = 0
            ' Value 20 is the second row's cd, so index 1 comes back as a Long, and the combo's
            ' own SelectedIndex stays 0.
            Assert.Equal(1L, RtnCboListIdx(combo, 20))
            Assert.Equal(0, combo.SelectedIndex)
        End Using
    End Sub
End Class
