''' <summary>
''' One point of a chart track.
''' </summary>
Public MustInherit Class TrackPoint
    Public Y As Double
End Class

''' <summary>
''' A point with a time on the X axis, as TYChart draws it.
''' </summary>
Public Class TimeYTrackPoint
    Inherits TrackPoint
    Public X As DateTime

    Public Sub New(ByVal X As DateTime, ByVal Y As Double)
        Me.X = X
        Me.Y = Y
    End Sub
End Class

''' <summary>
''' The points of one trace in time order, with the labels and Y format the chart shows for it.
''' Tag names the tag that feeds it.
''' </summary>
Public Class Track
    Implements IEnumerable

    Public Name As String = ""
    Public Tag As String = ""
    Public XLabel As String = ""
    Public YLabel As String = ""
    Public YFormat As String = "{0:#0.00}"
    Public DefaultMinY As Double = 0
    Public DefaultMaxY As Double = 100
    Public Color As Color

    Private mPoints As New ArrayList

    Public ReadOnly Property Count() As Integer
        Get
            Return mPoints.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As TrackPoint
        Get
            Return CType(mPoints(Index), TrackPoint)
        End Get
    End Property

    Public Sub AddPoint(ByVal X As DateTime, ByVal Y As Double)
        mPoints.Add(New TimeYTrackPoint(X, Y))
    End Sub

    Public Sub RemoveFirstPoint()
        If mPoints.Count > 0 Then mPoints.RemoveAt(0)
    End Sub

    Public Sub Clear()
        mPoints.Clear()
    End Sub

    ''' <summary>A line needs two points.</summary>
    Public ReadOnly Property CanDraw() As Boolean
        Get
            Return mPoints.Count > 1
        End Get
    End Property

    ''' <summary>Time of the first point.</summary>
    Public ReadOnly Property MinSpanX() As DateTime
        Get
            Return CType(mPoints(0), TimeYTrackPoint).X
        End Get
    End Property

    ''' <summary>Time of the last point.</summary>
    Public ReadOnly Property MaxSpanX() As DateTime
        Get
            Return CType(mPoints(mPoints.Count - 1), TimeYTrackPoint).X
        End Get
    End Property

    ''' <summary>Lowest and highest Y of the points; both stay unchanged for an empty track.</summary>
    Public Sub MaxMinY(ByRef Min As Double, ByRef Max As Double)
        If mPoints.Count = 0 Then Exit Sub
        Min = Double.MaxValue
        Max = Double.MinValue
        For Each p As TrackPoint In mPoints
            If p.Y < Min Then Min = p.Y
            If p.Y > Max Then Max = p.Y
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mPoints.GetEnumerator()
    End Function
End Class

''' <summary>
''' The tracks of a trend in the order they were added; Item finds a track by the tag that feeds it.
''' </summary>
Public Class Tracks
    Implements IEnumerable

    Private mTracks As New ArrayList

    Public Sub Add(ByVal Track As Track)
        mTracks.Add(Track)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mTracks.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal TagName As String) As Track
        Get
            For Each t As Track In mTracks
                If t.Tag = TagName Then Return t
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ItembyID(ByVal Index As Integer) As Track
        Get
            Return CType(mTracks(Index), Track)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mTracks.GetEnumerator()
    End Function
End Class
