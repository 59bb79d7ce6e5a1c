''' <summary>
''' The picture of one page icon. It draws the image, lets the icon paint over it through
''' PaintImage (with the current scale factors), then the border and the highlight. Scale sizes
''' and places it at a factor of OriginalSize and OriginalLocation.
''' </summary>
Public Class GraphicIcon
    Inherits PictureBox

    Public Event PaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single)

    Public Bord As Boolean
    Public BordColor As Color = Color.Black
    Public Selectable As Boolean
    Public OriginalSize As Size
    Public OriginalLocation As Point

    Protected mdx As Single = 1
    Protected mdy As Single = 1
    Private mHighligth As Boolean

    Public Property Highligth() As Boolean
        Get
            Return mHighligth
        End Get
        Set(ByVal Value As Boolean)
            mHighligth = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The scroll offset of the page, zero or negative as AutoScrollPosition gives it.
    ''' </summary>
    Protected Function ScrollOffset() As Point
        If TypeOf Parent Is ScrollableControl Then Return CType(Parent, ScrollableControl).AutoScrollPosition
        Return Point.Empty
    End Function

    ''' <summary>
    ''' Where the icon stands on the unscrolled, unscaled page.
    ''' </summary>
    Public ReadOnly Property RealLocation() As Point
        Get
            Dim s As Point = ScrollOffset()
            Return New Point(CInt((Location.X - s.X) / mdx), CInt((Location.Y - s.Y) / mdy))
        End Get
    End Property

    ''' <summary>
    ''' Factors are taken against the original size and place, so Scale(2, 2) twice is still
    ''' twice the original.
    ''' </summary>
    Public Shadows Sub Scale(ByVal dx As Single, ByVal dy As Single)
        Dim s As Point = ScrollOffset()
        mdx = dx
        mdy = dy
        Size = New Size(CInt(OriginalSize.Width * dx), CInt(OriginalSize.Height * dy))
        Location = New Point(CInt(OriginalLocation.X * dx) + s.X, CInt(OriginalLocation.Y * dy) + s.Y)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        RaiseEvent PaintImage(e.Graphics, mdx, mdy)
        If Bord Then
            Using p As New Pen(BordColor)
                e.Graphics.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
            End Using
        End If
        If mHighligth Then
            Using p As New Pen(SystemColors.Highlight, 2)
                p.DashStyle = Drawing2D.DashStyle.Dash
                e.Graphics.DrawRectangle(p, 1, 1, Width - 2, Height - 2)
            End Using
        End If
    End Sub

End Class
