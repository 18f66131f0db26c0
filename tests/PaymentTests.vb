''' <summary>
''' Show drives the modal PaymentDetails dialog. A 20 ms timer, started before ShowDialog blocks,
''' waits until the dialog is visible and then stops itself. It records the text and visibility of
''' the six amount boxes and clicks the named button, whose result ShowDialog returns. The total
''' adds every amount, hidden or not: 100 + 50 + 25 + 10 + 5 = 190.00. Deposit and concession boxes
''' are shown only when their Is...Show flags are set.
''' </summary>
Public Class PaymentTests
    Private Shared Function Show(ByVal dialog As PaymentDetails, ByVal button As String, ByRef seen As String) As DialogResult
        Dim shown As String = ""
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick,
            Sub()
                If Not dialog.Visible Then Return
                timer.Stop()
                Dim text = Function(name As String) dialog.Controls.Find(name, True)(0)
                For Each name As String In {"TxtCashAmt", "TxtChequeAmt", "txtCardAmt", "txtDeposit", "txtConcession", "txtTotal"}
                    shown &= text(name).Text & If(text(name).Visible, "", " hidden") & ";"
                Next
                CType(text(button), Button).PerformClick()
            End Sub
        timer.Start()
        Dim result As DialogResult = dialog.ShowDialog()
        timer.Dispose()
        seen = shown
        Return result
    End Function

    <Fact>
    Public Sub AmountsTotalAndAnswer()
        Dim seen As String = ""
        Dim dialog As New PaymentDetails With {.CashAmount = 100, .ChequeAmount = 50, .CardAmount = 25, .DepositAmount = 10, .ConcessionAmount = 5}
        Assert.Equal(DialogResult.OK, Show(dialog, "OK_Button", seen))
        Assert.Equal("100.00;50.00;25.00;10.00 hidden;5.00 hidden;190.00;", seen)
        dialog = New PaymentDetails With {.CashAmount = 12.5, .DepositAmount = 10, .IsDepositShow = True, .IsConcessionShow = True}
        Assert.Equal(DialogResult.Cancel, Show(dialog, "Cancel_Button", seen))
        Assert.Equal("12.50;0.00;0.00;10.00;0.00;22.50;", seen)
    End Sub
End Class
