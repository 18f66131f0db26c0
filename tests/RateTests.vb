''' <summary>
''' Rate calls calRate with the fixed middle arguments 10 and 1. It returns the not-found flag,
''' rate, minimum, maximum, change type and any message as one string. Company 0 takes the default
''' scheme from rule 12 and company 11 its own scheme, while company 12, which has none, falls back
''' to the default and shows a message. The admission date of the given IP number, set against the
''' cut-off in rule 224, picks the rate columns, and F gives change type 1. Tests that edit rule
''' rows restore them in Finally.
''' </summary>
Public Class RateTests
    Public Sub New()
        Database.Open()
    End Sub

    Private Shared Function Rate(ByVal company As Short, ByVal service As Integer, Optional ByVal ipNo As Integer = 0, Optional ByVal free As String = "") As String
        Dim r, min, max As Double, changeType As Integer, message As String = ""
        Dim notFound As Boolean = calRate(company, 10, service, 1, free, r, min, max, changeType, message, ipNo)
        Return notFound & " " & r & " " & min & " " & max & " " & changeType & If(message = "", "", " " & message)
    End Function

    <Fact>
    Public Sub RateComesFromTheSchemeOfTheCompanyOrTheDefault()
        Assert.Equal("False 500 400 600 2", Rate(0, 101))
        Assert.Equal("False 300 300 300 1", Rate(11, 101))
        Dim result As String = ""
        Dim boxes = Dialogs.Answer(Sub() result = Rate(12, 101))
        Assert.Equal("False 500 400 600 2", result)
        Assert.StartsWith("Scheme code is not defined for company code 12", boxes.Single().Text)
    End Sub

    <Fact>
    Public Sub AdmissionDateAgainstTheCutOffPicksTheColumns()
        Assert.Equal("False 500 400 600 2", Rate(0, 101, 500))
        Assert.Equal("False 450 350 550 2", Rate(0, 101, 400))
    End Sub

    <Fact>
    Public Sub RateChangeTypeRules()
        Assert.Equal("False 500 400 600 1", Rate(0, 101, free:="F"))
        Assert.Equal("False 0 0 0 3", Rate(0, 102))
        Assert.Equal("False 250 0 0 1", Rate(0, 103))
    End Sub

    <Fact>
    Public Sub MissingRateIsToldUnlessTheMessageIsOff()
        Dim result As String = ""
        Dim boxes = Dialogs.Answer(Sub() result = Rate(0, 199))
        Assert.Equal("True 0 0 0 0 Enter record in service rate master for scheme code 1", result)
        Assert.Equal("Enter record in service rate master for scheme code 1", boxes.Single().Text)
        ShowRateNotFoundMsg = False
        Try
            boxes = Dialogs.Answer(Sub() result = Rate(0, 199))
            Assert.StartsWith("True", result)
            Assert.Empty(boxes)
        Finally
            ShowRateNotFoundMsg = True
        End Try
    End Sub

    <Fact>
    Public Sub SharesAndComponents()
        Dim share As Double
        Assert.False(calShare(10, 101, 1, 0, share))
        Assert.Equal(20.0, share)
        Assert.False(calShare(10, 101, 1, 0, share, lvIpNo:=400))
        Assert.Equal(15.0, share)
        Dim value As Object = Nothing
        Assert.False(CompRate(0, 10, 101, 20, 201, 1, 4, CompVal:=value))
        Assert.Equal(12.5, CDbl(value))
        Assert.False(CompRate(0, 10, 101, 200.0, 20, 201, 1, 4, Nothing, value))
        Assert.Equal(25.0, CDbl(value))
        Dim rows As DataSet = Nothing
        Assert.False(CompRateMst(0, 10, 101, rows, 4))
        Assert.Equal(201, rows.Tables(0).Rows(0)("srv_cd_cmpnt"))
        Dim message As String = "x"
        Assert.True(CompRateMst(0, 10, 101, rows, 9, message))
        Assert.Equal("", message)
        Dim show As Boolean
        Assert.Equal(1S, DefaultSchemeForCompany(show))
        Assert.True(show)
    End Sub

    <Fact>
    Public Sub NoDefaultSchemeStopsEveryRateLookUp()
        F2Help.ExecuteQuery("update rulemst set data1 = '0' where ruleid = 12")
        Try
            Dim share As Double, value As Object = Nothing, rows As DataSet = Nothing
            Assert.True(calRate(0, 10, 101, 1))
            Assert.Equal("Set Default Scheme code in Rule Master for Rule Id 12", ErrMsg1)
            Assert.True(calShare(10, 101, 1, 0, share))
            Assert.True(CompRate(0, 10, 101, 20, 201, 1, 4))
            Assert.True(CompRate(0, 10, 101, 200.0, 20, 201, 1, 4))
            Assert.True(CompRateMst(0, 10, 101, rows, 4))
        Finally
            F2Help.ExecuteQuery("update rulemst set data1 = '1' where ruleid = 12")
        End Try
    End Sub

    <Fact>
    Public Sub MissingCutOffRuleOrFailedLookUpIsToldAndNoRateFound()
        Dim share As Double, found() As Boolean = Nothing
        Dim lookUps = Function(ipNo As Object) Dialogs.Answer(Sub() found = {calRate(0, 10, 101, 1, lvIpNo:=ipNo), calShare(10, 101, 1, 0, share, lvIpNo:=ipNo),
                                                                          CompRate(0, 10, 101, 20, 201, 1, 4, lvIpNo:=ipNo), CompRate(0, 10, 101, 200.0, 20, 201, 1, 4, lvIpNo:=ipNo)})
        ' Admission 600 has no admission date, so reading it fails.
        Assert.Equal(4, lookUps(600).Count)
        Assert.Equal({True, True, True, True}, found)
        F2Help.ExecuteQuery("delete from rulemst where ruleid = 224")
        Try
            Dim boxes = lookUps(500)
            Assert.Equal({True, True, True, True}, found)
            Assert.Equal(4, boxes.Count)
            Assert.All(boxes, Sub(b) Assert.Equal("Please Enter The Cut Off Date In The Rule Master", b.Text))
        Finally
            F2Help.ExecuteQuery("insert into rulemst (ruleid, data1) values (224, '2024-04-01')")
        End Try
    End Sub
End Class
