Public Class SmokeTests
    <Fact>
    Public Sub PasswordHashIsStable()
        Assert.Equal(Password.Get("admin"), Password.Get("admin"))
    End Sub
End Class
