Public Class DataAccessTests
    <Fact>
    Public Sub ModuleConnectionsOpenFromTheirSysFiles()
        Database.Open()
        Assert.Equal("Male", GetDcd("SEX", "M"))
    End Sub
End Class
