''' <summary>
''' A user control that edits one numbered time band as a start time and a stop time for each of
''' several days, each time shown as an hours box and a minutes box. Setting Days stores the row
''' count and builds the rows at runtime, then links every box to its neighbours so keyboard moves
''' wrap around the grid. SetStartTime and SetStopTime fill the boxes, GetStartTime and GetStopTime
''' read them back as new arrays with minutes cut to five-minute steps, and the context menu fills
''' preset schedules. Days must be set before any other member touches the boxes, because the box
''' arrays hold nothing until Initialize runs.
''' </summary>
Public Class TimeBand

    ''' <summary>
    ''' Only the designer-made parts (the band label, the header labels, the menu) exist after
    ''' construction; the day rows come later from the Days setter.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Declarazioni"
    ''' <summary>
    ''' Holds the last value given to the readonly property, which pushes it into the boxes that
    ''' exist at that moment.
    ''' </summary>
    Private mReadOnly As Boolean = False
    ''' <summary>
    ''' Number of day rows; zero until Days is set, so every per-day loop does nothing before then.
    ''' </summary>
    Private mDays As Integer
    ''' <summary>
    ''' Upper bound 6 gives seven slots, so Days can be at most 7; row index 6 is the one drawn in
    ''' red.
    ''' </summary>
    Dim txtStartHours(6) As CalvoRixNumericLinkBox
    Dim txtStartMinutes(6) As CalvoRixNumericLinkBox
    ''' <summary>
    ''' Each panel frames one time and hosts the hours box, a colon label and the minutes box.
    ''' </summary>
    Dim panStart(6) As System.Windows.Forms.Panel

    Dim txtStopHours(6) As CalvoRixNumericLinkBox
    Dim txtStopMinutes(6) As CalvoRixNumericLinkBox
    Dim panStop(6) As System.Windows.Forms.Panel
#End Region
    ''' <summary>
    ''' Copies hours and minutes as given into the first mDays rows, with no rounding; the array
    ''' needs at least mDays entries.
    ''' </summary>
    Public Sub SetStartTime(ByVal OnOffTime() As OnOffTime)
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStartHours(i).Value = OnOffTime(i).Hours
            txtStartMinutes(i).Value = OnOffTime(i).Minutes
        Next
    End Sub
    Public Sub SetStopTime(ByVal OnOffTime() As OnOffTime)
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStopHours(i).Value = OnOffTime(i).Hours
            txtStopMinutes(i).Value = OnOffTime(i).Minutes
        Next
    End Sub
#Region "Properties"
    ''' <summary>
    ''' Band number, shown to the user in lblBand.
    ''' </summary>
    Private mNumber As Integer
    Property Number() As Integer
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
            lblBand.Text = "Fascia " & mNumber.ToString
        End Set
    End Property
    ''' <summary>
    ''' Builds a fresh array from the boxes' Text, not their Value, so text that Integer.Parse
    ''' cannot read raises an exception here.
    ''' </summary>
    ReadOnly Property GetStartTime() As OnOffTime()
        Get
            Dim OnOffTime(mDays - 1) As CalvoRix.Lib.OnOffTime
            Dim Hours As Integer
            Dim Minutes As Integer
            Dim i As Integer
            For i = 0 To mDays - 1
                OnOffTime(i) = New CalvoRix.Lib.OnOffTime
                Hours = Integer.Parse(txtStartHours(i).Text)
                Minutes = Integer.Parse(txtStartMinutes(i).Text)
                ' Cuts the minutes down to a multiple of five, for example 43 Mod 5 is 3, so 7:43
                ' is returned as 7:40.
                Minutes = Minutes - Minutes Mod 5 ' Tronca ai 5 minuti
                OnOffTime(i).Hours = CShort(Hours)
                OnOffTime(i).Minutes = CShort(Minutes)
            Next
            Return OnOffTime
        End Get
    End Property
    ''' <summary>
    ''' Same reading as GetStartTime, except that a stop time of exactly 23:59 is kept as it is.
    ''' </summary>
    ReadOnly Property GetStopTime() As OnOffTime()
        Get
            Dim OnOffTime(mDays - 1) As CalvoRix.Lib.OnOffTime
            Dim Hours As Integer
            Dim Minutes As Integer
            Dim i As Integer
            For i = 0 To mDays - 1
                OnOffTime(i) = New CalvoRix.Lib.OnOffTime
                Hours = Integer.Parse(txtStopHours(i).Text)
                Minutes = Integer.Parse(txtStopMinutes(i).Text)
                ' The empty branch leaves 23:59 untouched so the end of a full day survives, while
                ' 23:58 still becomes 23:55.
                If Hours = 23 And Minutes = 59 Then
                Else
                    Minutes = Minutes - Minutes Mod 5 ' Tronca ai 5 minuti
                End If
                OnOffTime(i).Hours = CShort(Hours)
                OnOffTime(i).Minutes = CShort(Minutes)
            Next
            Return OnOffTime
        End Get
    End Property
    ''' <summary>
    ''' Creates one start panel and one stop panel per day under the matching header label, then
    ''' wires the navigation links between all the boxes.
    ''' </summary>
    Private Sub Initialize()
        Dim BoxWidth As Integer = 13
        Dim DaysHeight As Integer = 17
        Dim day As Integer
        Dim DaysLabel As Label
        ' TIME CONTROL

        Dim TimeControlWidth As Integer = 45
        Dim TimeControlHeight As Integer = 17
        Dim Shift As Integer = 8

        Dim PosX As Integer
        Dim PosY As Integer

        For day = 0 To mDays - 1
            PosX = lblHoursMinutesStart.Left
            ' Starting one pixel above the header's bottom edge, and stepping rows by DaysHeight
            ' minus one, lets the one-pixel borders overlap instead of doubling.
            PosY = lblHoursMinutesStart.Top + lblHoursMinutesStart.Height - 1
            panStart(day) = New System.Windows.Forms.Panel
            With panStart(day)
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .Size = New System.Drawing.Size(TimeControlWidth, TimeControlHeight)
                ' Row offset is day times 16 pixels, so row 2 sits 32 pixels below row 0.
                .Location = New System.Drawing.Point(PosX, PosY + day * (DaysHeight - 1))
                .BackColor = Color.White
            End With
            Me.Controls.Add(panStart(day))
            txtStartHours(day) = New CalvoRixNumericLinkBox
            With txtStartHours(day)
                .ContextMenu = mnu
                .Location = New System.Drawing.Point(4, 0)
                .Size = New System.Drawing.Size(BoxWidth, DaysHeight)
                .BorderStyle = BorderStyle.None
                .Digits = 2
                .BackColor = Color.White
                .MinValue = 0
                .MaxValue = 23
                .Value = 0
                ' The last of seven rows is shown in red.
                If day = 6 Then
                    .ForeColor = Color.Red
                End If
            End With
            panStart(day).Controls.Add(txtStartHours(day))
            ' Minuti
            DaysLabel = New System.Windows.Forms.Label
            With DaysLabel
                .AutoSize = True
                ' The colon sits at x 18, just past the hours box that runs from x 4 to x 16.
                .Location = New System.Drawing.Point(5 + BoxWidth, -1)
                .BorderStyle = BorderStyle.None
                .BackColor = Color.White
                .TextAlign = ContentAlignment.TopLeft
                .Text = ":"
            End With
            panStart(day).Controls.Add(DaysLabel)

            txtStartMinutes(day) = New CalvoRixNumericLinkBox
            With txtStartMinutes(day)
                .ContextMenu = mnu
                ' The minutes box starts at 4 plus 13 plus 8, that is x 25, leaving room for the
                ' colon.
                .Location = New System.Drawing.Point(4 + BoxWidth + Shift, 0)
                .Size = New System.Drawing.Size(BoxWidth, DaysHeight)
                .BorderStyle = BorderStyle.None
                .Digits = 2

                .MinValue = 0
                .MaxValue = 59
                .Value = 0
                .BringToFront()
                .BackColor = Color.White

                If day = 6 Then
                    .ForeColor = Color.Red
                End If
            End With
            panStart(day).Controls.Add(txtStartMinutes(day))

            PosX = lblHoursMinutesStop.Left
            ' Stop panels use the same layout as the start panels, only anchored under the stop
            ' header label.
            PosY = lblHoursMinutesStop.Top + lblHoursMinutesStop.Height - 1
            panStop(day) = New System.Windows.Forms.Panel
            With panStop(day)
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .Size = New System.Drawing.Size(TimeControlWidth, TimeControlHeight)
                .Location = New System.Drawing.Point(PosX, PosY + day * (DaysHeight - 1))
                .BackColor = Color.White
            End With
            Me.Controls.Add(panStop(day))
            ' Ore
            txtStopHours(day) = New CalvoRixNumericLinkBox
            With txtStopHours(day)
                .ContextMenu = mnu

                .Location = New System.Drawing.Point(4, 0)
                .Size = New System.Drawing.Size(BoxWidth, DaysHeight)
                .BorderStyle = BorderStyle.None
                .Digits = 2
                .BackColor = Color.White
                .MinValue = 0
                .Value = 0
                .MaxValue = 23
                If day = 6 Then
                    .ForeColor = Color.Red
                End If
            End With
            panStop(day).Controls.Add(txtStopHours(day))
            ' Minuti
            DaysLabel = New System.Windows.Forms.Label
            With DaysLabel
                .AutoSize = True
                .Location = New System.Drawing.Point(5 + BoxWidth, -1)
                .BorderStyle = BorderStyle.None
                .BackColor = Color.White
                .TextAlign = ContentAlignment.TopLeft
                .Text = ":"
                ' Unlike the start side, the stop colon is also drawn red on row 6.
                If day = 6 Then
                    .ForeColor = Color.Red
                End If
            End With
            panStop(day).Controls.Add(DaysLabel)
            txtStopMinutes(day) = New CalvoRixNumericLinkBox
            With txtStopMinutes(day)
                .ContextMenu = mnu
                .Location = New System.Drawing.Point(4 + BoxWidth + Shift, 0)
                .Size = New System.Drawing.Size(BoxWidth, DaysHeight)
                .BorderStyle = BorderStyle.None
                .Digits = 2
                .MinValue = 0
                .BringToFront()
                .MaxValue = 59
                .Value = 0
                .BackColor = Color.White
                If day = 6 Then
                    .ForeColor = Color.Red
                End If
            End With
            panStop(day).Controls.Add(txtStopMinutes(day))
        Next
        ' ######################################## Agganci elementi
        For day = 0 To mDays - 1

            ' PARTENZA
            ' Hour
            txtStartHours(day).RigthControl = txtStartMinutes(day)
            If Not day = 0 Then txtStartHours(day).UpControl = txtStartHours(day - 1)
            ' Row 0 wraps upward to the last row, so with seven days Up from row 0 goes to row 6.
            If day = 0 Then txtStartHours(day).UpControl = txtStartHours(mDays - 1)
            If Not day = mDays - 1 Then txtStartHours(day).DownControl = txtStartHours(day + 1)
            If day = mDays - 1 Then txtStartHours(day).DownControl = txtStartHours(0)
            ' Left from a start hours box goes back to the previous row's stop minutes, and row 0
            ' wraps to the last row's.
            If Not day = 0 Then txtStartHours(day).LeftControl = txtStopMinutes(day - 1)
            If day = 0 Then txtStartHours(day).LeftControl = txtStopMinutes(mDays - 1)

            txtStartMinutes(day).RigthControl = txtStopHours(day)
            If Not day = 0 Then txtStartMinutes(day).UpControl = txtStartMinutes(day - 1)
            If day = 0 Then txtStartMinutes(day).UpControl = txtStartMinutes(mDays - 1)
            If Not day = mDays - 1 Then txtStartMinutes(day).DownControl = txtStartMinutes(day + 1)
            If day = mDays - 1 Then txtStartMinutes(day).DownControl = txtStartMinutes(0)
            txtStartMinutes(day).LeftControl = txtStartHours(day)

            txtStopHours(day).RigthControl = txtStopMinutes(day)
            If Not day = 0 Then txtStopHours(day).UpControl = txtStopHours(day - 1)
            If day = 0 Then txtStopHours(day).UpControl = txtStopHours(mDays - 1)
            If Not day = mDays - 1 Then txtStopHours(day).DownControl = txtStopHours(day + 1)
            If day = mDays - 1 Then txtStopHours(day).DownControl = txtStopHours(0)
            txtStopHours(day).LeftControl = txtStartMinutes(day)
            ' The last row's stop minutes lead back to row 0's start hours, closing the loop.
            If Not day = mDays - 1 Then txtStopMinutes(day).RigthControl = txtStartHours(day + 1)
            If day = mDays - 1 Then txtStopMinutes(day).RigthControl = txtStartHours(0)
            If Not day = 0 Then txtStopMinutes(day).UpControl = txtStopMinutes(day - 1)
            If day = 0 Then txtStopMinutes(day).UpControl = txtStopMinutes(mDays - 1)
            If Not day = mDays - 1 Then txtStopMinutes(day).DownControl = txtStopMinutes(day + 1)
            If day = mDays - 1 Then txtStopMinutes(day).DownControl = txtStopMinutes(0)
            txtStopMinutes(day).LeftControl = txtStopHours(day)

        Next day

    End Sub
    ''' <summary>
    ''' Each set stores the count and runs Initialize; it must come before the time setters, the
    ''' getters, the menu handlers and readonly.
    ''' </summary>
    WriteOnly Property Days() As Integer
        Set(ByVal Value As Integer)
            mDays = Value
            Initialize()
        End Set
    End Property
#End Region

#Region " Eventi "
    Private Sub TimeBand_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub TimeBand_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter

    End Sub

#End Region

    ''' <summary>
    ''' Sets every start and stop time to 0:00.
    ''' </summary>
    Private Sub mnuReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReset.Click
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStartHours(i).Value = 0
            txtStartMinutes(i).Value = 0
            txtStopHours(i).Value = 0
            txtStopMinutes(i).Value = 0
        Next
    End Sub

    ''' <summary>
    ''' Fills 7:00 to 12:00 on every row, then, only when there are exactly seven rows, sets row 6
    ''' to 0:00 to 0:00.
    ''' </summary>
    Private Sub mnuAM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAM.Click
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStartHours(i).Value = 7
            txtStartMinutes(i).Value = 0
            txtStopHours(i).Value = 12
            txtStopMinutes(i).Value = 0
        Next
        ' Domenica
        If mDays - 1 = 6 Then
            txtStartHours(6).Value = 0
            txtStartMinutes(6).Value = 0
            txtStopHours(6).Value = 0
            txtStopMinutes(6).Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills 13:00 to 17:00 on every row, with the same reset of row 6 when there are seven rows.
    ''' </summary>
    Private Sub mnuPM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPM.Click
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStartHours(i).Value = 13
            txtStartMinutes(i).Value = 0
            txtStopHours(i).Value = 17
            txtStopMinutes(i).Value = 0
        Next
        ' Domenica
        If mDays - 1 = 6 Then
            txtStartHours(6).Value = 0
            txtStartMinutes(6).Value = 0
            txtStopHours(6).Value = 0
            txtStopMinutes(6).Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills 0:00 to 23:59 on every row including row 6; GetStopTime returns 23:59 without
    ''' rounding.
    ''' </summary>
    Private Sub mnu24H_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu24H.Click
        Dim i As Integer
        For i = 0 To mDays - 1
            txtStartHours(i).Value = 0
            txtStartMinutes(i).Value = 0
            txtStopHours(i).Value = 23
            txtStopMinutes(i).Value = 59
        Next
    End Sub
    ''' <summary>
    ''' Sets ReadOnly on all four boxes of each existing row; Initialize does not apply mReadOnly,
    ''' so the flag takes effect on the boxes only when set after Days.
    ''' </summary>
    Public Property [readonly]() As Boolean
        ' Controllo in sola lettura
        Get
            Return mReadOnly
        End Get
        Set(ByVal Value As Boolean)

            Dim i As Integer
            mReadOnly = Value
            For i = 0 To mDays - 1
                txtStartHours(i).ReadOnly = Value
                txtStartMinutes(i).ReadOnly = Value
                txtStopHours(i).ReadOnly = Value
                txtStopMinutes(i).ReadOnly = Value
            Next

        End Set
    End Property
End Class
