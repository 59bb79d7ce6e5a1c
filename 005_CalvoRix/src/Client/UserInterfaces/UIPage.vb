' Shows one page. It loads the page's background picture from the pages folder, or draws an error
' message on a blank bitmap when that fails. It then places every icon of the page on that picture
' and adds a tool tip and mouse handlers to each. Mouse events from an icon control are matched
' back to their Icon by searching the page's icon list, then passed to overridable hooks that
' derived pages fill in. Closing removes those handlers and disposes the icon controls, the
' background image and the picture, so the Page setter must run before the form closes.
Imports CalvoRix.Common.Resources
Imports CalvoRix.Lib
Namespace Client.UserInterfaces
Public Class UIPage

    ''' <summary>
    ''' Set only through the Page setter; the icon event handlers and Closing walk its Icons list.
    ''' </summary>
    Protected mPage As SystemStructure.Page
    ''' <summary>
    ''' Imposta il Pagina da visualizzare
    ''' </summary>
    Public Property Page() As SystemStructure.Page
        Get
            Return mPage
        End Get
        Set(ByVal Value As SystemStructure.Page)
            ' Setting the working directory to the application folder makes a relative PagesPath
            ' resolve there, whatever directory was current before.
            Global.System.IO.Directory.SetCurrentDirectory(Windows.Forms.Application.StartupPath)

            mPage = Value
            Dim PicURL As String = SystemStructure.System.PagesPath & "\" & mPage.BackgroundImageURL

            ' The picture is sized to the client area first, because the fallback bitmap below
            ' takes this size.
            mPicture.Size = Me.ClientSize
            Me.Text = mPage.Name
            ' The icons added below stand in pixels of the page's picture: the form's font autoscale
            ' (AutoScaleBaseSize, applied when it is shown) must not scale them to the font found.
            Me.AutoScaleMode = AutoScaleMode.None

            Try
                mPicture.BackgroundImage = System.Drawing.Bitmap.FromFile(PicURL)
            Catch
                mPicture.BackgroundImage = New System.Drawing.Bitmap(mPicture.Size.Width, mPicture.Size.Height)
                Dim gr As Graphics = System.Drawing.Graphics.FromImage(mPicture.BackgroundImage)
                gr.DrawString(Common.Resources.StringResources.StringName(Common.Resources.StringResources.StringNames.PageURLNotExists) & vbNewLine & PicURL, mPicture.Font, New System.Drawing.SolidBrush(System.Drawing.Color.Black), 5, 5)
                gr.Dispose()
            Finally

                ' Because this runs in Finally, the icons are placed whether the background loaded
                ' or not.
                For Each objChild As SystemStructure.Icon In mPage.Icons
                    AddIcon(objChild)
                Next

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Creates the icon's control in editable form on a design-time page and in plain form
    ''' otherwise. It then positions the control, gives it a tool tip, adds it on top of the picture
    ''' and hooks the three mouse events that Closing later unhooks.
    ''' </summary>
    Public Overridable Sub AddIcon(ByVal Icon As SystemStructure.Icon)
        If TypeOf Me Is UIDesignTimePage Then
            Icon.CreateModifyGraphic()
        Else
            Icon.CreateGraphic()
        End If
        Icon.Initialize()
        Icon.UpdateToGraphic()
        ' AutoScrollPosition is zero or negative when scrolled, so page coordinates are shifted
        ' into view. For example, an icon at X=100 on a picture scrolled 40 pixels right gets -40
        ' added and sits at X=60.
        Icon.UI.Location = New System.Drawing.Point(Icon.Location.X + mPicture.AutoScrollPosition.X, Icon.Location.Y + mPicture.AutoScrollPosition.Y)
        ' An empty description falls back to the icon's name, so every icon has a tool tip.
        If Icon.Description <> "" Then
            Me.tlt.SetToolTip(Icon.UI, Icon.Description)
        Else
            Me.tlt.SetToolTip(Icon.UI, Icon.Name)
        End If

        mPicture.AddGraphicObject(Icon.UI)
        Icon.UI.BringToFront()
        Icon.UI.OriginalSize = Icon.Size
        Icon.UI.OriginalLocation = Icon.Location
        AddHandler Icon.UI.MouseDown, AddressOf MouseDownOnIcon
        AddHandler Icon.UI.MouseMove, AddressOf MouseMoveOnIcon
        AddHandler Icon.UI.DoubleClick, AddressOf DoubleClickOnIcon
        mPicture.Invalidate()
    End Sub
    ''' <summary>
    ''' Ignores buttons other than left and right. Only the first icon whose control is the sender
    ''' is handled, and a sender with no matching icon does nothing.
    ''' </summary>
    Private Sub MouseDownOnIcon(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Or e.Button = Windows.Forms.MouseButtons.Right Then
            For Each obj As SystemStructure.Icon In mPage.Icons
                If obj.UI Is sender Then
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        Me.MouseLeftOnIcon(obj)
                    End If
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        Me.MouseRigthOnIcon(obj)
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub DoubleClickOnIcon(ByVal sender As Object, ByVal e As EventArgs)
        For Each obj As SystemStructure.Icon In mPage.Icons
            If obj.UI Is sender Then
                Me.DoubleClickOnIcon(obj)
                Exit For
            End If
        Next
    End Sub

    Private Sub MouseMoveOnIcon(ByVal sender As System.Object, ByVal e As MouseEventArgs)
        For Each obj As SystemStructure.Icon In mPage.Icons
            If obj.UI Is sender Then
                Me.MouseMoveOnIcon(obj)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Empty hooks for derived pages to override. The private handlers of the same name differ only
    ''' by parameter type, which selects these overloads.
    ''' </summary>
    Protected Overridable Sub MouseRigthOnIcon(ByRef Icon As SystemStructure.Icon)
    End Sub

    Protected Overridable Sub MouseLeftOnIcon(ByRef Icon As SystemStructure.Icon)
    End Sub

    Protected Overridable Sub MouseMoveOnIcon(ByRef Icon As SystemStructure.Icon)
    End Sub

    Protected Overridable Sub DoubleClickOnIcon(ByRef Icon As SystemStructure.Icon)
    End Sub

    Private Sub UIPage_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        For Each obj As SystemStructure.Icon In Page.Icons
            If Not obj.UI Is Nothing Then
                RemoveHandler obj.UI.MouseDown, AddressOf MouseDownOnIcon
                RemoveHandler obj.UI.MouseMove, AddressOf MouseMoveOnIcon
                RemoveHandler obj.UI.DoubleClick, AddressOf DoubleClickOnIcon
                obj.UI.Dispose()
            End If
        Next

        ' The background image is disposed before the reference is cleared, because dropping the
        ' reference alone would leave its bitmap resources to the garbage collector.
        If Not mPicture Is Nothing Then

            If Not mPicture.BackgroundImage Is Nothing Then
                mPicture.BackgroundImage.Dispose()
            End If

            mPicture.BackgroundImage = Nothing
            mPicture.Dispose()
            mPicture = Nothing
            GC.Collect()
        End If
    End Sub
End Class
End Namespace
