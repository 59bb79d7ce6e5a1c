Imports CalvoRix.Lib

Namespace CalvoRixLib
    Public Class GraphicIconTests
        Private Class Probe
            Inherits GraphicModifyIcon
            Public Sub Drag(ByVal fromX As Integer, ByVal fromY As Integer, ByVal dx As Integer, ByVal dy As Integer)
                OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, fromX, fromY, 0))
                ' The icon has not moved yet, so the event is relative to where it was pressed.
                OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, fromX + dx, fromY + dy, 0))
                OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, fromX + dx, fromY + dy, 0))
            End Sub
            Public Function Key(ByVal k As Keys) As Boolean
                Return ProcessCmdKey(New Message(), k)
            End Function
        End Class

        <Fact>
        Public Sub ModifyIconMovesAndResizesOnTheGridAndRaisesDelete()
            Dim page As New Panel With {.Size = New Size(400, 300)}
            Dim icon As New Probe With {.Location = New Point(0, 0), .Size = New Size(40, 30)}
            page.Controls.Add(icon)
            GraphicModifyIcon.SnapGrid = New Size(10, 10)
            GraphicModifyIcon.Snap = True
            Try
                icon.Drag(5, 5, 23, 17)
                Assert.Equal(New Point(0, 0), icon.Location)
                icon.Modify = True
                icon.Drag(5, 5, 23, 17)
                Assert.Equal(New Point(20, 20), icon.Location)
                icon.Drag(38, 28, 14, 3)
                Assert.Equal(New Size(50, 30), icon.Size)
                Dim deleted As Boolean = False
                AddHandler icon.Delete, Sub() deleted = True
                Assert.True(icon.Key(Keys.Delete))
                Assert.True(deleted)
            Finally
                GraphicModifyIcon.Snap = False
            End Try
        End Sub

        <Fact>
        Public Sub ScaleWorksFromTheOriginalAndRealLocationUndoesIt()
            Dim icon As New GraphicIcon With {.OriginalSize = New Size(40, 20), .OriginalLocation = New Point(100, 50)}
            icon.Scale(2, 2)
            icon.Scale(0.5, 0.5)
            Assert.Equal(New Size(20, 10), icon.Size)
            Assert.Equal(New Point(50, 25), icon.Location)
            Assert.Equal(New Point(100, 50), icon.RealLocation)
        End Sub

        <Fact>
        Public Sub ScrollablePageGridOffShowsThePlainBackground()
            ' As in 005's page designer, Grid is on before the background is set.
            Dim page As New ScrollablePage With {.Grid = True}
            Dim plain As New Bitmap(40, 30)
            page.BackgroundImage = plain
            page.Grid = False
            Assert.Same(plain, page.BackgroundImage)
            page.Grid = True
            page.Grid = True
            page.Grid = False
            Assert.Same(plain, page.BackgroundImage)
        End Sub
    End Class
End Namespace
