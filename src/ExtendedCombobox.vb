Public Module ExtendedCombobox

    'Combobox_KeyUp Event Code Start
    Public Sub AutoCompleteCombo_KeyUp(ByVal cbo As System.Windows.Forms.ComboBox, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Ignore navigation and function keys keys
        Dim strSearch As String
        Dim lngIndex As Integer
        Dim objItSelected As Object
        Dim strAllText As String
        Dim strRemainingText As String
        Select Case e.KeyCode
            ' Back and Delete exit here, or the text just erased would be filled straight back in
            ' from the list.
            Case Keys.Back, Keys.Enter, Keys.Delete, Keys.ShiftKey, Keys.ControlKey _
                , Keys.End, Keys.Home, Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Exit Sub

            Case Else
                ' not a navigation key; continue
        End Select


        ' Save initial string
        strSearch = cbo.Text
        ' FindString ignores case and returns -1 when no item starts with the typed text.
        lngIndex = cbo.FindString(strSearch)
        If lngIndex >= 0 Then
            ' Point to first list item which matches initial chars.
            objItSelected = cbo.Items(lngIndex)
            ' Get text of first item
            strAllText = cbo.GetItemText(objItSelected)
            ' Get text not typed yet (will be selected)
            strRemainingText = strAllText.Substring(strSearch.Length)
            ' The typed part keeps the user's own case, and only the rest comes from the item.
            ' Typing "par" against "Paracetamol" gives "paracetamol" with "acetamol" selected
            ' (start 3, length 8).
            cbo.Text = strSearch & strRemainingText
            ' Select transferred text so extra typing replaces it
            cbo.SelectionStart = strSearch.Length
            cbo.SelectionLength = strRemainingText.Length
        Else
            ' No match to early chars.

        End If


    End Sub


    Public Sub AutoCompleteCombo_Leave(ByVal cbo As System.Windows.Forms.ComboBox)
        ' -1 if no exact match
        Dim lngExactMatch As Integer

        lngExactMatch = cbo.FindStringExact(cbo.Text)
        ' With no exact match this is -1, which leaves no item selected.
        cbo.SelectedIndex = lngExactMatch

    End Sub

    Public Sub CheckPaymentInfoRule6288()
        GeneralModule.Mysql = "select * from Rulemst where RuleID=6288"
        GetDataReader(Mysql, Databases.Hospital)
        ' With no rule row the flag keeps its previous value, which starts as False. Only the
        ' first row is read, and "y" counts as "Y".
        If dr.hasrows = True Then
            dr.read()
            If UCase(dr.item("data1")) = "Y" Then
                Main.BlnShowPaymentInfo = True
            Else
                Main.BlnShowPaymentInfo = False
            End If
        End If
        CloseDataReader(dr)
    End Sub


End Module
