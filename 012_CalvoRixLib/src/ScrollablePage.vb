' A scrollable surface that paints its background image itself, either at its own size shifted by
' the scroll position or stretched to the control. It can also lay a grid of grey dots over that
' image. The Grid setter builds a dotted copy, swaps it in as BackgroundImage and keeps the plain
' image in OldImage, so turning the grid off or rebuilding it starts from the original. With
' Stretch on, a resize passes the control-to-image size ratios to each child GraphicIcon.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Public Class ScrollablePage

#Region " Variables "
    Private mImage As Image
    Private mStretch As Boolean
    Private mGrid As Boolean
    Private mGridSize As Size = New Size(10, 10)
    Private OldImage As Image
    Private mGridImage As Bitmap
#End Region

#Region " Properties "
    <Browsable(True)> _
    Property Grid() As Boolean
        Get
            Return mGrid
        End Get
        Set(ByVal Value As Boolean)
            mGrid = Value
            If Value Then
                If mImage Is Nothing Then Exit Property
                ' Starts from the plain image when the grid copy is showing, so an earlier set of
                ' dots is not drawn again.
                If mGridImage IsNot Nothing AndAlso mImage Is mGridImage Then mImage = OldImage
                Dim mImageAddgrid As Bitmap = New Bitmap(mImage, mImage.Size)
                Dim x As Integer = 0
                Dim y As Integer = 0
                Dim lunx As Integer = GridSize.Width
                Dim luny As Integer = GridSize.Height
                ' Dots stop more than one grid step from the right and bottom edges. For a 100 by
                ' 50 image with 10 by 10 cells, lmaxx is 89 and lmaxy is 39, so x runs 0 to 80 and
                ' y runs 0 to 30.
                Dim lmaxx As Integer = mImage.Size.Width - Me.GridSize.Width - 1
                Dim lmaxy As Integer = mImage.Size.Height - Me.GridSize.Height - 1
                While x < lmaxx
                    y = 0
                    While y < lmaxy
                        mImageAddgrid.SetPixel(x, y, Color.Gray)
                        y += luny
                    End While
                    x += lunx
                End While
                OldImage = mImage
                ' The previous grid copy is disposed only after mImage points at the new one.
                If mGridImage IsNot Nothing Then mGridImage.Dispose()
                mGridImage = mImageAddgrid
                BackgroundImage = mImageAddgrid

            Else
                ' Restores OldImage only while the grid copy is showing; an image assigned after
                ' the grid was built is left in place.
                If mGridImage IsNot Nothing AndAlso mImage Is mGridImage Then
                    BackgroundImage = OldImage
                    mGridImage.Dispose()
                    mGridImage = Nothing
                End If
            End If
            Me.Invalidate()
        End Set
    End Property
    <Browsable(True)> _
    Property GridSize() As Size
        Get
            Return mGridSize
        End Get
        Set(ByVal Value As Size)
            ' A new size takes effect the next time Grid is set to True; the existing dots are not
            ' redrawn here.
            mGridSize = Value
            Me.Invalidate()
        End Set
    End Property
    <Browsable(True)> _
    Property Stretch() As Boolean
        Get
            Return mStretch
        End Get
        Set(ByVal Value As Boolean)
            mStretch = Value
            Me.Invalidate()
        End Set
    End Property
    <Browsable(True)> _
    Property BackgroundImage() As Image
        Get
            Return mImage
        End Get
        Set(ByVal Value As Image)
            mImage = Value
        End Set
    End Property
#End Region

#Region " Methods "
    Private Sub ScrollablePage_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        If mImage Is Nothing Then
            Exit Sub
        Else
            If mStretch Then
                ' AutoScrollPosition is negative once scrolled, so the image moves together with
                ' the child controls.
                e.Graphics.DrawImage(mImage, _
                                     Me.AutoScrollPosition.X, Me.AutoScrollPosition.Y, _
                                     Me.Width, Me.Height)
            Else
                e.Graphics.DrawImage(mImage, _
                                     Me.AutoScrollPosition.X, Me.AutoScrollPosition.Y, _
                                     mImage.Width, mImage.Height)
            End If
        End If
    End Sub
    Public Sub AddGraphicObject(ByVal GraphicObject As Control, _
                      ByVal x As Integer, ByVal y As Integer)
        GraphicObject.Location = New Point(x, y)
        Me.Controls.Add(GraphicObject)
    End Sub
    Public Sub AddGraphicObject(ByVal GraphicObject As Control)
        Me.Controls.Add(GraphicObject)
    End Sub
    Private Sub ScrollablePage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If mStretch AndAlso mImage IsNot Nothing Then
            Me.SuspendLayout()
            ' Ratios are taken against the image rather than the previous size: an 800-pixel-wide
            ' image in a 400-pixel control gives StX = 0.5.
            Dim StX As Single = CSng((Me.Width / mImage.Width))
            Dim StY As Single = CSng((Me.Height / mImage.Height))
            For Each lC As Control In Me.Controls
                Dim lL As GraphicIcon = TryCast(lC, GraphicIcon)
                ' Only GraphicIcon children are rescaled; other controls keep their size and
                ' position.
                If lL IsNot Nothing Then lL.Scale(StX, StY)
            Next
            Me.Invalidate()
            Me.ResumeLayout()
        End If
    End Sub
#End Region
End Class
