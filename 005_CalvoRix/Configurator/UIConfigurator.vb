' The Configurator main window (no file held it): an MDI frame whose menus open the dialogs the
' library has: open, save and close a system, its design-time pages, the tags, the logins, the client
' configuration and the info window.
Imports CalvoRix.Client
Imports CalvoRix.Client.UserInterfaces

Public Class UIConfigurator
    Inherits Form

    Friend mnuPages As New MenuItem("&Pagine")

    Public Sub New()
        Text = "CalvoRix.NET Configurator"
        IsMdiContainer = True
        WindowState = FormWindowState.Maximized
        Menu = New MainMenu(New MenuItem() {
            New MenuItem("&Sistema", New MenuItem() {
                New MenuItem("&Nuovo...", AddressOf NewSystem),
                New MenuItem("&Apri...", Sub() ClientEngine.LoadSystem(Me)),
                New MenuItem("&Salva", Sub() If ClientEngine.OpenSystem IsNot Nothing Then ClientEngine.SaveSystem()),
                New MenuItem("&Chiudi", Sub() ClientEngine.CloseSystem(Me)),
                New MenuItem("&Esci", Sub() Close())}),
            mnuPages,
            New MenuItem("&Tag", Sub() If ClientEngine.OpenSystem IsNot Nothing Then ClientEngine.ShowTags(Me)),
            New MenuItem("S&trumenti", New MenuItem() {
                New MenuItem("&Login...", AddressOf ShowLogins),
                New MenuItem("&Configurazione...", AddressOf ShowConfiguration),
                New MenuItem("&Info...", Sub() Call New UIInfo().ShowDialog(Me))})})
        AddHandler ClientEngine.ChangeSystem, AddressOf onChangeSystem
    End Sub

    Private Sub onChangeSystem(ByRef ClosedSystem As CalvoRix.Client.SystemStructure.System, ByRef OpenSystem As CalvoRix.Client.SystemStructure.System)
        mnuPages.MenuItems.Clear()
        If OpenSystem IsNot Nothing Then ClientEngine.FillPagesMenù(mnuPages, AddressOf OpenPage)
    End Sub

    Private Sub OpenPage(ByVal sender As Object, ByVal e As EventArgs)
        Dim Page As UIDesignTimePage = ClientEngine.GetDesignTimeUIPage(CType(sender, MenuItem).Text)
        Page.MdiParent = Me
        Page.Show()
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
