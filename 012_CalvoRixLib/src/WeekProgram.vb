''' <summary>
''' A user control for editing the time bands of a weekly or daily program. It has a horizontally
''' scrolling row of band editors (TimeBand controls), each tied to a Band, and a column of On/Off
''' check boxes, one per day. AddBand and RemoveBand change mBands, and with it the
''' MinVisibleBand..MaxVisibleBand window and the scroll bar range, then call ShowBands to lay out
''' and hide editors. Days must be set before Load and before bands are added, because both read
''' mDays. ValidateData reads the edited times back into the Band objects and fills DayBands, which
''' exists only after Load.
''' </summary>
Public Class WeekProgram
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Has no default in this code, so while it stays 0 AddBand refuses every band.
    ''' </summary>
    Public MaxBands As Integer              'Massimo numero di fasce orarie rappresentabili nel controllo.
    Dim mDays As Integer                    '7 = settimanale, 1 = giornaliero
    Dim mReadonly As Boolean                'Contorllo in sola lettura.
    Dim mBands As ArrayList                 'Fasce di tempo.
    Dim chkStatus() As CheckBox             'Array di CheckBox contenuti nel Panel SetPoints.
    Dim MinVisibleBand As Integer           'Indice prima fascia oraria visibile.
    Dim MaxVisibleBand As Integer           'Indice ultima fascia oraria visibile.
    Dim mVisibleBands As Integer            'Numero di fasce orarie visibili contemporaneamente.
    Dim mBandLocation As Point              'Posizione delle fasce orarie all'intero del pannello.
    Dim mEnabled As Boolean                 'True se il controllo è abilitato.
    Public DayBands As ArrayList            'Array contenente solo le bande di tempo per il giorno corrente.
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mBands = New ArrayList
        ' Seven slots, indices 0 to 6, one per weekday; Load fills only the first Days of them.
        ReDim chkStatus(6)
    End Sub
    Public Property Days() As Integer
        Get
            Return mDays
        End Get
        Set(ByVal Value As Integer)
            mDays = Value
            ' Only the daily layout is applied here; any other value just stores the count and
            ' keeps the designer layout.
            If mDays = 1 Then
                lblWeekProgram.Text = "PROGRAMMA GIORNALIERO"
                Me.Size = New Size(459, 92)
                lblMonday.Size = New Size(120, 17)
                lblMonday.Text = "Tutti i Giorni"
                lblDay.Size = New Size(120, 31)
                panBands.Size = New Size(328, 47)
                ScrollBar.Top = panBands.Top + panBands.Height
                btnAdd.Top = ScrollBar.Top
                btnRemove.Top = ScrollBar.Top
                lblStatus.Visible = False
                lblOnOff.Visible = False
                panStatus.Visible = False
                lblTuesday.Visible = False
                lblThrusday.Visible = False
                lblWednesday.Visible = False
                lblFriday.Visible = False
                lblSaturday.Visible = False
                lblSunday.Visible = False
                ' Sets the same value again so that the control width is recomputed with the new
                ' lblMonday width and without panStatus.
                Me.VisibleBands = mVisibleBands
            End If
        End Set
    End Property
    Default Public Property dayStatus(ByVal i As Integer) As Boolean
        Get
            ' Valid only after Load and for i below Days; other slots hold no CheckBox.
            Return chkStatus(i).Checked
        End Get
        Set(ByVal Value As Boolean)
            chkStatus(i).Checked = Value
        End Set
    End Property
    Public Property Bands() As ArrayList
        Get
            Return mBands
        End Get
        Set(ByVal Value As ArrayList)
            ' Replaces the bands and shows their times. Bands past MaxBands are left out and raise
            ' TooMuchBandsException.
            If Value Is Nothing Then Exit Property
            ' Copies the list first, so clearing mBands below does not empty the source when the
            ' caller passes the Bands list itself back in.
            Dim NewBands As New ArrayList(Value)
            For Each CurBand As Band In mBands
                panBands.Controls.Remove(CurBand.UI)
            Next
            mBands.Clear()
            For Each CurBand As Band In NewBands
                ' AddBand gives each band a new TimeBand editor, so the stored times are then
                ' pushed into it. If the exception is thrown, bands already added stay in the
                ' control.
                If Not AddBand(CurBand) Then Throw New TooMuchBandsException
                CurBand.UI.SetStartTime(CurBand.StartTime)
                CurBand.UI.SetStopTime(CurBand.StopTime)
            Next
        End Set
    End Property
    Private Sub ShowBands()
        'Visualizza tutte le fasce orarie gestite nell'array Bands,
        'seleziona quelle visibili e nasconde le fasce orarie che non sono valide.
        Dim CurBand As Band
        ' Band positions are 1-based so they compare directly with MinVisibleBand and
        ' MaxVisibleBand.
        Dim BandIndex As Integer = 1
        Dim StartPoint As Point
        For Each CurBand In mBands
            If BandIndex >= MinVisibleBand And BandIndex <= MaxVisibleBand Then
                ' Packs visible editors from the left with a 2-pixel gap, e.g. MinVisibleBand 3
                ' puts band 4 at x = Width + 2.
                CurBand.UI.Location = New Point((BandIndex - MinVisibleBand) * (CurBand.UI.Width + 2), 0)
                CurBand.UI.Visible = True
            Else
                CurBand.UI.Visible = False
            End If
            BandIndex += 1
        Next
    End Sub
    Public Function AddBand(ByVal newBand As Band) As Boolean
        Dim newTimeBand As TimeBand
        'Aggiunge una nuova fascia oraria.
        If mBands.Count < MaxBands Then
            newTimeBand = New TimeBand()
            newBand.UI = newTimeBand
            newTimeBand.Days = mDays
            'Assegna una posizione relativa alla banda di tempo
            'e la aggiunge all'array Bands.
            mBands.Insert(mBands.Count, newBand)
            newTimeBand.Location = mBandLocation
            ' Number is the band's 1-based position after insertion, matching ShowBands'
            ' BandIndex.
            newTimeBand.Number = mBands.Count
            'Aggiorna le fasce orarie visibili.
            MaxVisibleBand = mBands.Count
            ' Scrolls so the new band is the last one shown, e.g. 4 visible and a 6th band gives
            ' Max 6, Min 3.
            If MaxVisibleBand > mVisibleBands Then
                MinVisibleBand = MaxVisibleBand - mVisibleBands + 1
            Else
                MinVisibleBand = 1
            End If
            'Aggiunge il banda di tempo al pannello
            'e abilita la relativa barra di scorrimento.
            panBands.Controls.Add(newTimeBand)
            If MaxVisibleBand > mVisibleBands Then
                ScrollBar.Minimum = 1
                ' The scroll bar value is the first visible band, so its maximum is the highest
                ' possible first index; in the example above the range is 1 to 3 and the value is
                ' 3.
                ScrollBar.Maximum = MinVisibleBand
                ScrollBar.Enabled = True
            Else
                ScrollBar.Minimum = 1
                ScrollBar.Maximum = 1
                ScrollBar.Enabled = False
            End If
            ScrollBar.Value = MinVisibleBand
            ShowBands()
            Return True
        Else
            Return False
        End If
    End Function
    Public Function RemoveBand() As Boolean
        Dim CurBand As Band
        ' At least one band always remains; only the last band can be removed.
        If mBands.Count > 1 Then
            'Ricava il riferimento all'ultima banda corrente.
            CurBand = CType(mBands(mBands.Count - 1), Band)
            'Rimuove l'ultima banda di tempo e lo rimuove dal pannello.
            mBands.RemoveAt(mBands.Count - 1)
            panBands.Controls.Remove(CurBand.UI)
            'Controlla se le bande rimaste saranno visibili
            'ed esegue l'aggiornamente dei relativi indici.
            If mBands.Count > mVisibleBands Then
                MaxVisibleBand = mBands.Count
                MinVisibleBand = MaxVisibleBand - mVisibleBands + 1
                ScrollBar.Minimum = 1
                ScrollBar.Maximum = MinVisibleBand
                ScrollBar.Enabled = True
            Else
                MaxVisibleBand = mBands.Count
                MinVisibleBand = 1
                ScrollBar.Minimum = 1
                ScrollBar.Maximum = 1
                ScrollBar.Enabled = False
            End If
            ScrollBar.Value = MinVisibleBand
            ShowBands()
            Return True
        Else
            Return False
        End If
    End Function
    Public Function IsValid() As Boolean
    End Function
    <System.ComponentModel.Browsable(True)> _
    Public Property VisibleBands() As Integer
        Get
            Return mVisibleBands
        End Get
        Set(ByVal Value As Integer)
            mVisibleBands = Value
            ' 91 pixels per visible band minus one, e.g. 4 bands gives a 363-pixel panel; the
            ' scroll bar takes what the two buttons leave.
            panBands.Width = Value * 91 - 1
            ScrollBar.Width = panBands.Width - btnAdd.Width - btnRemove.Width + 1
            ' In the daily layout panStatus is hidden, so its width is not counted.
            If mDays <> 1 Then
                Me.Width = panBands.Width + lblMonday.Width + panStatus.Width + 2
                lblWeekProgram.Width = Me.Width - 3
            Else
                Me.Width = panBands.Width + lblMonday.Width + 2
                lblWeekProgram.Width = Me.Width - 1
            End If
        End Set
    End Property
    Private Sub ScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles ScrollBar.Scroll
        'Scorre il pannello delle bande di tempo.
        MaxVisibleBand = ScrollBar.Value + mVisibleBands - 1
        MinVisibleBand = ScrollBar.Value
        ShowBands()
    End Sub
    Private Sub WeekProgram_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DayBands = New ArrayList
        'Create 7 (1 for each Day) No n appearance check box and
        'and show it over the Enabled CheckBox.
        Dim I As Integer = 0
        ' Creates Days check boxes, one for each day, so Days must already be set when the control
        ' loads.
        Do While (I <= (mDays - 1))
            chkStatus(I) = New CheckBox()
            With chkStatus(I)
                .Appearance = Appearance.Normal
                .Checked = False
                .Text = "Off"
                .FlatStyle = FlatStyle.Flat
                .BackColor = System.Drawing.SystemColors.Control
                .Size = New Size(panStatus.Width - 2, lblMonday.Height)
                ' Each box moves down by one label height less one pixel, so the borders overlap,
                ' e.g. height 17 puts box 1 at y = 15.
                .Location = New Point(2, I * (lblMonday.Height - 1) - 1)
            End With
            panStatus.Controls.Add(chkStatus(I))
            AddHandler chkStatus(I).CheckedChanged, AddressOf PressCheck
            I = I + 1
        Loop
    End Sub
    ''' <summary>
    ''' Keeps each day box's caption in step with its state; it is attached to every box in Load.
    ''' </summary>
    Private Sub PressCheck(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cb As CheckBox
        cb = CType(sender, CheckBox)
        If cb.Checked Then
            cb.Text = "On"
        Else
            cb.Text = "Off"
        End If
    End Sub
    Private Sub btnAddBand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim NewBand As New Band
        If Not AddBand(NewBand) Then Exit Sub
    End Sub
    Private Sub btnRemoveBand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If Not RemoveBand() Then Exit Sub
    End Sub
    Private Sub WeekProgram_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Public Function ValidateData() As Boolean
        Dim CurBand As Band
        Dim NextBand As Band
        Dim I As Integer
        Dim StartTime(6) As OnOffTime
        Dim StopTime(6) As OnOffTime
        Dim NextStartTime(6) As OnOffTime

        ' DayBands is rebuilt on each call and needs Load to have run first.
        DayBands.Clear()
        For Each CurBand In mBands
            StartTime = CurBand.UI.GetStartTime
            StopTime = CurBand.UI.GetStopTime
            ' Each band's editor times are checked on their own and copied into the Band only if
            ' they pass. The first invalid band returns False, leaving earlier bands already
            ' updated and DayBands partly filled.
            If Band.IsValidData(StartTime, StopTime) Then
                CurBand.StartTime = StartTime
                CurBand.StopTime = StopTime
                DayBands.Add(CurBand)
            Else
                Return False
            End If
        Next
        ' This pass is reached only when every band passed, so DayBands and mBands have the same
        ' count here.
        For I = 0 To DayBands.Count - 1
            CurBand = DayBands(I)
            If I < (mBands.Count - 1) Then
                NextBand = DayBands(I + 1)
            Else
                NextBand = Nothing
            End If
            If Not NextBand Is Nothing Then
                StartTime = NextBand.UI.GetStartTime
                StopTime = NextBand.UI.GetStopTime
                ' Bands after a null band, as judged by IsNullBand, are not checked against the
                ' band before them.
                If Not Band.IsNullBand(StartTime, StopTime) Then
                    ' Checks the gap between this band's stop and the next band's start, also
                    ' passing the next band's stop time to the three-argument IsValidData.
                    StartTime = CurBand.UI.GetStopTime
                    StopTime = NextBand.UI.GetStartTime
                    NextStartTime = NextBand.UI.GetStopTime
                    If Not Band.IsValidData(StartTime, StopTime, NextStartTime) Then Return False
                End If
            End If
        Next
        Return True
    End Function
    Public Property Enabled() As Boolean
        Get
            Return mEnabled
        End Get
        Set(ByVal Value As Boolean)
            mEnabled = Value
            panBands.Enabled = Value
            panStatus.Enabled = Value
            ScrollBar.Enabled = True
        End Set
    End Property
    Public Property [Readonly]() As Boolean
        Get
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            Dim CurBand As Band
            mReadonly = Value
            ' Read-only mode locks the day boxes, the add/remove buttons and each current band
            ' editor, but leaves scrolling possible.
            panStatus.Enabled = Not Value
            btnAdd.Enabled = Not Value
            btnRemove.Enabled = Not Value
            For Each CurBand In mBands
                CurBand.UI.[readonly] = Value
            Next
        End Set
    End Property
End Class
