' The Configurator main window: an MDI frame whose menus open the dialogs the
' library has: open, save and close a system, its design-time pages, the tags, the logins, the client
' configuration and the info window. A palette at the left lists the icons of the page templates in
' <DataServerPath>\Templates; dragging one onto a design-time page places a copy with its tags.
Imports CalvoRix.Client
Imports System.IO
Imports CalvoRix.Client.Templates
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Client.UserInterfaces

Public Class UIConfigurator
    Inherits Form

    Friend mnuPages As New MenuItem("&Apri")
    Friend lswTemplates As New ListView With {.Dock = DockStyle.Left, .Width = 160, .View = View.List}

    Public Sub New()
        Text = "CalvoRix.NET Configurator"
        IsMdiContainer = True
        WindowState = FormWindowState.Maximized
        Menu = New MainMenu(New MenuItem() {
            New MenuItem("&Sistema", New MenuItem() {
                New MenuItem("&Nuovo...", AddressOf NewSystem),
                New MenuItem("&Apri...", Sub() ClientEngine.LoadSystem(Me)),
                New MenuItem("&Salva", AddressOf SaveSystem),
                New MenuItem("&Chiudi", Sub() ClientEngine.CloseSystem(Me)),
                New MenuItem("&Esci", Sub() Close())}),
            New MenuItem("&Pagine", New MenuItem() {mnuPages,
                New MenuItem("&Nuova", AddressOf NewPage),
                New MenuItem("&Rinomina...", AddressOf RenamePage),
                New MenuItem("&Elimina", AddressOf DeletePage),
                New MenuItem("Salva come &template...", AddressOf SaveTemplate)}),
            New MenuItem("&Tag", New MenuItem() {
                New MenuItem("&Elenco tag...", Sub() If ClientEngine.OpenSystem IsNot Nothing Then ClientEngine.ShowTags(Me))}),
            New MenuItem("&Visualizza", New MenuItem() {
                New MenuItem("&Griglia", AddressOf ToggleGrid),
                New MenuItem("&Aggancia alla griglia", AddressOf ToggleSnap)}),
            New MenuItem("S&trumenti", New MenuItem() {
                New MenuItem("&Login...", AddressOf ShowLogins),
                New MenuItem("&Configurazione...", AddressOf ShowConfiguration),
                New MenuItem("&Info...", Sub() Call New UIInfo().ShowDialog(Me))})})
        Controls.Add(lswTemplates)
        AddHandler lswTemplates.ItemDrag, AddressOf DragTemplateIcon
        AddHandler ClientEngine.ChangeSystem, AddressOf onChangeSystem
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        RemoveHandler ClientEngine.ChangeSystem, AddressOf onChangeSystem
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub onChangeSystem(ByRef ClosedSystem As CalvoRix.Client.SystemStructure.System, ByRef OpenSystem As CalvoRix.Client.SystemStructure.System)
        For Each Page As Form In MdiChildren
            Page.Close()
        Next
        mnuPages.MenuItems.Clear()
        If OpenSystem IsNot Nothing Then ClientEngine.FillPagesMenù(mnuPages, AddressOf OpenPage)
        FillTemplates()
    End Sub

    Private ReadOnly Property TemplatesPath() As String
        Get
            Return Path.Combine(ClientEngine.ClientConfiguration.DataServerPath, "Templates")
        End Get
    End Property

    ''' <summary>One palette entry per icon of each template file (*.tlt).</summary>
    Friend Sub FillTemplates()
        lswTemplates.Items.Clear()
        If Not Directory.Exists(TemplatesPath) Then Exit Sub
        For Each File As String In Directory.GetFiles(TemplatesPath, "*.tlt")
            Dim fs As New FileStream(File, FileMode.Open, FileAccess.Read)
            Dim Template As Template = XmlTemplateSerializer.Deserialize(fs)
            fs.Close()
            For Each Icon As SystemStructure.Icon In Template.Icons
                lswTemplates.Items.Add(New ListViewItem(Template.Name & ": " & Icon.Name) With {.Tag = New Object() {Template, Icon}})
            Next
        Next
    End Sub

    ''' <summary>A copy of the template icon and of its tags, as a design-time page takes it on drop.</summary>
    Public Shared Function TemplateIconToDrop(ByVal Item As ListViewItem) As SystemStructure.IconDragAndDrop
        Dim Drop As New SystemStructure.IconDragAndDrop
        ClientEngine.CreateCopyIcon(Item.Tag(0), Item.Tag(1), Drop.Icon, Drop.Tags)
        Return Drop
    End Function

    Private Sub DragTemplateIcon(ByVal sender As Object, ByVal e As ItemDragEventArgs)
        lswTemplates.DoDragDrop(New DataObject(TemplateIconToDrop(e.Item)), DragDropEffects.Copy)
    End Sub

    ''' <summary>The icons of the active page and the tags they use, saved as Templates\<name>.tlt.</summary>
    Private Sub SaveTemplate(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = TryCast(ActiveMdiChild, UIDesignTimePage)
        If Page Is Nothing Then Exit Sub
        Dim Template As New Template With {.Name = InputBox("Nome del template", Text, Page.Page.Name).Trim()}
        If Template.Name = "" Then Exit Sub
        For Each Icon As SystemStructure.Icon In Page.Page.Icons
            Template.Icons.Add(Icon)
            For Each TagName As String In Icon.SourceTags
                If ClientEngine.OpenSystem.Tags.Contains(TagName) AndAlso Not Template.Tags.Contains(TagName) Then Template.Tags.Add(ClientEngine.OpenSystem.Tags(TagName))
            Next
        Next
        Directory.CreateDirectory(TemplatesPath)
        Dim fs As New FileStream(Path.Combine(TemplatesPath, Template.Name & ".tlt"), FileMode.Create)
        Try
            Call New XmlTemplateSerializer().Serialize(fs, Template)
        Finally
            fs.Close()
        End Try
        FillTemplates()
    End Sub

    Private Sub ToggleGrid(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = TryCast(ActiveMdiChild, UIDesignTimePage)
        If Page IsNot Nothing Then Page.ShowGrid = Not Page.ShowGrid
    End Sub

    Private Sub ToggleSnap(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = TryCast(ActiveMdiChild, UIDesignTimePage)
        If Page IsNot Nothing Then Page.Snap = Not Page.Snap
    End Sub

    Private Sub NewPage(ByVal sender As Object, ByVal e As EventArgs)
        If ClientEngine.OpenSystem Is Nothing Then Exit Sub
        ClientEngine.OpenSystem.Pages.Add(New SystemStructure.Page With {.Name = ClientEngine.OpenSystem.Pages.GetNewName()})
        ClientEngine.FillPagesMenù(mnuPages, AddressOf OpenPage)
    End Sub

    Private Sub RenamePage(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = TryCast(ActiveMdiChild, UIDesignTimePage)
        If Page Is Nothing Then Exit Sub
        Dim Name As String = InputBox("Nome della pagina", Text, Page.Page.Name).Trim()
        If Name = "" OrElse ClientEngine.OpenSystem.Pages.Contains(Name) Then Exit Sub
        Page.Page.Name = Name
        Page.Text = Name
        ClientEngine.FillPagesMenù(mnuPages, AddressOf OpenPage)
    End Sub

    Private Sub DeletePage(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = TryCast(ActiveMdiChild, UIDesignTimePage)
        If Page Is Nothing Then Exit Sub
        Dim Name As String = Page.Page.Name
        Page.Close()
        ClientEngine.DeletePage(Name)
        ClientEngine.FillPagesMenù(mnuPages, AddressOf OpenPage)
    End Sub

    Private Sub OpenPage(ByVal sender As Object, ByVal e As EventArgs)
        ' A page already open comes to the front: the system opens a page once.
        For Each Open As Form In MdiChildren
            If TypeOf Open Is UIDesignTimePage AndAlso String.Compare(CType(Open, UIDesignTimePage).Page.Name, CType(sender, MenuItem).Text, True) = 0 Then Open.Activate() : Exit Sub
        Next
        Dim Page As UIDesignTimePage = ClientEngine.GetDesignTimeUIPage(CType(sender, MenuItem).Text)
        AddHandler Page.Closed, Sub() ClientEngine.CloseUIPage(Page.Page.Name)
        Page.MdiParent = Me
        Page.Show()
    End Sub

    ''' <summary>The open system as its pages show it: a selected icon's move is taken first.</summary>
    Private Sub SaveSystem(ByVal sender As Object, ByVal e As EventArgs)
        If ClientEngine.OpenSystem Is Nothing Then Exit Sub
        For Each Page As UIDesignTimePage In MdiChildren.OfType(Of UIDesignTimePage)()
            Page.UpdateSelectedIcon()
        Next
        ClientEngine.SaveSystem()
    End Sub

    ''' <summary>A new, empty system under a name not yet used, saved at once and opened for design.</summary>
    Private Sub NewSystem(ByVal sender As Object, ByVal e As EventArgs)
        ClientEngine.CloseSystem(Me)
        If Not ClientEngine.Login(Me, Access.Security.LevelOfSecurity.Level2) Then Exit Sub
        Dim Name As String = InputBox("Nome del sistema", Text).Trim()
        If Name = "" OrElse ClientEngine.SystemExists(Name) Then Exit Sub
        ClientEngine.OpenSystem = New CalvoRix.Client.SystemStructure.System With {.Name = Name}
        ClientEngine.SaveSystem()
    End Sub

    Private Sub ShowLogins(ByVal sender As Object, ByVal e As EventArgs)
        If Not ClientEngine.ReLoginDeveloper(Me) Then Exit Sub
        Dim Logins As New UILogins With {.Mode = UILogins.Modes.DESIGNER}
        Logins.Logins = ClientEngine.Security.Logins
        Logins.ShowDialog(Me)
        ClientEngine.SaveSecurity()
    End Sub

    Private Sub ShowConfiguration(ByVal sender As Object, ByVal e As EventArgs)
        Dim Configuration As New UIClientConfiguration With {.ClientConfigurationToModify = ClientEngine.ClientConfiguration}
        If Configuration.ShowDialog(Me) = DialogResult.OK Then ClientEngine.SaveClientConfiguration()
    End Sub
End Class
