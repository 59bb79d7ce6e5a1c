' Holds chart tracks built from icons and turns tag readings into time/value points. AddTrack
' registers one track per icon, recording its main tag's name, and UpdateTag converts a numeric
' value, or a digital value as 1 or 0, into a point and raises Update with the matching track for
' listeners to plot.
Imports CalvoRix.Lib

Namespace Client
Public Class Trend

    Public Name As String

    Public DefaultMinY As Double
    Public DefaultMaxY As Double

    Public YLegend, XLegend As String

    Public YUI, XUI, Title As String

    Public tracks As New Tracks

    Public Event Update(ByVal Track As Track, ByVal Point As CalvoRix.Lib.TimeYTrackPoint)

    Public Sub UpdateTag(ByVal Tag As SystemStructure.Tag)

        Dim tkp As CalvoRix.Lib.TimeYTrackPoint
        If TypeOf Tag Is SystemStructure.NumericTag Then
            Dim ntag As SystemStructure.NumericTag = Tag
            tkp = New TimeYTrackPoint(Tag.TimeStamp, ntag.Value)
            ' A reading whose source is flagged invalid raises no event, so no point is plotted
            ' for it.
            If Not Tag.InvalidSource() Then
                ' With exactly one track, every reading goes to it whatever the tag name; with
                ' more, the track is looked up by Tag.Name.
                If tracks.Count = 1 Then
                    RaiseEvent Update(tracks.ItembyID(0), tkp)
                Else
                    RaiseEvent Update(tracks.item(Tag.Name), tkp)
                End If
            End If

        ElseIf TypeOf Tag Is SystemStructure.DigitalTag Then
            Dim dtag As SystemStructure.DigitalTag = Tag
            ' A digital state becomes 1 for True and 0 for False.
            tkp = New TimeYTrackPoint(Tag.TimeStamp, IIf(dtag.Value = True, 1, 0))
            If Not Tag.InvalidSource() Then
                If tracks.Count = 1 Then
                    RaiseEvent Update(tracks.ItembyID(0), tkp)
                Else
                    RaiseEvent Update(tracks.item(Tag.Name), tkp)
                End If
            End If

        End If
        
    End Sub

    Public Sub AddTrack(ByVal Icon As SystemStructure.AnalogIcon)

        Dim tag As SystemStructure.Tag = Icon.GetMainTag()
        ' Only icons whose main tag is numeric get a track; any other icon is ignored without
        ' error.
        If TypeOf tag Is SystemStructure.NumericTag Then
            Dim ntag As SystemStructure.NumericTag = tag
            Dim trk As New Track
            trk.XLabel = "t"
            trk.YLabel = Icon.Name & "(" & Icon.UM & ")"
            trk.YFormat = Icon.Format
            trk.DefaultMinY = Icon.MinValue
            trk.DefaultMaxY = Icon.MaxValue
            trk.Name = Icon.Name & "(" & tag.Name & ")"
            trk.Tag = tag.Name
            tracks.Add(trk)
        End If
    End Sub

    Public Sub AddTrack(ByVal Icon As SystemStructure.DigitalIcon)

        Dim tag As SystemStructure.Tag = Icon.GetMainTag()
        Dim trk As New Track
        trk.XLabel = "t"
        trk.YLabel = Icon.Name
        trk.YFormat = ("{0:#0.00}")
        trk.Name = Icon.Name & "(" & tag.Name & ")"
        trk.Tag = tag.Name
        tracks.Add(trk)
        
    End Sub

End Class
End Namespace
