Public Class SmokeTests
    <Fact>
    Public Sub Logged()
        Dim ul = Login()
        Assert.True(New dllDomainService().GetUserIsLogged(ul.userinfo, ul.token))
    End Sub
End Class
