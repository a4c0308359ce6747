Imports SysAdmin.AD

Public Class ADTests
    <Fact>
    Public Sub UsersListHasSeed()
        Dim users = New Users().List()
        Assert.Contains(users, Function(u) u.Name = "Jane Doe")
    End Sub
End Class
