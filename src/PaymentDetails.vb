' A Windows Forms dialog that shows how a payment splits across cash, cheque, card, deposit and
' concession. The caller sets the amount and flag properties before showing the form. The Load
' handler then reads them once, writes each amount with two decimals, fills the total box with
' their sum and hides the concession and deposit rows when their flags are off. OK and Cancel set
' DialogResult for the caller and close the form.
Imports Microsoft.VisualBasic.Compatibility

Public Class PaymentDetails
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult lets a ShowDialog caller tell OK apart from Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private _cashamt As Double
    Private _chqamt As Double
    Private _cardamt As Double
    Private _Depositamt As Double
    Private _Totalamt As Double
    Private _Concessionamt As Double
    ''' <summary>
    ''' Boolean fields start False, so both optional rows stay hidden unless the caller sets them
    ''' True before showing.
    ''' </summary>
    Private _IsConcessionShow As Boolean
    Private _IsDepositShow As Boolean

    Private Sub PaymentDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Properties set after Load are not shown, because the boxes are filled only here.
        TxtCashAmt.Text = VB6.Format(CStr(CashAmount), "#0.00")
        TxtChequeAmt.Text = VB6.Format(CStr(ChequeAmount), "#0.00")
        txtCardAmt.Text = VB6.Format(CStr(CardAmount), "#0.00")
        txtDeposit.Text = VB6.Format(CStr(DepositAmount), "#0.00")
        txtConcession.Text = VB6.Format(CStr(ConcessionAmount), "#0.00")
        ' The displayed total comes from the five amounts, not from TotalAmount, and concession is
        ' added rather than subtracted; e.g. 100 + 50.5 + 0 + 20 + 10 gives "180.50".
        txtTotal.Text = VB6.Format(CStr(Val(CashAmount) + Val(ChequeAmount) + Val(CardAmount) + Val(DepositAmount) + Val(ConcessionAmount)), "#0.00")

        If IsConcessionShow = False Then
            ' Controls are looked up by name inside TableLayoutPanel2, so these names must match
            ' the designer's control names.
            TableLayoutPanel2.Controls("txtConcession").Visible = False
            TableLayoutPanel2.Controls("lblConcession").Visible = False
        End If

        If IsDepositShow = False Then
            TableLayoutPanel2.Controls("txtDeposit").Visible = False
            TableLayoutPanel2.Controls("lblDeposit").Visible = False
        End If

    End Sub

    Public Property CashAmount() As Double
        Get
            Return _cashamt
        End Get
        Set(ByVal value As Double)
            _cashamt = value
        End Set
    End Property

    Public Property ChequeAmount() As Double
        Get
            Return _chqamt
        End Get
        Set(ByVal value As Double)
            _chqamt = value
        End Set
    End Property

    Public Property CardAmount() As Double
        Get
            Return _cardamt
        End Get
        Set(ByVal value As Double)
            _cardamt = value
        End Set
    End Property

    Public Property DepositAmount() As Double
        Get
            Return _Depositamt
        End Get
        Set(ByVal value As Double)
            _Depositamt = value
        End Set
    End Property

    ''' <summary>
    ''' TotalAmount keeps whatever the caller assigns; Load never reads or updates it.
    ''' </summary>
    Public Property TotalAmount() As Double
        Get
            Return _Totalamt
        End Get
        Set(ByVal value As Double)
            _Totalamt = value
        End Set
    End Property

    Public Property ConcessionAmount() As Double
        Get
            Return _Concessionamt
        End Get
        Set(ByVal value As Double)
            _Concessionamt = value
        End Set
    End Property


    Public Property IsConcessionShow() As Boolean
        Get
            Return _IsConcessionShow
        End Get
        Set(ByVal value As Boolean)
            _IsConcessionShow = value
        End Set
    End Property

    Public Property IsDepositShow() As Boolean
        Get
            Return _IsDepositShow
        End Get
        Set(ByVal value As Boolean)
            _IsDepositShow = value
        End Set
    End Property


End Class
