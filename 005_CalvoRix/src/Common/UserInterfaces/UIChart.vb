Imports CalvoRix.Lib
Namespace Common.UserInterfaces
Public Class UIChart

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form che contiene come client ad attacco rapido un grafico( di classe Chart )

    'Attiva/disattiia Trend digitale
    Public WriteOnly Property Digital() As Boolean
        Set(ByVal Value As Boolean)
            Me.chart.Digital = Value
        End Set
    End Property

    'Nasconde il tasto "Apri"
    Public Sub SetNotOpen()
        Me.chart.tlbOpen.Visible = False
    End Sub

    'Attiva il tasto "Apri" e nasconde la voce "Annullamento"
    Public Sub SetOpen()
        Me.chart.tlbOpen.Visible = True
        Me.chart.tlbCancel.Visible = False
        Me.chart.tlbStopUpdating.Visible = False
    End Sub

    'Associazione degli eventi trend
    Private mTrend As Client.Trend
    Public Property Trend() As Client.Trend
        Get
            Return mTrend
        End Get
        Set(ByVal newvalue As Client.Trend)
            ' newvalue must not be Nothing, because its tracks are enumerated at once. Each
            ' assignment adds its tracks and one more Update handler.
            Dim t As Track
            mTrend = newvalue
            For Each t In Me.mTrend.tracks
                Me.chart.AddTrack(t)
            Next
            AddHandler mTrend.Update, AddressOf Me.UpdateTag
        End Set
    End Property


    Public Sub UpdateTag(ByVal Track As CalvoRix.Lib.Track, ByVal point As CalvoRix.Lib.TimeYTrackPoint)
        Me.chart.AddPointAndScroll(Track, point.X, point.Y)
    End Sub

    'Lista di track aggiornate dal trend
    Dim mTracks As ArrayList = New ArrayList

    'Cancellazione delle risorse (rimozione della lista di Track dalla tabella dei tag della pagina, rimozione degli eventuali mission di polling)
    Private Sub UIChart_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' If no system is open, only the handler and the chart graphics are released. If no trend
        ' is open, the method returns before the handler and the chart graphics are released.
        Dim t As Track
        Dim removetracks As New System.Collections.Specialized.StringCollection
        'Controllo la chiusura del sistema.
        If Client.ClientEngine.OpenSystem Is Nothing Then
            If Me.mTrend IsNot Nothing Then
                RemoveHandler mTrend.Update, AddressOf Me.UpdateTag
                Me.chart.DisposeGraphics()
            End If
            Exit Sub
        End If
        'Controllo la chiusura del trend.
        If Me.mTrend Is Nothing Then Exit Sub
        'Ne rimuovo gli eventuali avvolgimenti e destructors presenti.
        For Each t In Me.mTrend.tracks
            removetracks.Add(t.Tag) 'Aggiunto il tag alla lista per eventuale rimozione del tag dal polling aggiornamento.
            Client.ClientEngine.OpenSystem.RemoveExtemporaneousTag(t.Tag)
            'Controllo se il tag del trend è in pagina aperta.
            For Each pages As CalvoRix.Client.SystemStructure.Page In Client.ClientEngine.OpenSystem.OpenPages
                ' A tag stays in removetracks only if no open page contains it; the first open
                ' page with it drops it. With no open pages, it stays.
                If pages.GetTags.Contains(t.Tag) = True Then
                    removetracks.Remove(t.Tag)
                    Exit For
                End If
            Next
        Next
        'Rimuovo eventuali mission di polling per aggiornare i tag corrispondenti.
        If removetracks.Count > 0 Then
            ' Only the tags still listed have their polling missions collected.
            Client.ClientEngine.OpenSystem.GarbagePollingMissions(removetracks)
        End If
        'Cancellazione delle risorse.
        RemoveHandler mTrend.Update, AddressOf Me.UpdateTag
        mTracks.Clear()
        mTracks = Nothing
        Me.chart.DisposeGraphics()
        GC.Collect()
    End Sub


End Class
End Namespace
