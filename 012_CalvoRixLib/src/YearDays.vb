' Edits a year's days off as up to 15 single day-month dates and up to 3 day-month holiday
' periods, with every date placed in the current year. Load builds the panels and numeric boxes at
' run time and links them to each other. The Days and Days1 setters fill the boxes from a date
' list, and the Days setter also splits that list into the public arrays. ValidateData reads the
' boxes back into Dates, StartDates and StopDates, and the Days getter expands those arrays into
' one sorted list. The getters read only the arrays, so ValidateData must run after editing and
' before Days is read, and the setters need Load to have created the boxes.
Partial Public Class YearDays

    Private mReadOnly As Boolean = False
    ''' <summary>
    ''' This is an upper bound, not a count: arrays declared with it hold indices 0 to 14, so there
    ''' are 15 single-day slots.
    ''' </summary>
    Private Const SPECIALDAYSNUMBER As Integer = 14
    ''' <summary>
    ''' Rows per column of single-day panels; with 15 slots, Load lays out three columns of five.
    ''' </summary>
    Private Const SPECIALDAYSPERCOLUMN As Integer = 5
    ''' <summary>
    ''' The day and month boxes of a slot share its index with panDate and Dates; they are created
    ''' in Load and are Nothing before it.
    ''' </summary>
    Private txtDay(SPECIALDAYSNUMBER) As CalvoRixNumericLinkBox
    Private txtMonth(SPECIALDAYSNUMBER) As CalvoRixNumericLinkBox
    Private panDate(SPECIALDAYSNUMBER) As Panel

    ''' <summary>
    ''' Three holiday periods, indices 0 to 2, each with a start and a stop day-month pair.
    ''' </summary>
    Private txtStartDay(2) As CalvoRixNumericLinkBox
    Private txtStartMonth(2) As CalvoRixNumericLinkBox
    Private panStartDate(2) As Panel

    Private txtStopDay(2) As CalvoRixNumericLinkBox
    Private txtStopMonth(2) As CalvoRixNumericLinkBox
    Private panStopDate(2) As Panel

    Private mNumber As Integer

    'DateTime pubbliche
    Public Dates(SPECIALDAYSNUMBER) As DateTime
    ''' <summary>
    ''' Dates, StartDates and StopDates are filled by the Days setter and by ValidateData; a default
    ''' DateTime marks an empty slot, and each start pairs with the stop at the same index.
    ''' </summary>
    Public StartDates(2) As DateTime
    Public StopDates(2) As DateTime
    Public Property [Readonly]() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Before Load creates the boxes, only mReadOnly is stored and Load applies it.
            mReadOnly = Value
            If txtDay(0) Is Nothing Then Exit Property
            ' Only the 15 single-day pairs follow Value; the period boxes keep their own ReadOnly,
            ' which Load never sets.
            txtDay(0).ReadOnly = Value
            txtMonth(0).ReadOnly = Value
            txtDay(1).ReadOnly = Value
            txtMonth(1).ReadOnly = Value
            txtDay(2).ReadOnly = Value
            txtMonth(2).ReadOnly = Value
            txtDay(3).ReadOnly = Value
            txtMonth(3).ReadOnly = Value
            txtDay(4).ReadOnly = Value
            txtMonth(4).ReadOnly = Value
            txtDay(5).ReadOnly = Value
            txtMonth(5).ReadOnly = Value
            txtDay(6).ReadOnly = Value
            txtMonth(6).ReadOnly = Value
            txtDay(7).ReadOnly = Value
            txtMonth(7).ReadOnly = Value
            txtDay(8).ReadOnly = Value
            txtMonth(8).ReadOnly = Value
            For i As Integer = 9 To SPECIALDAYSNUMBER
                txtDay(i).ReadOnly = Value
                txtMonth(i).ReadOnly = Value
            Next
        End Set
    End Property
    ''' <summary>
    ''' Every non-empty single date is added, then each day from each period's start through its
    ''' stop inclusive, and the result is sorted ascending. A period whose stop is before its start
    ''' adds no days, and a single date inside a period appears twice. Only the arrays are read,
    ''' never the boxes.
    ''' </summary>
    Public Property Days() As DateTime()
        Get
            Dim d() As DateTime = Nothing
            Dim i As Integer
            Dim dd As Integer
            Dim del As DateTime
            dd = 0
            'Giorni festivi
            For i = 0 To SPECIALDAYSNUMBER
                If Dates(i) <> Nothing Then
                    ReDim Preserve d(dd)
                    d(dd) = Dates(i)
                    dd += 1
                End If
            Next

            'intervalli ferie
            For i = 0 To 2
                If StartDates(i) <> Nothing Then
                    del = Me.StartDates(i)
                    ' Example: start 10 Aug and stop 14 Aug add 10, 11, 12, 13 and 14 Aug.
                    While del <= Me.StopDates(i)
                        ReDim Preserve d(dd)
                        d(dd) = del
                        dd = dd + 1
                        del = del.AddDays(1)
                    End While
                End If
            Next
            ' d stays Nothing when no slot is set, so sorting is skipped and Nothing is returned.
            If d IsNot Nothing Then
                Array.Sort(d)
            End If
            Return d
        End Get
        Set(ByVal Value() As DateTime)
            ' Nothing leaves the arrays and boxes unchanged; any other value, even an empty array,
            ' clears all three arrays and rewrites every box to the new content or 0-0.
            If Value Is Nothing Then Exit Property
            Dim i As Integer
            Dim ix As Integer
            Dim sameDay() As Boolean
            Dim differencedays() As Integer
            Dim d As Integer
            Dim d2 As Integer
            Dim contigInterval As Integer


            ReDim Dates(SPECIALDAYSNUMBER)
            ReDim StartDates(2)
            ReDim StopDates(2)
            ' sameDay marks dates already placed; differencedays(i) holds the gap in days from
            ' Value(i) to Value(i+1).
            ReDim sameDay(Value.Length - 1)
            ReDim differencedays(Value.Length - 1)
            Try

                'ricavo gli intervalli delle ferie
                ' si possono avere 3 intervalli di ferie se ci sono 3 intervalli di giorni consecutivi
                i = 0 'conta gli elementi di Value
                ix = 0 'conta gli intervalli consecutivi

                'ricavo la differenza in giorni tra l elemento attuale e il successivo
                'se la differenza == 1 allora ci troviamo in un intervallo consecutivo
                While i <= Value.Length - 2
                    ' Gaps are taken between neighbours in the order given, so consecutive days
                    ' are found only when they sit next to each other in Value; a gap of exactly 1
                    ' means the next element is the following day.
                    differencedays(i) = CInt(Value(i + 1).Subtract(Value(i)).TotalDays)
                    i = i + 1
                End While
                'per ottenere l'ultima differenza non ho a disposizione nessuna data successiva
                ' allora la metto=1 se l'elemento precedente e = 1(elemento consecutivo ad altri due)
                ' altrimenti 0
                If Value.Length > 1 Then
                    ' The last date has no successor, so it borrows a 1 when it ends a run, which
                    ' keeps it inside that run; a lone last date gets 0. With a single date,
                    ' differencedays(0) stays 0.
                    If differencedays(Value.Length - 2) = 1 Then
                        differencedays(Value.Length - 1) = 1
                    Else
                        differencedays(Value.Length - 1) = 0
                    End If
                End If
                'per ogni data in Value
                i = 0
                ix = 0
                contigInterval = 0
                ' Example: Value = 1 Jan, 10 to 16 Aug, 25 Dec. The gaps are large, six 1s, large,
                ' then 0 for the last date. 1 Jan goes to Dates(0). At 10 Aug six 1-gaps are
                ' counted, so period 0 runs from 10 to 16 Aug. 16 Aug is then skipped as used, and
                ' 25 Dec goes to Dates(1).
                While i <= Value.Length - 1
                    'se data non consecutiva ad altre
                    If differencedays(i) <> 1 Then
                        'se la data non stata utilizzata in sameDay
                        If sameDay(i) = False Then
                            'set che la data stata utilizzata (cos nelle iterazioni successivamente non viene considerata)
                            sameDay(i) = True
                            'imposto la data in Dates che rappresenta le festivita
                            Dates(ix) = Value(i)
                            'questo vale per i giorni singoli consecutivi o meno 19/12, 25/12, 26/12 e date inserite singolarmente
                            ix += 1
                        End If
                        'passo all elemento successivo
                        i += 1
                    Else
                        'se l intervallo dei periodi minore di  3 periodi--> le ferie possono essere su 3 periodi consecutivi
                        If contigInterval <= 2 Then
                            'La data in Value(i) il primo giorno di ferie
                            StartDates(contigInterval) = Value(i)
                            ' d2 counts the gaps of 1 from i onward; 4 or more means at least five
                            ' consecutive dates, or four when the run ends the list, because the
                            ' last date borrows a 1.
                            d = i
                            'verifico quanti giorni sono consecutivi di ferie
                            d2 = 0
                            While d < Value.Length AndAlso differencedays(d) = 1
                                d = d + 1
                                d2 += 1
                            End While
                            'perch le ferie sono in un periodo consecutivo, qui devono essere consecutive di almeno
                            '5 giorni 4 spazi
                            If d2 >= 4 Then
                                'tutti i giorni consecutivi sono ferie
                                While i < Value.Length AndAlso differencedays(i) = 1
                                    ' Each step moves the stop forward; the loop ends on the run's
                                    ' last date, whose gap is not 1, or past the end of Value.
                                    StopDates(contigInterval) = Value(i)
                                    sameDay(i) = True
                                    i += 1
                                End While

                                'Confronto le la data finale del consecutivo di ferie
                                If i < Value.Length Then
                                    ' Stopped inside Value: this date is the run's last day and is
                                    ' marked used so the outer loop skips it. When the run reached
                                    ' the end of Value, the inner loop has already stored the last
                                    ' date.
                                    StopDates(contigInterval) = Value(i)
                                    sameDay(i) = True
                                End If
                                contigInterval += 1
                            Else
                                ' Il periodo di ferie giorni consecutivi che non possono essere
                                ' in un giorno festivo quindi messo come una festivita
                                StartDates(contigInterval) = Nothing
                                Dates(ix) = Value(i)
                                sameDay(i) = True
                                ix += 1
                                i += 1
                            End If
                        Else
                            'il numero di periodi del consecutivo maggiore di 3
                            ' allora tutti i periodi consecutivi vengono messi come festivita
                            Dates(ix) = Value(i)
                            sameDay(i) = True
                            ix += 1
                            i += 1
                        End If
                    End If
                End While


                'imposto nelle textbox 
                'le date festive
                For i = 0 To SPECIALDAYSNUMBER
                    ' ix single dates and contigInterval periods were placed; the remaining boxes
                    ' show 0-0.
                    If i <= ix - 1 Then
                        'inizializza i controlli con data festivita nel caso non ci siano elementi in value, controlli vuoti(0,0)
                        txtDay(i).Value = Dates(i).Day
                        txtMonth(i).Value = Dates(i).Month
                    Else
                        txtDay(i).Value = 0
                        txtMonth(i).Value = 0
                    End If


                Next
                'Date con range di ferie
                For i = 0 To 2
                    If i <= contigInterval - 1 Then
                        'inizializza i controlli con 'intervallo di ferie nel caso ci siano elementi in value, controlli vuoti(0,0)
                        txtStartDay(i).Value = StartDates(i).Day
                        txtStartMonth(i).Value = StartDates(i).Month
                        txtStopDay(i).Value = StopDates(i).Day
                        txtStopMonth(i).Value = StopDates(i).Month
                    Else
                        txtStartDay(i).Value = 0
                        txtStartMonth(i).Value = 0
                        txtStopDay(i).Value = 0
                        txtStopMonth(i).Value = 0
                    End If
                Next
            Catch
                ' Any failure in the block, such as a 16th single date indexing Dates past 14 or
                ' boxes not yet created by Load, is rethrown as this exception, leaving the
                ' cleared arrays partly filled.
                Throw New TooMuchSpecialDaysException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Works on single dates only: the getter returns the non-empty Dates sorted ascending, or
    ''' Nothing, and periods are ignored.
    ''' </summary>
    Public Property Days1() As DateTime()
        Get
            Dim d() As DateTime = Nothing
            Dim i As Integer
            Dim dd As Integer

            dd = 0
            For i = 0 To SPECIALDAYSNUMBER
                If Dates(i) <> Nothing Then
                    ReDim Preserve d(dd)
                    d(dd) = Dates(i)
                    dd += 1
                End If
            Next
            If d IsNot Nothing Then
                Array.Sort(d)
            End If
            Return d
        End Get
        Set(ByVal Value() As DateTime)
            ' Value is copied by position into the single-day boxes, and the current StartDates
            ' and StopDates are shown in the period boxes. No array is written, so ValidateData
            ' must run before Days or Days1 reflect Value.
            Dim i As Integer
            ' Slots past the end of a shorter Value are shown as 0-0. Entries past index 14 are
            ' ignored.
            If Value Is Nothing Then Exit Property
            Try
                For i = 0 To SPECIALDAYSNUMBER
                    ' Se la data non  nothing allora inizializza il numericlinjbox con la data
                    ' altrimenti inizializza (0;0)
                    If i < Value.Length AndAlso Value(i) <> Nothing Then
                        txtDay(i).Value = Value(i).Day
                        txtMonth(i).Value = Value(i).Month
                    Else
                        txtDay(i).Value = 0
                        txtMonth(i).Value = 0
                    End If
                Next
                For i = 0 To 2
                    ' A stop is shown only when its start is set, so a stop without a start shows
                    ' 0-0.
                    If StartDates(i) <> Nothing Then
                        'Se la variabile data non  nothing allora impostata
                        'altrimenti inizializza la variabile textDay a (0;0)
                        txtStartDay(i).Value = StartDates(i).Day
                    Else
                        txtStartDay(i).Value = 0
                    End If
                    If StartDates(i) <> Nothing Then  'note:  giorno inizio/fine sempre insieme
                        txtStartMonth(i).Value = StartDates(i).Month
                    Else
                        txtStartMonth(i).Value = 0
                    End If

                    If StartDates(i) <> Nothing Then  'note:  giorno inizio/fine sempre insieme
                        txtStopDay(i).Value = StopDates(i).Day
                    Else
                        txtStopDay(i).Value = 0
                    End If

                    If StartDates(i) <> Nothing Then  'note:  giorno inizio/fine sempre insieme
                        txtStopMonth(i).Value = StopDates(i).Month
                    Else
                        txtStopMonth(i).Value = 0
                    End If
                Next
            Catch
                ' Any exception, for example boxes not yet created by Load, surfaces as this
                ' exception.
                Throw New TooMuchSpecialDaysException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Reads the boxes back into Dates, StartDates and StopDates (day and month 0 leave a slot empty;
    ''' the year is the current one). False when a pair is not a date or a period stops before it starts.
    ''' </summary>
    Public Function ValidateData() As Boolean
        ' Both boxes at 0 give an empty slot; otherwise the pair becomes a date in the current
        ' year, and New DateTime throws ArgumentOutOfRangeException for impossible pairs such as
        ' 0-3, 31-4, or 29-2 in a non-leap year.
        Dim ToDate As Func(Of CalvoRixNumericLinkBox, CalvoRixNumericLinkBox, DateTime) = Function(d, m) If(d.Value = 0 AndAlso m.Value = 0, Nothing, New DateTime(Now.Year, CInt(m.Value), CInt(d.Value)))
        Try
            For i As Integer = 0 To SPECIALDAYSNUMBER
                ' Slots are overwritten in order, so on a False return the slots before the
                ' failing pair already hold the new values.
                Dates(i) = ToDate(txtDay(i), txtMonth(i))
            Next
            For i As Integer = 0 To 2
                StartDates(i) = ToDate(txtStartDay(i), txtStartMonth(i))
                StopDates(i) = ToDate(txtStopDay(i), txtStopMonth(i))
                ' An empty slot is the smallest DateTime, so a stop without a start passes and a
                ' start without a stop fails. Example: start 10-8 with stop 5-8 returns False.
                If StopDates(i) < StartDates(i) Then Return False
            Next
        Catch ex As ArgumentOutOfRangeException
            Return False
        End Try
        Return True
    End Function
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Load "

    ''' <summary>
    ''' All boxes are created here at run time, so the Readonly setter, both Days setters and the
    ''' menu handlers need this to have run; a mReadOnly value stored earlier is applied here.
    ''' </summary>
    Private Sub TimeBand_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim txtDayWidth As Integer = 13
        Dim txtDayHeight As Integer = 17
        Dim txtDayTop As Integer
        Dim txtDayLeft As Integer
        Dim lblWidth As Integer = 45
        Dim lblHeight As Integer = 17
        Dim dist As Integer = 8
        Dim lk As Label


        For i = 0 To SPECIALDAYSNUMBER
            ' Later tests override earlier ones: slots 0-4 go under lblDate1, 5-9 under lblDate2
            ' and 10-14 under lblDate3; the i < 15 test always holds.
            If i < 15 Then
                txtDayLeft = lblDate3.Left
                txtDayTop = lblDate3.Top + lblDate3.Height - 1
            End If
            If i < 10 Then
                txtDayLeft = lblDate2.Left
                txtDayTop = lblDate2.Top + lblDate2.Height - 1
            End If
            If i < SPECIALDAYSPERCOLUMN Then
                txtDayLeft = lblDate1.Left
                txtDayTop = lblDate1.Top + lblDate1.Height - 1
            End If

            panDate(i) = New Panel
            With panDate(i)
                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                .Size = New Size(lblWidth, lblHeight)
                ' The row is i Mod 5 with a 16-pixel step, one less than the panel height, so
                ' neighbouring borders overlap. Example: slot 7 sits in the second column, third
                ' row, 32 pixels below that column's top.
                .Location = New Point(txtDayLeft, txtDayTop + ((i Mod SPECIALDAYSPERCOLUMN)) * (txtDayHeight - 1))
                .BackColor = Color.White
                Me.Controls.Add(panDate(i))
            End With

            txtDay(i) = New CalvoRixNumericLinkBox
            With txtDay(i)
                .ReadOnly = mReadOnly
                .ContextMenu = mnu
                ' Inside the 45-pixel panel the day box starts at x 4, the dash at x 17 and the
                ' month box at x 25.
                .Location = New Point(4, 0)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .BackColor = Color.White
                .MinValue = 0
                ' The limits 0-31 for days and 0-12 for months include 0 for an empty slot;
                ' whether a pair is a real date is checked only in ValidateData.
                .MaxValue = 31
                .Value = 0
            End With
            panDate(i).Controls.Add(txtDay(i))


            lk = New Label
            With lk
                .AutoSize = True
                .Location = New Point(4 + txtDayWidth, -1)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .BackColor = Color.White
                .TextAlign = ContentAlignment.TopLeft

                .Text = "-"
            End With
            panDate(i).Controls.Add(lk)


            txtMonth(i) = New CalvoRixNumericLinkBox
            With txtMonth(i)
                .ReadOnly = mReadOnly
                .ContextMenu = mnu
                .Location = New Point(4 + txtDayWidth + dist, 0)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .MinValue = 0
                .MaxValue = 12
                .Value = 0
                .BackColor = Color.White
            End With
            panDate(i).Controls.Add(txtMonth(i))

        Next

        'imposta le TabOrder
        For i = 0 To SPECIALDAYSNUMBER
            ' Links run from day to month within a slot and on to the next slot, and up and down
            ' within the day column and the month column; slot 0 and slot 14 link to each other,
            ' so both ends wrap.
            txtDay(i).RigthControl = txtMonth(i)

            If i <> 0 Then
                txtDay(i).LeftControl = txtMonth(i - 1)
            End If
            If i = 0 Then
                txtDay(i).LeftControl = txtMonth(SPECIALDAYSNUMBER)
            End If

            If i <> 0 Then
                txtDay(i).UpControl = txtDay(i - 1)
            End If
            If i = 0 Then
                txtDay(i).UpControl = txtDay(SPECIALDAYSNUMBER)
            End If

            If i <> SPECIALDAYSNUMBER Then
                txtDay(i).DownControl = txtDay(i + 1)
            End If
            If i = SPECIALDAYSNUMBER Then
                txtDay(i).DownControl = txtDay(0)
            End If

            If i <> SPECIALDAYSNUMBER Then
                txtMonth(i).RigthControl = txtDay(i + 1)
            End If
            If i = SPECIALDAYSNUMBER Then
                txtMonth(i).RigthControl = txtDay(0)
            End If

            If i <> 0 Then
                txtMonth(i).UpControl = txtMonth(i - 1)
            End If
            If i = 0 Then
                txtMonth(i).UpControl = txtMonth(SPECIALDAYSNUMBER)
            End If

            If i <> SPECIALDAYSNUMBER Then
                txtMonth(i).DownControl = txtMonth(i + 1)
            End If
            If i = SPECIALDAYSNUMBER Then
                txtMonth(i).DownControl = txtMonth(0)
            End If

            txtMonth(i).LeftControl = txtDay(i)

        Next

        txtDayWidth = 13
        txtDayHeight = 17

        lblWidth = 45
        lblHeight = 17

        dist = 8

        ' Period rows start one pixel above lblInterval1 and step 16 pixels per row, like the
        ' single dates.
        txtDayTop = lblInterval1.Top - 1

        For i = 0 To 2

            ' The start panel begins at the label's right edge, and the stop panel is shifted one
            ' label width further right.
            txtDayLeft = lblInterval1.Left + lblInterval1.Width - 1

            panStartDate(i) = New Panel
            With panStartDate(i)
                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                .Size = New Size(lblWidth, lblHeight)
                .Location = New Point(txtDayLeft, txtDayTop + ((i)) * (txtDayHeight - 1))
                .BackColor = Color.White
                .TabStop = False
                Me.Controls.Add(panStartDate(i))
            End With

            txtStartDay(i) = New CalvoRixNumericLinkBox
            With txtStartDay(i)
                .Location = New Point(4, 1)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .BackColor = Color.White
                .MinValue = 0
                .MaxValue = 31
                .Value = 0
            End With
            panStartDate(i).Controls.Add(txtStartDay(i))


            lk = New Label
            With lk
                .AutoSize = True
                .Location = New Point(4 + txtDayWidth, 0)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .BackColor = Color.White
                .TextAlign = ContentAlignment.TopLeft
                .TabStop = False

                .Text = "-"
            End With
            panStartDate(i).Controls.Add(lk)


            txtStartMonth(i) = New CalvoRixNumericLinkBox
            With txtStartMonth(i)
                .Location = New Point(4 + txtDayWidth + dist, 1)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .MinValue = 0
                .MaxValue = 12
                .Value = 0
                .BackColor = Color.White
            End With
            panStartDate(i).Controls.Add(txtStartMonth(i))

            txtDayLeft += lblInterval1.Width - 1
            panStopDate(i) = New Panel
            With panStopDate(i)
                .TabStop = False
                .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                .Size = New Size(lblWidth, lblHeight)
                .Location = New Point(txtDayLeft, txtDayTop + ((i)) * (txtDayHeight - 1))
                .BackColor = Color.White
                Me.Controls.Add(panStopDate(i))
            End With

            txtStopDay(i) = New CalvoRixNumericLinkBox
            With txtStopDay(i)
                ' Only the stop boxes and the single-day boxes get the mnu menu; start boxes have
                ' none.
                .ContextMenu = mnu
                .Location = New Point(4, 1)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .BackColor = Color.White
                .MinValue = 0
                .MaxValue = 31
                .Value = 0
            End With
            panStopDate(i).Controls.Add(txtStopDay(i))


            lk = New Label
            With lk
                .AutoSize = True
                .Location = New Point(4 + txtDayWidth, 0)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .BackColor = Color.White
                .TextAlign = ContentAlignment.TopLeft

                .Text = "-"
            End With
            panStopDate(i).Controls.Add(lk)


            txtStopMonth(i) = New CalvoRixNumericLinkBox
            With txtStopMonth(i)
                .ContextMenu = mnu
                .Location = New Point(4 + txtDayWidth + dist, 1)
                .Size = New Size(txtDayWidth, txtDayHeight)
                .BorderStyle = Windows.Forms.BorderStyle.None
                .Digits = 2
                .MinValue = 0
                .MaxValue = 12
                .Value = 0
                .BackColor = Color.White
            End With
            panStopDate(i).Controls.Add(txtStopMonth(i))

        Next

        'imposta le TabOrder
        For i = 0 To 2
            ' Each period row links start day, start month, stop day and stop month left to right
            ' and back; no up, down or wrap links are set between rows.
            txtStartDay(i).RigthControl = txtStartMonth(i)
            txtStartMonth(i).RigthControl = txtStopDay(i)
            txtStopDay(i).RigthControl = txtStopMonth(i)

            txtStartMonth(i).LeftControl = txtStartDay(i)
            txtStopMonth(i).LeftControl = txtStopDay(i)
            txtStopDay(i).LeftControl = txtStartMonth(i)

        Next
    End Sub

#End Region

#Region " Enter "

    Private Sub TimeBand_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter


    End Sub

#End Region
    ''' <summary>
    ''' Clears only the single-day boxes; the periods and the Dates array keep their values until
    ''' ValidateData reads the boxes.
    ''' </summary>
    Private Sub mnuReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReset.Click
        Dim i As Integer
        For i = 0 To SPECIALDAYSNUMBER
            txtDay(i).Value = 0
            txtMonth(i).Value = 0
        Next
    End Sub
    ''' <summary>
    ''' Fills slots 0-8 with fixed day-month pairs and clears slots 9-14; periods are untouched, and
    ''' nothing reaches Dates until ValidateData runs.
    ''' </summary>
    Private Sub mnuRedDays_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRedDays.Click
        Dim i As Integer

        'imposta le festività fisse
        txtDay(0).Value = 1
        txtMonth(0).Value = 1

        txtDay(1).Value = 6
        txtMonth(1).Value = 1

        txtDay(2).Value = 25
        txtMonth(2).Value = 4

        txtDay(3).Value = 1
        txtMonth(3).Value = 5

        txtDay(4).Value = 15
        txtMonth(4).Value = 8

        txtDay(5).Value = 1
        txtMonth(5).Value = 11

        txtDay(6).Value = 8
        txtMonth(6).Value = 12

        txtDay(7).Value = 25
        txtMonth(7).Value = 12

        txtDay(8).Value = 26
        txtMonth(8).Value = 12

        For i = 9 To SPECIALDAYSNUMBER 'azzera festività variabili
            txtDay(i).Value = 0
            txtMonth(i).Value = 0
        Next


    End Sub

End Class
