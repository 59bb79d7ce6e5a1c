Imports CalvoRix.Client
Imports CalvoRix.Client.UserInterfaces

Namespace CalvoRixConfigurator
    Public Class ConfiguratorWindowTests
        Private Shared Function Menu(ByVal w As Form, ByVal ParamArray Path As String()) As MenuItem
            Dim Items As Menu.MenuItemCollection = w.Menu.MenuItems
            Dim Item As MenuItem = Nothing
            For Each p As String In Path
                Item = Items.Cast(Of MenuItem)().First(Function(x) x.Text = p)
                Items = Item.MenuItems
            Next
            Return Item
        End Function

        Private Shared Function NewWindow(ByVal Plant As SystemStructure.System) As Global.CalvoRixConfigurator.UIConfigurator
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))}
            ClientEngine.Security = New Access.Security
            ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.Configurator)
            Dim Window As New Global.CalvoRixConfigurator.UIConfigurator
            Window.Show()
            ClientEngine.OpenSystem = Plant
            Return Window
        End Function

        <Fact>
        Public Sub PagesAreAddedRenamedAndDeletedFromThePagesMenu()
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(New SystemStructure.System With {.Name = "Impianto"})
            Menu(Window, "&Pagine", "&Nuova").PerformClick()
            Menu(Window, "&Pagine", "&Nuova").PerformClick()
            Assert.Equal({"(1)Nuova Pagina", "(2)Nuova Pagina"}, Menu(Window, "&Pagine", "&Apri").MenuItems.Cast(Of MenuItem).Select(Function(x) x.Text))
            Menu(Window, "&Pagine", "&Apri", "(2)Nuova Pagina").PerformClick()
            DesignTests.Answer(Of Form)(Sub(f) DesignTests.Descendants(f).OfType(Of TextBox)().First().Text = "Caldaia")
            Menu(Window, "&Pagine", "&Rinomina...").PerformClick()
            Assert.NotNull(ClientEngine.OpenSystem.Pages("Caldaia"))
            Menu(Window, "&Pagine", "&Elimina").PerformClick()
            Window.Close()
            Assert.Equal({"(1)Nuova Pagina"}, ClientEngine.OpenSystem.Pages.Cast(Of SystemStructure.Page).Select(Function(x) x.Name))
        End Sub

        <Fact>
        Public Sub PageSavedAsTemplateIsDroppedWithItsTagsOnAnotherPage()
            Dim Plant As New SystemStructure.System With {.Name = "Impianto"}
            Plant.Tags.Add(New SystemStructure.NumericTag With {.Name = "Temperatura"})
            Dim Boiler As New SystemStructure.Page With {.Name = "Caldaia"}
            Boiler.Icons.Add(New SystemStructure.AnalogIcon With {.Name = "T1", .Font = New Font("Arial", 10), .Size = New Size(60, 20), .SourceTags = New Specialized.StringCollection From {"Temperatura"}})
            Plant.Pages.Add(Boiler)
            Plant.Pages.Add(New SystemStructure.Page With {.Name = "Vuota"})
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Plant)
            Menu(Window, "&Pagine", "&Apri", "Caldaia").PerformClick()
            DesignTests.Answer(Of Form)(Sub(f) DesignTests.Descendants(f).OfType(Of TextBox)().First().Text = "Caldaia")
            Menu(Window, "&Pagine", "Salva come &template...").PerformClick()
            Assert.True(File.Exists(Path.Combine(ClientEngine.ClientConfiguration.DataServerPath, "Templates", "Caldaia.tlt")))

            Plant.Tags.Remove("Temperatura")
            Menu(Window, "&Pagine", "&Apri", "Vuota").PerformClick()
            Dim Page As UIDesignTimePage = CType(Window.ActiveMdiChild, UIDesignTimePage)
            Dim Item As ListViewItem = DesignTests.Field(Of ListView)(Window, "lswTemplates").Items.Cast(Of ListViewItem).Single()
            Dim Drop As New DragEventArgs(New DataObject(Global.CalvoRixConfigurator.UIConfigurator.TemplateIconToDrop(Item)), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            Page.GetType().GetMethod("mPicture_DragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Page, New Object() {Nothing, Drop})
            Window.Close()
            Assert.Equal("T1", Plant.Pages("Vuota").Icons.Cast(Of SystemStructure.Icon).Single().Name)
            Assert.IsType(Of SystemStructure.NumericTag)(Plant.Tags("Temperatura"))
        End Sub

        <Fact>
        Public Sub ADroppedTagRenamedBecauseTheSystemHasItsNameWithAnotherTypeIsTheOneItsIconShows()
            Dim Plant As New SystemStructure.System With {.Name = "Impianto"}
            Plant.Tags.Add(New SystemStructure.DigitalTag With {.Name = "Temperatura"})
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Plant)
            Dim Drop As New SystemStructure.IconDragAndDrop With {.Tags = New SystemStructure.Tags,
                .Icon = New SystemStructure.AnalogIcon With {.Name = "T1", .Font = New Font("Arial", 10), .SourceTags = New Specialized.StringCollection From {"Temperatura"}}}
            Drop.Tags.Add(New SystemStructure.NumericTag With {.Name = "Temperatura"})
            ClientEngine.AddIconDropped(Drop, Nothing, 0, 0)
            Window.Close()
            Assert.Same(Plant.Tags("Temperatura_1"), Drop.Icon.GetMainTag())
        End Sub

        <Fact>
        Public Sub ASystemSavedWithNoPageIsListedByOpen()
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Nothing)
            ClientEngine.Security.Logins.Add(New Access.Login With {.UserName = "tecnico", .Password = "t", .Level = Access.Security.LevelOfSecurity.Level2})
            ClientEngine.Security.Login("tecnico", "t")
            DesignTests.Answer(Of Form)(Sub(f) DesignTests.Descendants(f).OfType(Of TextBox)().First().Text = "Vuoto")
            Menu(Window, "&Sistema", "&Nuovo...").PerformClick()
            Menu(Window, "&Sistema", "&Chiudi").PerformClick()
            Dim Listed As String() = Nothing
            DesignTests.Answer(Of UIOpenSystem)(Sub(f) Listed = DesignTests.Field(Of ListView)(f, "lsw").Items.Cast(Of ListViewItem).Select(Function(x) x.Text).ToArray(), "btnCancel")
            Menu(Window, "&Sistema", "&Apri...").PerformClick()
            Window.Close()
            Assert.Equal({"Vuoto"}, Listed)
        End Sub

        <Fact>
        Public Sub OnTheShippedFilesTheDeveloperLogsInAndPlacesEachPaletteIconOnANewPage()
            Dim Shipped As String = Path.Combine(Path.GetDirectoryName(GetType(ConfiguratorWindowTests).Assembly.Location), "..", "Data Server")
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Nothing)
            For Each f As String In Directory.GetFiles(Shipped, "*", SearchOption.AllDirectories)
                Dim Copy As String = ClientEngine.ClientConfiguration.DataServerPath & f.Substring(Shipped.Length)
                Directory.CreateDirectory(Path.GetDirectoryName(Copy))
                File.Copy(f, Copy)
            Next
            ClientEngine.LoadSecurity()
            DesignTests.Answer(Of UILogin)(Sub(f)
                                               DesignTests.Find(Of TextBox)(f, "txtUserName").Text = "admin"
                                               DesignTests.Find(Of TextBox)(f, "txtPassword").Text = "admin"
                                               DesignTests.Answer(Of UILogins)(Sub(l) Return, "btnCancel")
                                           End Sub, "btnOk")
            Menu(Window, "S&trumenti", "&Login...").PerformClick()
            DesignTests.Answer(Of Form)(Sub(f) DesignTests.Descendants(f).OfType(Of TextBox)().First().Text = "Impianto")
            Menu(Window, "&Sistema", "&Nuovo...").PerformClick()
            Menu(Window, "&Pagine", "&Nuova").PerformClick()
            Menu(Window, "&Pagine", "&Apri", "(1)Nuova Pagina").PerformClick()
            Dim Page As UIDesignTimePage = CType(Window.ActiveMdiChild, UIDesignTimePage)
            For Each Item As ListViewItem In DesignTests.Field(Of ListView)(Window, "lswTemplates").Items
                Dim Drop As New DragEventArgs(New DataObject(Global.CalvoRixConfigurator.UIConfigurator.TemplateIconToDrop(Item)), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
                Page.GetType().GetMethod("mPicture_DragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Page, New Object() {Nothing, Drop})
            Next
            Window.Close()
            Assert.Equal(11, ClientEngine.OpenSystem.Pages("(1)Nuova Pagina").Icons.Cast(Of SystemStructure.Icon).Select(Function(i) i.GetType()).Distinct().Count())
        End Sub

        <Fact>
        Public Sub IconsKeepTheirSavedSizeAndPlaceThroughReopenSelectAndSave()
            Dim Plant As New SystemStructure.System With {.Name = "Impianto"}
            Dim Home As New SystemStructure.Page With {.Name = "Home"}
            Home.Icons.Add(New SystemStructure.ClockIcon With {.Name = "K1", .Font = New Font("Arial", 10), .Location = New Point(117, 40), .Size = New Size(100, 30), .SourceTags = New Specialized.StringCollection})
            Plant.Pages.Add(Home)
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Plant)
            For Round As Integer = 1 To 2
                Menu(Window, "&Pagine", "&Apri", "Home").PerformClick()
                Dim Page As UIDesignTimePage = CType(Window.ActiveMdiChild, UIDesignTimePage)
                Page.GetType().GetMethod("MouseLeftOnIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Page, New Object() {Page.Page.Icons("K1")})
                Page.Close()
                Menu(Window, "&Sistema", "&Salva").PerformClick()
                ClientEngine.LoadSystem("Impianto")
            Next
            Dim Icon As SystemStructure.Icon = ClientEngine.OpenSystem.Pages("Home").Icons("K1")
            Assert.Equal(New Rectangle(117, 40, 100, 30), New Rectangle(Icon.Location, Icon.Size))
            ' Moved as a drag leaves it and saved while still selected.
            Menu(Window, "&Pagine", "&Apri", "Home").PerformClick()
            Dim Open As UIDesignTimePage = CType(Window.ActiveMdiChild, UIDesignTimePage)
            Open.GetType().GetMethod("MouseLeftOnIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Open, New Object() {Open.Page.Icons("K1")})
            Open.Page.Icons("K1").UI.Location += New Size(20, 10)
            Menu(Window, "&Sistema", "&Salva").PerformClick()
            ClientEngine.LoadSystem("Impianto")
            Window.Close()
            Assert.Equal(New Point(137, 50), ClientEngine.OpenSystem.Pages("Home").Icons("K1").Location)
        End Sub

        <Fact>
        Public Sub AClosedPageOpensAgainAndClosingTheSystemClosesItsPages()
            Dim Plant As New SystemStructure.System With {.Name = "Impianto"}
            Plant.Pages.Add(New SystemStructure.Page With {.Name = "Home"})
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(Plant)
            Menu(Window, "&Sistema", "&Salva").PerformClick()
            Menu(Window, "&Pagine", "&Apri", "Home").PerformClick()
            Window.ActiveMdiChild.Close()
            Menu(Window, "&Pagine", "&Apri", "Home").PerformClick()
            Menu(Window, "&Pagine", "&Apri", "Home").PerformClick()
            Assert.Single(Window.MdiChildren)
            Menu(Window, "&Sistema", "&Chiudi").PerformClick()
            Dim Left As Integer = Window.MdiChildren.Length
            Window.Close()
            Assert.Equal(0, Left)
        End Sub

        <Fact>
        Public Sub ConfigurationDialogChangesTheClientConfiguration()
            Dim Window As Global.CalvoRixConfigurator.UIConfigurator = NewWindow(New SystemStructure.System With {.Name = "Impianto"})
            ' Through the dialog itself: the menu also saves the file beside the running program.
            DesignTests.Answer(Of UIClientConfiguration)(Sub(f) DesignTests.Find(Of TextBox)(f, "txtIOServerIP").Text = "127.0.0.1", "btnApply")
            Assert.Equal(DialogResult.OK, New UIClientConfiguration With {.ClientConfigurationToModify = ClientEngine.ClientConfiguration}.ShowDialog(Window))
            Assert.Equal("127.0.0.1", ClientEngine.ClientConfiguration.IOServerIP)
            Window.Close()
        End Sub
    End Class
End Namespace
