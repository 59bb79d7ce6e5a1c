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

        ' A logins file that does not read back is reported (the box is closed as a user would) and
        ' leaves no login in: each one is refused as an unknown user.
        <Fact>
        Public Sub ACorruptLoginsFileIsReportedAndEveryLoginIsThenRefusedAsUnknown()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            File.WriteAllBytes(Path.Combine(Dir, "bin.calvorix"), New Byte() {1, 2, 3})
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Dir}
            ClientEngine.Security = Nothing
            Using Dismiss As New Timer With {.Interval = 200, .Enabled = True}
                AddHandler Dismiss.Tick, Sub()
                                             For Each w As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                                 If w.GetType().Name = "MessageBoxForm" Then w.Close()
                                             Next
                                         End Sub
                ClientEngine.LoadSecurity()
            End Using

            Assert.Throws(Of Global.CalvoRix.Exceptions.UnknowUserException)(Sub() ClientEngine.Security.Login("admin", "admin"))
            Assert.Equal("", ClientEngine.CurrentLoginUserName())
        End Sub

        <Fact>
        Public Sub SystemIsSavedAndOpenedAgainWithItsPagesAndUnderlinedFonts()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Dir}
            Dim Plant As New SystemStructure.System With {.Name = "Impianto", .Description = "prova"}
            Dim Home As New SystemStructure.Page With {.Name = "Home"}
            Dim Temperature As New SystemStructure.AnalogIcon With {.Name = "T1", .Font = New Font("Arial", 10, FontStyle.Underline), .SourceTags = New Specialized.StringCollection}
            Home.Icons.Add(Temperature)
            Plant.Pages.Add(Home)
            ClientEngine.SaveSystem(Plant)
            ClientEngine.LoadSystem("Impianto")

            Assert.Contains("Impianto", ClientEngine.LoadSystemNames().Cast(Of String)())
            Assert.Equal("prova", ClientEngine.OpenSystem.Description)
            Dim Icon As SystemStructure.Icon = ClientEngine.OpenSystem.Pages("Home").Icons("T1")
            Assert.True(Icon.Font.Underline)
        End Sub

        ' A system saved where the decimal separator is a comma opens where it is a point with the same font size and range.
        <Fact>
        Public Sub ASystemSavedWithDecimalCommasOpensWithItsFontSizeAndRangeUnderDecimalPoints()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Dir}
            Dim Plant As New SystemStructure.System With {.Name = "Virgola"}
            Dim Home As New SystemStructure.Page With {.Name = "Home"}
            Home.Icons.Add(New SystemStructure.AnalogIcon With {.Name = "T1", .Font = New Font("Arial", 8.25F), .MinValue = 0.5, .MaxValue = 99.5, .SourceTags = New Specialized.StringCollection})
            Plant.Pages.Add(Home)
            Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Try
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
                ClientEngine.SaveSystem(Plant)
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                ClientEngine.LoadSystem("Virgola")
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = Culture
            End Try
            Dim Icon As SystemStructure.AnalogIcon = ClientEngine.OpenSystem.Pages("Home").Icons("T1")
            Assert.Equal(8.25F, Icon.Font.Size)
            Assert.Equal({0.5, 99.5}, {Icon.MinValue, Icon.MaxValue})
        End Sub

        <Fact>
        Public Sub DesignTimePageShowsItsIconsAsMovableGraphics()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Dir}
            Dim Plant As New SystemStructure.System With {.Name = "Disegno"}
            Dim Home As New SystemStructure.Page With {.Name = "Home"}
            Home.Icons.Add(New SystemStructure.AnalogIcon With {.Name = "T1", .Font = New Font("Arial", 10), .Location = New Point(40, 30), .Size = New Size(60, 20), .SourceTags = New Specialized.StringCollection})
            Plant.Pages.Add(Home)
            ClientEngine.SaveSystem(Plant)
            ClientEngine.LoadSystem("Disegno")
            Dim Page As Form = ClientEngine.GetDesignTimeUIPage("Home")
            Page.Show()
            Application.DoEvents()
            Dim Graphics As List(Of Global.CalvoRix.Lib.GraphicModifyIcon) = Descendants(Page).OfType(Of Global.CalvoRix.Lib.GraphicModifyIcon)().ToList()
            Page.Close()
            Assert.Single(Graphics)
        End Sub

        <Fact>
        Public Sub LoginEndsAfterItsAutomaticLogoutTime()
            Dim Logins As New Security
            Dim Operator1 As New Login With {.UserName = "operatore", .Password = "op", .Level = Security.LevelOfSecurity.Level2, .AutoLogOut = TimeSpan.FromMilliseconds(300)}
            Logins.Logins.Add(Operator1)
            Logins.Login("operatore", "op")
            Dim Limit As Date = Now.AddSeconds(5)
            While Logins.CurrentLogin IsNot Nothing AndAlso Now < Limit
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Null(Logins.CurrentLogin)
        End Sub

        Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
            Return c.Controls.Cast(Of Control)().SelectMany(Function(x) New Control() {x}.Concat(Descendants(x)))
        End Function
    End Class
End Namespace
