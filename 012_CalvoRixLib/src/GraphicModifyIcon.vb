''' <summary>
''' The picture of an icon on the design page. While Modify is set the mouse moves it, the grip
''' in the lower right corner resizes it (both on the shared grid when Snap is set), and with
''' TextPositioning a drag moves the sample text TryText instead, raising TextLocationChanged.
''' Del raises Delete and Ctrl+C raises Copy.
''' </summary>
Public Class GraphicModifyIcon
    Inherits GraphicIcon

    Public Shared SnapGrid As Size = New Size(10, 10)
    Public Shared Snap As Boolean

    Public Event Delete()
    Public Event Copy()
    Public Event TextLocationChanged(ByVal Location As Point)

    Public TextLocation As Point
    Public Fontbrush As Brush = Brushes.Black

    Private Enum DragKind
        NONE
        MOVE
        RESIZE
        TEXT
    End Enum

    Private Const GRIP As Integer = 6
    Private mTryText As String = ""
    Private mTextPositioning As Boolean
    Private mModify As Boolean
    Private mDrag As DragKind = DragKind.NONE
    Private mStartMouse As Point
    Private mStartBounds As Rectangle
    Private mStartText As Point

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.Selectable, True)
        TabStop = True
    End Sub

    Public Property TryText() As String
        Get
            Return mTryText
        End Get
        Set(ByVal Value As String)
            mTryText = Value
            Invalidate()
        End Set
    End Property

    Public Property TextPositioning() As Boolean
        Get
            Return mTextPositioning
        End Get
        Set(ByVal Value As Boolean)
            mTextPositioning = Value
            Invalidate()
        End Set
    End Property

    Public Property Modify() As Boolean
        Get
            Return mModify
        End Get
        Set(ByVal Value As Boolean)
            mModify = Value
            mDrag = DragKind.NONE
            Invalidate()
        End Set
    End Property

    Private Shared Function SnapValue(ByVal v As Integer, ByVal grid As Integer) As Integer
        If Not Snap OrElse grid <= 0 Then Return v
        Return CInt(Math.Round(v / grid)) * grid
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Not mModify OrElse e.Button <> MouseButtons.Left Then Exit Sub
        mStartMouse = New Point(Left + e.X, Top + e.Y)
        mStartBounds = Bounds
        mStartText = TextLocation
        If mTextPositioning Then
            mDrag = DragKind.TEXT
        ElseIf e.X >= Width - GRIP AndAlso e.Y >= Height - GRIP Then
            mDrag = DragKind.RESIZE
        Else
            mDrag = DragKind.MOVE
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If mDrag = DragKind.NONE Then Exit Sub
        ' The mouse is taken in the page's coordinates, which do not move with the icon.
        Dim dx As Integer = Left + e.X - mStartMouse.X
        Dim dy As Integer = Top + e.Y - mStartMouse.Y
        Select Case mDrag
            Case DragKind.MOVE
                ' The grid is laid on the page, so the scroll offset is taken out and put back.
                Dim s As Point = ScrollOffset()
                Location = New Point(SnapValue(mStartBounds.X + dx - s.X, SnapGrid.Width) + s.X, _
                                     SnapValue(mStartBounds.Y + dy - s.Y, SnapGrid.Height) + s.Y)
            Case DragKind.RESIZE
                Size = New Size(Math.Max(GRIP, SnapValue(mStartBounds.Width + dx, SnapGrid.Width)), _
                                Math.Max(GRIP, SnapValue(mStartBounds.Height + dy, SnapGrid.Height)))
            Case DragKind.TEXT
                TextLocation = New Point(mStartText.X + dx, mStartText.Y + dy)
                RaiseEvent TextLocationChanged(TextLocation)
                Invalidate()
        End Select
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        mDrag = DragKind.NONE
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If mModify Then
            If keyData = Keys.Delete Then
                RaiseEvent Delete()
                Return True
            ElseIf keyData = (Keys.Control Or Keys.C) Then
                RaiseEvent Copy()
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If mTryText <> "" Then
            e.Graphics.DrawString(mTryText, Font, Fontbrush, TextLocation.X, TextLocation.Y)
        End If
        If mModify Then
            Using p As New Pen(Color.Black)
                p.DashStyle = Drawing2D.DashStyle.Dot
                e.Graphics.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
            End Using
            e.Graphics.FillRectangle(Brushes.Black, Width - GRIP, Height - GRIP, GRIP, GRIP)
        End If
    End Sub

End Class
