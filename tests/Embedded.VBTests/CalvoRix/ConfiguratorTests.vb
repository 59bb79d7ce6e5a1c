Imports CalvoRix.Client
Imports CalvoRix.Client.Access

Namespace CalvoRix
    Public Class ConfiguratorTests
        <Fact>
        Public Sub LoginsFileKeepsItsLoginsAndLetsOnlyTheRightPasswordIn()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Dir}
            ClientEngine.Security = New Security With {.ID = 7}
            ClientEngine.Security.Logins.Add(New Login With {.UserName = "progettista", .Password = "Dev1", .Developer = True})
            ClientEngine.Security.Logins.Add(New Login With {.UserName = "operatore", .Password = "op", .Level = Security.LevelOfSecurity.Level2, .AutoLogOut = TimeSpan.FromMinutes(5)})
            ClientEngine.SaveSecurity()
            ClientEngine.Security = Nothing
            ClientEngine.LoadSecurity()

            Assert.Equal(7, ClientEngine.Security.ID)
            Assert.Equal(TimeSpan.FromMinutes(5), ClientEngine.Security.Logins("operatore").AutoLogOut)
            Assert.Throws(Of Global.CalvoRix.Exceptions.UnknowUserException)(Sub() ClientEngine.Security.Login("operatore", "sbagliata"))
            ClientEngine.Security.Login("operatore", "OP")
            Assert.Equal("operatore", ClientEngine.CurrentLoginUserName())
            ClientEngine.Security.DeveloperLogin("progettista", "Dev1")
            Assert.Equal(Security.LevelOfSecurity.Developer, ClientEngine.Security.CurrentLogin.Level)
            Assert.Throws(Of Global.CalvoRix.Exceptions.UnknowUserException)(Sub() ClientEngine.Security.DeveloperLogin("progettista", "dev1"))
        End Sub
    End Class
End Namespace
