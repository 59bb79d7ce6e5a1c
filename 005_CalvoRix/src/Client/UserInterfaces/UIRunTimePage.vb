' Runs a page for the operator. A left click on an icon either runs the icon's click script or
' opens one properties window per selectable icon, and a right click runs the icon's right-click
' script. Open property windows are tracked in mChildWindows, their chart requests are re-raised
' as this page's ChartRequest event, and all of them are closed with the page. ScalePage resizes
' the icons and background together.
Imports CalvoRix.Client.SystemStructure
Namespace Client.UserInterfaces
Public Class UIRunTimePage
    Public Event ChartRequest(ByVal Page As UIRunTimePage, ByVal Icon As SystemStructure.Icon)

    Protected mIcon As SystemStructure.Icon
    ''' <summary>
    ''' Holds the UIRunTimeIconProperties windows currently open from this page.
    ''' </summary>
    Private mChildWindows As New ArrayList
    ''' <summary>
    ''' Set while the page closes, so OnUIClose does not remove entries from mChildWindows while the
    ''' Closing loop is enumerating it; changing an ArrayList during For Each throws.
    ''' </summary>
    Private mClosingMe As Boolean = False
    Public ReadOnly Property BackgroundimageSize() As Size
        Get
            Return New Size(Me.mPicture.BackgroundImage.Width, Me.mPicture.BackgroundImage.Height)
        End Get
    End Property

    ''' <summary>
    ''' Multiplies each icon control's geometry and the background size by dx and dy. Every control
    ''' in mPicture must be a GraphicIcon, or the loop's cast fails. Calls compound: the second call
    ''' scales the already scaled image.
    ''' </summary>
    Public Sub ScalePage(ByVal dx As Single, ByVal dy As Single)
        Me.SuspendLayout()
        For Each ctrGraph As [Lib].GraphicIcon In mPicture.Controls
            ctrGraph.Scale(dx, dy)
        Next
        If Me.mPicture.BackgroundImage IsNot Nothing Then
            Dim oldImage As Image = mPicture.BackgroundImage
            ' For example, 801 by 600 with dx 1.25 and dy 0.5 gives 1001.25 and 300, and CInt
            ' makes it 1001 by 300; CInt rounds halves to even, so 400.5 would become 400.
            Dim bmp As Bitmap = New Bitmap(mPicture.BackgroundImage, New Size(CInt(Me.mPicture.BackgroundImage.Width * dx), CInt(Me.mPicture.BackgroundImage.Height * dy)))
            mPicture.BackgroundImage = bmp
            oldImage.Dispose()
        End If
        Me.Invalidate()
        Me.ResumeLayout()
        Me.Refresh()
    End Sub
    Public WriteOnly Property Scrollable() As Boolean
        Set(ByVal Value As Boolean)
            mPicture.AutoScroll = Value
        End Set
    End Property

    Public Property Stretch() As Boolean
        Get
            Return mPicture.Stretch
        End Get
        Set(ByVal Value As Boolean)
            mPicture.Stretch = Value
        End Set
    End Property

    Protected Overrides Sub MouseLeftOnIcon(ByRef Icon As SystemStructure.Icon)
        ' An icon with no left-click script opens a properties window, but only if it is
        ' selectable and has a main tag; otherwise the script is run.
        If Icon.EventLeftClick = "" Then
            If Icon.Selectable AndAlso _
                Icon.GetMainTag IsNot Nothing Then
                ' A window already open for this icon is brought forward instead of opening a
                ' second one.
                For Each tmpWindow As UIRunTimeIconProperties In mChildWindows
                    If tmpWindow.IconLinked Is Icon Then
                        tmpWindow.Activate()
                        Exit Sub
                    End If
                Next
                Icon.UI.Highligth = True
                Dim WindowsChildProperties As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(Icon)

                ' These handlers are removed in OnUIClose when the window closes.
                AddHandler WindowsChildProperties.ChartRequest, AddressOf onChartRequest
                AddHandler WindowsChildProperties.Closed, AddressOf OnUIClose
                mChildWindows.Add(WindowsChildProperties)
                WindowsChildProperties.TopMost = True
                WindowsChildProperties.Show()
            End If
        Else
            ClientEngine.SysCodeEngine.Execute(Icon.EventLeftClick)
        End If
    End Sub

    Private Sub OnUIClose(ByVal sender As Object, ByVal e As EventArgs)
        Dim Win As UIRunTimeIconProperties = CType(sender, UIRunTimeIconProperties)
        RemoveHandler Win.ChartRequest, AddressOf onChartRequest
        RemoveHandler Win.Closed, AddressOf OnUIClose
        If Not mClosingMe Then
            mChildWindows.Remove(Win)
        End If
    End Sub

    Protected Overrides Sub MouseRigthOnIcon(ByRef Icon As SystemStructure.Icon)
        If Icon.EventRigthClick <> "" Then
            ClientEngine.SysCodeEngine.Execute(Icon.EventRigthClick)
        End If
    End Sub

    Private Sub onChartRequest(ByVal icon As SystemStructure.Icon)
        RaiseEvent ChartRequest(Me, icon)
    End Sub

    Protected Overrides Sub MouseMoveOnIcon(ByRef Icon As SystemStructure.Icon)

    End Sub

    Private Sub UIRunTimePage_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mClosingMe = True
        ' Each Close raises Closed, which reaches OnUIClose; mClosingMe keeps that handler from
        ' altering this list mid-loop.
        For Each win As Form In mChildWindows
            win.Close()
        Next
    End Sub
End Class
End Namespace
