' A chart control that keeps a list of tracks, lets the user pick one as current from a menu of
' colored-icon items, and holds a Y range with a precomputed label string for each grid line.
' AddTrack gives each track a palette color, builds its menu item and selects it. SelectTrack sets
' the Y span, copies the axis titles and sizes the sample scrollbar, with SetYZoom rebuilding the
' labels and repainting. A toolbar handler clears the zoom state and then dispatches to save,
' load, clear, zoom, cursor, statistics, freeze, autoscale, options and print, most of them only
' when the current track's CanDraw is true. Mouse press, move and release on the picture box drag
' a zoom line or current-point marker kept inside the plot bounds; release either raises XZoom
' with pixel X bounds or turns pixel Y bounds into values and calls SetYZoom.
Imports System.Drawing.Drawing2D

Public Class Chart

#Region "Varibili pubbliche"

    'Asse Y
    Public AutoscaleY As Boolean = False

    'Asse X
    Public AutoscaleX As Boolean = True

    'Se = vero il grafico non si aggiorna
    Public StopUpdating As Boolean = False

    'Default Display
    Public DefaultMinY As Double = 0
    Public DefaultMaxY As Double = 100

    'per il campionamento
    Public TotalSamples As Integer = 1000

    'Quota filtro
    Public YFilter As Double = 0
    Public XFilter As Double = 0

    'Metodo di interpolazione
    Public Enum InterpolationType
        LINEAR = 0
        SPLINE = 1
    End Enum
    Public Interpolation As InterpolationType = InterpolationType.LINEAR

#End Region

#Region "Variabili Protette"

    'Valore booleano che indica se il grafico è digitale o analogico
    Protected mDigital As Boolean = False

    ''' <summary>
    ''' Next palette slot for AddTrack; it wraps to 0 after six tracks, so the seventh track reuses
    ''' the first color.
    ''' </summary>
    Protected mintColorCounter As Integer
    ''' <summary>
    ''' VB bounds are inclusive, so this declares six colors, indices 0 to 5, matching the wrap at 6
    ''' in AddTrack.
    ''' </summary>
    Protected marrColorPalette(5) As Color


    Protected mYLabel As String
    Protected mXLabel As String

    Protected mintGridLinesY As Int32, mintGridLinesX As Int32
    ''' <summary>
    ''' Pixel bounds of the plot used by ClampToGraph; because screen Y grows downward, mintMaxY is
    ''' the smaller pixel row (top) and mintMinY the larger (bottom).
    ''' </summary>
    Protected mintMaxY As Int32, mintMinY As Int32, mintMaxX As Int32, mintMinX As Int32

    'Font
    Protected mobjGridFont As Font
    Protected mobjAxisTitleFont As Font

    'Brush per colorare il font
    Protected mobjTextBrush As Brush
    Protected mobjTitlesBrush As Brush

    'Valore minimo 
    Protected mMinValue As Double = 0
    'Valore massimo
    Protected mMaxValue As Double = 0

    ''' <summary>
    ''' Each track passed to AddTrack is appended here in the same order as its menu item, which the
    ''' menu click handler relies on.
    ''' </summary>
    Protected marrTracks As New ArrayList 'array delle tracce releative ai graffi che devo visualizzare variabili memorizzate in colonna
    Protected mintCurrentTrack As Integer


    'Array di stringhe contenenti le labels
    Protected marrYLabel() As String 'Valore posto alla sinistra del grafico
    Protected marrXLabel() As String 'Valore posto in basso al grafico

    'Intervallo di label posto per la Y e la X
    Protected mintLines As Integer
    Protected mintRows As Integer

    'Colori delle differenti parti del grafico
    Protected mobjGridColor As Color
    Protected mobjXLabelColor As Color
    Protected mobjYLabelColor As Color
    Protected mobjXLegendColor As Color
    Protected mobjYLegendColor As Color

    'Font utilizzati per le legende i tracks e le labels
    Protected mobjLegendFont As Font
    Protected mobjLabelFont As Font

    'Penne per disegnare la griglia il bordo i tracks e gli indicatori
    Protected mobjGridPen As Pen
    Protected mobjZoomPen As Pen
    Protected mobjBorderPen As Pen
    Protected mobjTrackPen As Pen
    Protected mobjAveragePen As Pen
    Protected mobjStandardDeviationPen As Pen
    Protected mobjCursorPen As Pen

    'margini del grafico
    Protected mintLeftBorder As Integer
    Protected mintBottomBorder As Integer
    Protected mintRightBorder As Integer
    Protected mintTopBorder As Integer

    'Parametri serendi per la trasformazione da posizione spaziale a posizione sullo schermo
    Protected mdblaY As Double
    Protected mdblbY As Double

    'estremi dell'asse Y
    Protected mdblMaxY As Double = 1
    Protected mdblMinY As Double = 0

    'estremi dell'intervallo di default dell'asse Y
    Protected mdblSpanMaxY As Double
    Protected mdblSpanMinY As Double

    'hot rettagle corrspondente al riquadro del grafico
    'serve per il refresh della zona interna tutto eccetto lo scrollbar
    Protected mobjGraphRectangle As Rectangle

    ''' <summary>
    ''' Decides what a left drag does; every toolbar click resets it to NONE before possibly
    ''' choosing ZOOMX or ZOOMY.
    ''' </summary>
    Protected mintZoomType As enumZoomType

    'puntoesatto dove cominciano e finiscono
    Protected mobjZoomLineStart As PointF
    Protected mobjZoomLineEnd As PointF
    Protected mobjCurrentPoint As PointF

    'flags che servono per vedere se c'è bisogno di update del grafico
    'quindu se deve veien ridisegnare
    Protected mbolDrawCurrentPoint, mbolDrawZoom As Boolean 'valore booleano che indica se il grafico deve essere aggiornato

    'se showcursor = true it shows the last added point
    Protected mbolShowCursor As Boolean

    'se showStatistic = true it shows average and deviation on the Y track
    Protected mbolShowStatistic As Boolean

    ''' <summary>
    ''' Assigned by SelectTrack; the right-click handler treats Nothing as no track yet and opens
    ''' the load dialog instead.
    ''' </summary>
    Protected mCurrentTrack As Track

    Protected mobjCurrentTrackPoint As TrackPoint

#End Region

#Region "Enumeratori"

    'Stati dello zoom 
    Public Enum enumZoomType
        NONE
        ZOOMX
        ZOOMY
    End Enum


#End Region

#Region "Gestore di Eventi"

    ''' <summary>
    ''' Raised on mouse-up in ZOOMX mode with the pixel X ends ordered so min is not greater than
    ''' max; being Protected, only derived classes can handle it.
    ''' </summary>
    Protected Event XZoom(ByVal min As Integer, ByVal max As Integer)

#End Region

#Region " Windows Form Designer generated code "


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Init colors palette
        marrColorPalette(0) = Color.LightGreen
        marrColorPalette(1) = Color.LightBlue
        marrColorPalette(2) = Color.Red
        marrColorPalette(3) = Color.Yellow
        marrColorPalette(4) = Color.LightGray
        marrColorPalette(5) = Color.LightSkyBlue
        mintColorCounter = 0

        mintZoomType = enumZoomType.NONE


        'nessun zoom
        tlbBtnZoomX.Pushed = False
        tlbBtnZoomY.Pushed = False
        tlbBtnCursor.Pushed = False
        tlbBtnStatistic.Pushed = False

        'scrollbar inattivo
        scrSample.Enabled = False

        'Caratteristiche grafiche
        SetGrid(10, 10)
        ' Margins around the plot, in pixels.
        mintLeftBorder = 80
        mintRightBorder = 40
        mintTopBorder = 18
        mintBottomBorder = 80

        ' The GridColor setter also creates GridPen and a new BorderPen, so it must run before the
        ' BorderPen assignment below, which replaces that pen with a 2-pixel one.
        GridColor = Color.LightGray
        XLabelColor = Color.White
        YLabelColor = Color.White
        XLegendColor = Color.LightGreen
        YLegendColor = Color.LemonChiffon
        picXYGraph.BackColor = Color.Black

        ' GraphicsUnit.Pixel makes these sizes pixel heights rather than points.
        LegendFont = New Font("Arial", 13, FontStyle.Regular, GraphicsUnit.Pixel)
        LabelFont = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
        mobjAxisTitleFont = New Font("Arial", 14, FontStyle.Regular, GraphicsUnit.Pixel)

        BorderPen = New Pen(Color.LightGray)
        BorderPen.DashStyle = Drawing2D.DashStyle.Solid
        BorderPen.Width = 2

        mobjTrackPen = New Pen(Color.White)
        mobjTrackPen.DashStyle = Drawing2D.DashStyle.Solid
        mobjTrackPen.EndCap = Drawing2D.LineCap.Round

        mobjAveragePen = New Pen(Color.LightGreen)
        mobjAveragePen.DashStyle = Drawing2D.DashStyle.Dash
        mobjAveragePen.Width = 1

        mobjStandardDeviationPen = New Pen(Color.Red)
        mobjStandardDeviationPen.DashStyle = Drawing2D.DashStyle.Dash
        mobjStandardDeviationPen.Width = 1

        mobjCursorPen = New Pen(Color.White)
        mobjCursorPen.DashStyle = Drawing2D.DashStyle.Dash
        mobjCursorPen.Width = 1

        mobjZoomPen = New Pen(Color.LightGreen)
        mobjZoomPen.DashStyle = Drawing2D.DashStyle.Solid
        mobjZoomPen.EndCap = Drawing2D.LineCap.Flat
        mobjZoomPen.Width = 1


        mobjTextBrush = New SolidBrush(Color.White)
        mobjTitlesBrush = New SolidBrush(Color.LightBlue)


        mYLabel = "Asse Y"
        mXLabel = "Asse X"
        'Inizilizione campi be
        mbolShowStatistic = False
        mbolShowCursor = False

        ' The press also reaches Chart_MouseDown through its Handles clause, so both handlers run
        ' on each mouse-down.
        AddHandler picXYGraph.MouseMove, AddressOf picXYGraph_MouseMove
        AddHandler picXYGraph.MouseDown, AddressOf picXYGraph_MouseDown
    End Sub

#End Region

    ''' <summary>
    ''' Only setting True acts: it hides the manual Y range controls, sets the default range to
    ''' -0.2..1.8 and turns Y autoscale off; setting False just stores the flag.
    ''' </summary>
    Public Property Digital() As Boolean
        Get
            Return mDigital
        End Get
        Set(ByVal Value As Boolean)
            mDigital = Value
            'aggiornae il contenuto ddel grafico

            If mDigital Then
                tlbAutoscaleY.Visible = False
                txtMin.Visible = False
                txtMax.Visible = False
                lblMin.Visible = False
                lblMax.Visible = False
                mdblSpanMaxY = 1.8
                mdblSpanMinY = -0.2
                DefaultMaxY = 1.8
                DefaultMinY = -0.2
                AutoscaleY = False
            End If
        End Set
    End Property


    ''' <summary>
    ''' Draws a 22x22 icon holding a 3-pixel line in the track's new color, wraps it in a
    ''' GraphicMenu item, appends the item and the track, then selects the track.
    ''' </summary>
    Public Overridable Sub AddTrack(ByVal Track As Track)
        Dim objGraphics As Drawing.Graphics
        Dim objPen As New Pen(Color.Black)
        Dim analogMenu As MenuItem
        Dim objIcon As New Bitmap(22, 22)

        objGraphics = Drawing.Graphics.FromImage(objIcon)
        ' Wraps before use, so the counter stays in 0..5.
        If mintColorCounter = 6 Then mintColorCounter = 0
        Track.Color = marrColorPalette(mintColorCounter)
        mintColorCounter = mintColorCounter + 1
        objPen.Width = 3
        objPen.Color = Track.Color

        ' Short horizontal stroke across the left of the icon, from x 2 to 15 at row 9.
        objGraphics.DrawLine(objPen, 2, 9, 15, 9)
        ' The Graphics and pen are freed once drawing is done; the bitmap itself stays with the
        ' menu item.
        objGraphics.Dispose()
        objPen.Dispose()

        analogMenu = New GraphicMenu(Track.Name, objIcon, Nothing, Shortcut.None)
        ' Routes the click to the private SelectTrack(sender, e) overload, which finds the track
        ' by the item's Index.
        AddHandler analogMenu.Click, AddressOf SelectTrack


        mnuGraphs.MenuItems.Add(analogMenu)

        ' Added after the menu item, so the position in marrTracks matches the item's Index in
        ' mnuGraphs.
        marrTracks.Add(Track)
        SelectTrack(Track) 'seleziona la track che si è appena aggiunto

    End Sub

    Public Overridable Sub SelectTrack(ByVal Track As Track)
        ' Must be assigned first, since SetYZoom formats the labels with this track's YFormat.
        mCurrentTrack = Track
        If mDigital Then
            ' Digital tracks always get -2..2, whatever their own defaults.
            SetYSpan(-2, 2)
        Else
            ' SetYSpan also zooms to this range, which repaints the chart.
            SetYSpan(Track.DefaultMinY, Track.DefaultMaxY)
        End If
        mXLabel = mCurrentTrack.XLabel
        mYLabel = mCurrentTrack.YLabel

        'aggiornamento scrollbar
        UpdateSamples()

    End Sub

    'Ridisegna la scollbar
    Public Sub UpdateSamples()
        ' One scrollbar position per point: for example 250 points give a range of 0 to 249.
        If mCurrentTrack.CanDraw Then
            scrSample.Minimum = 0
            scrSample.Maximum = mCurrentTrack.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Menu click handler: uses the clicked item's Index to find the track in marrTracks, selects
    ''' it and repaints the whole picture box.
    ''' </summary>
    Private Sub SelectTrack(ByVal sender As Object, ByVal e As EventArgs)
        Dim menu As GraphicMenu
        menu = CType(sender, GraphicMenu)
        SelectTrack(CType(marrTracks(menu.Index), Track))
        picXYGraph.Invalidate()
    End Sub

    Public Sub SetGrid(ByVal Lines As Integer, ByVal Rows As Integer)
        'set row number
        mintLines = Lines
        mintRows = Rows
        ' ReDim takes the upper bound, so Lines intervals give Lines + 1 labels.
        ReDim marrYLabel(Lines)
        ReDim marrXLabel(Rows)
    End Sub

    Public Sub SetYSpan(ByVal Min As Double, ByVal Max As Double)
        ' Stored as the default range, then applied immediately.
        mdblSpanMaxY = Max
        mdblSpanMinY = Min
        SetYZoom(Min, Max)
    End Sub

    Public Sub ZoomToYSpan()
        SetYZoom(mdblSpanMinY, mdblSpanMaxY)
    End Sub


    Protected Overridable Sub ZoomToXSpan()
    End Sub

    Public Sub SetYZoom(ByVal Min As Double, ByVal Max As Double)
        Dim dblStep As Double
        Dim dblLabel As Double
        Dim dblSpan As Double

        Dim intIndex As Integer, intDecimalNumber As Integer

        ReDim marrYLabel(mintLines)

        ' Picks one more decimal for each decade the span falls below 1: a span above 1 gives 1,
        ' 0.05 gives 3, and anything at or below 0.000001 stays at 7.
        dblSpan = Math.Abs(Max - Min)
        intDecimalNumber = 1
        If dblSpan > 0.1 And dblSpan <= 1 Then intDecimalNumber = 2
        If dblSpan > 0.01 And dblSpan <= 0.1 Then intDecimalNumber = 3
        If dblSpan > 0.001 And dblSpan <= 0.01 Then intDecimalNumber = 4
        If dblSpan > 0.0001 And dblSpan <= 0.001 Then intDecimalNumber = 5
        If dblSpan > 0.00001 And dblSpan <= 0.0001 Then intDecimalNumber = 6
        If dblSpan > 0.000001 And dblSpan <= 0.00001 Then intDecimalNumber = 7
        If dblSpan <= 0.000001 Then intDecimalNumber = 7

        Math.Round(Min, intDecimalNumber)
        Math.Round(Max, intDecimalNumber)

        ' For example Min 0, Max 100 and 10 lines give a step of 10 and labels 0, 10, … 100; with
        ' Min above Max the step is negative and the labels descend, and equal bounds give
        ' identical labels.
        dblStep = (Max - Min) / mintLines
        dblLabel = Min
        ' The inclusive loop writes mintLines + 1 entries, which fits the ReDim above.
        For intIndex = 0 To mintLines
            ' YFormat is a composite format string applied to each label value.
            marrYLabel(intIndex) = String.Format(mCurrentTrack.YFormat, dblLabel)
            dblLabel = dblLabel + dblStep
        Next

        mdblMinY = Min
        mdblMaxY = Max

        ' Repaints the whole picture box, not only the plot rectangle.
        picXYGraph.Invalidate()
    End Sub


    '-------------------------------------------------------------------------------
    ' PROPRIETA' PUBBLICHE
    '-------------------------------------------------------------------------------
    Public Property GraphBackColor() As Color
        Get
            Return picXYGraph.BackColor
        End Get
        Set(ByVal Value As Color)
            picXYGraph.BackColor = Value
        End Set
    End Property
    Public Property GridColor() As Color
        Get
            Return mobjGridColor
        End Get
        Set(ByVal Value As Color)
            ' The grid and border pens follow this color: the grid pen is dotted, and the border
            ' pen keeps the default solid 1-pixel style.
            mobjGridColor = Value
            GridPen = New Pen(Value)
            GridPen.DashStyle = Drawing2D.DashStyle.Dot
            BorderPen = New Pen(Value)
        End Set
    End Property
    Public Property XLabelColor() As Color
        Get
            Return mobjXLabelColor
        End Get
        Set(ByVal Value As Color)
            mobjXLabelColor = Value
        End Set
    End Property
    Public Property YLabelColor() As Color
        Get
            Return mobjYLabelColor
        End Get
        Set(ByVal Value As Color)
            mobjYLabelColor = Value
        End Set
    End Property
    Public Property XLegendColor() As Color
        Get
            Return mobjXLegendColor
        End Get
        Set(ByVal Value As Color)
            mobjXLegendColor = Value
        End Set
    End Property
    Public Property YLegendColor() As Color
        Get
            Return mobjYLegendColor
        End Get
        Set(ByVal Value As Color)
            mobjYLegendColor = Value
        End Set
    End Property
    Public Property LegendFont() As Font
        Get
            Return mobjLegendFont
        End Get
        Set(ByVal Value As Font)
            mobjLegendFont = Value
        End Set
    End Property
    Public Property LabelFont() As Font
        Get
            Return mobjLabelFont
        End Get
        Set(ByVal Value As Font)
            mobjLabelFont = Value
        End Set
    End Property
    Public Property GridPen() As Pen
        Get
            Return mobjGridPen
        End Get
        Set(ByVal Value As Pen)
            mobjGridPen = Value
        End Set
    End Property
    Public Property BorderPen() As Pen
        Get
            Return mobjBorderPen
        End Get
        Set(ByVal Value As Pen)
            mobjBorderPen = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' PROPRIETA' PROTETTE
    '-------------------------------------------------------------------------------
    Protected Function YtoPixel(ByVal Y As Double) As Integer
        ' Maps a value to a pixel row; for example with mdblaY -2 and mdblbY 300, a value of 50
        ' gives row 200, and CInt rounds halves to even.
        Return CInt(mdblaY * Y + mdblbY)

    End Function

    Protected Function PixeltoY(ByVal YPixel As Int32) As Double
        ' Inverse of YtoPixel: row 200 with the same coefficients gives (200 - 300) / -2 = 50; a
        ' zero mdblaY cannot be inverted.
        Return (YPixel - mdblbY) / mdblaY

    End Function

    Private Sub XYGraph_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Repaints the whole picture box so the plot is redrawn at the new size.
        picXYGraph.Invalidate()

    End Sub

    Private Sub tlb_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlb.ButtonClick
        ' Every button first cancels zoom mode and any drag in progress, so a zoom stays active
        ' only until the next toolbar click.
        mintZoomType = enumZoomType.NONE
        mbolDrawCurrentPoint = False
        mbolDrawZoom = False
        Dim objTrack As Track

        'gestione delle toggle buttons
        If e.Button Is tlbSave Then
            If mCurrentTrack.CanDraw Then
                SaveTracks()
            End If
        ElseIf e.Button Is tlbOpen Then
            LoadTracks()
        ElseIf e.Button Is tlbCancel Then
            ' Clears the points of every track after a Yes answer, but the tracks and their menu
            ' items remain.
            If LibQuestions.ShowQuestionDialog(Me, LibQuestions.QuestionNames.DeleteChart) = DialogResult.Yes Then
                For Each objTrack In marrTracks

                    objTrack.Clear()
                Next
            End If
        ElseIf e.Button Is tlbBtnZoomX AndAlso tlbBtnZoomX.Pushed = True Then
            If mCurrentTrack.CanDraw Then
                ' Un-pushing the other zoom button keeps at most one zoom mode active.
                tlbBtnZoomY.Pushed = False
                mintZoomType = enumZoomType.ZOOMX
            End If
        ElseIf e.Button Is tlbBtnZoomY AndAlso tlbBtnZoomY.Pushed = True Then
            If mCurrentTrack.CanDraw Then
                tlbBtnZoomX.Pushed = False
                mintZoomType = enumZoomType.ZOOMY
            End If
        ElseIf e.Button Is tlbBtnCursor Then

            If mCurrentTrack.CanDraw Then
                ' The scrollbar is usable only while the cursor is shown.
                mbolShowCursor = e.Button.Pushed
                scrSample.Enabled = mbolShowCursor
                picXYGraph.Invalidate(mobjGraphRectangle)
            End If
        ElseIf e.Button Is tlbBtnStatistic Then

            If mCurrentTrack.CanDraw Then
                mbolShowStatistic = e.Button.Pushed
                picXYGraph.Invalidate(mobjGraphRectangle)
            End If
        ElseIf e.Button Is tlbStopUpdating Then
            ' Freeze state is the inverse of the button's pushed state.
            StopUpdating = Not e.Button.Pushed

            If StopUpdating Then
                mbolShowCursor = False
                ' In this branch the button is forced back to unpushed and the cursor is turned
                ' off.
                e.Button.Pushed = False
                scrSample.Enabled = mbolShowCursor
            Else
                If mCurrentTrack.CanDraw Then
                    mbolShowCursor = False
                    tlbBtnCursor.Pushed = False
                    scrSample.Enabled = False
                End If
            End If

            ' The cursor and zoom buttons are visible only while StopUpdating is True; Y zoom
            ' stays hidden for digital charts.
            tlbBtnCursor.Visible = StopUpdating
            tlbBtnZoomX.Visible = StopUpdating
            If Not mDigital Then tlbBtnZoomY.Visible = StopUpdating
            tlbSeparator4.Visible = StopUpdating
            picXYGraph.Invalidate(mobjGraphRectangle)
        ElseIf e.Button Is tlbAutoscaleX Then
            If mCurrentTrack.CanDraw Then
                AutoscaleX = e.Button.Pushed
                SetAutoscaleX()
                picXYGraph.Invalidate(mobjGraphRectangle)
            End If
        ElseIf e.Button Is tlbAutoscaleY Then
            ' Digital charts keep their fixed range, so Y autoscale is ignored for them.
            If mCurrentTrack.CanDraw AndAlso Not mDigital Then
                AutoscaleY = e.Button.Pushed
                SetAutoscaleY()
                picXYGraph.Invalidate(mobjGraphRectangle)
            End If
        ElseIf e.Button Is tlbOptions Then
            If mCurrentTrack.CanDraw Then
                ' Autoscale is re-applied after the options so any changed settings take effect.
                ShowOptions()
                SetAutoscaleX()
                If Not mDigital Then SetAutoscaleY()
            End If
        ElseIf e.Button Is tlbPrint Then
            Print()
        End If
        picXYGraph.Invalidate(mobjGraphRectangle)
    End Sub

    Protected Overridable Sub Print()

    End Sub

    ''' <summary>
    ''' Writes only the current track as text: three "Key=value" header lines, a column header, then
    ''' one line per point holding the date and time, a tab and the Y value, in the layout
    ''' LoadTracks reads.
    ''' </summary>
    Protected Overridable Sub SaveTracks()
        'Create and show the Open File dialog
        Dim objDialog As New SaveFileDialog
        Dim objReader As System.IO.StreamWriter = Nothing
        Dim objPoint As TimeYTrackPoint
        objDialog.Title = LibStringResources.StringName(LibStringResources.StringNames.Save)
        objDialog.Filter = LibStringResources.StringName(LibStringResources.StringNames.GraphFile) & " (*" & LibStringResources.GetExtensions(LibStringResources.Extensions.GraphFile) & ")|*" & LibStringResources.GetExtensions(LibStringResources.Extensions.GraphFile)

        If objDialog.ShowDialog() = DialogResult.OK Then
            Try
                objReader = New System.IO.StreamWriter(objDialog.FileName)
                objReader.WriteLine("Y Format=" & mCurrentTrack.YFormat)
                objReader.WriteLine("X Label=" & mCurrentTrack.XLabel)
                objReader.WriteLine("Y Label=" & mCurrentTrack.YLabel)
                objReader.WriteLine("Time" & vbTab & "Y")
                For Each objPoint In mCurrentTrack
                    ' Long date and time strings follow the current culture, and LoadTracks parses
                    ' them back with Date.Parse, so files read back under the same culture
                    ' settings.
                    objReader.Write(objPoint.X.ToLongDateString & " " & objPoint.X.ToLongTimeString)
                    objReader.Write(vbTab)
                    objReader.Write(objPoint.Y)
                    objReader.Write(vbCrLf)
                Next
            Catch ObjException As System.IO.IOException
                LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.GraphFileAlreadyUsed)

            Catch ObjException As Exception

                LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.GraphFileError)

            Finally
                If Not objReader Is Nothing Then
                    objReader.Close()

                End If
                ' Puts the working directory back to the startup path after the dialog, whether
                ' the save worked or failed.
                System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveTracks into a new track and hands it to AddTrack; a parse or IO
    ''' error shows a message and no track is added.
    ''' </summary>
    Protected Overridable Sub LoadTracks()
        'Create and show the Open File dialog
        Dim objDialog As New OpenFileDialog
        Dim objReader As System.IO.StreamReader = Nothing
        Dim objNewTrack As New Track
        Dim strData As String
        Dim intPosition As Integer
        Dim objValue As Double
        Dim objDate As Date
        objDialog.Title = LibStringResources.StringName(LibStringResources.StringNames.Open)
        objDialog.Filter = LibStringResources.StringName(LibStringResources.StringNames.GraphFile) & " (*" & LibStringResources.GetExtensions(LibStringResources.Extensions.GraphFile) & ")|*" & LibStringResources.GetExtensions(LibStringResources.Extensions.GraphFile)

        If objDialog.ShowDialog() = DialogResult.OK Then
            Try
                objReader = New System.IO.StreamReader(objDialog.FileName)
                'legge la prima linea
                strData = objReader.ReadLine

                'Legge il formato della Y
                intPosition = strData.IndexOf("=")
                ' Takes everything after the first "=": for "Y Format={0:F2}" the position is 8
                ' and the length 15, so Substring(9, 6) yields "{0:F2}"; when "=" is the last
                ' character, the default is kept.
                If strData.Length - 1 > intPosition Then objNewTrack.YFormat = strData.Substring(intPosition + 1, strData.Length - 1 - intPosition)

                'Legge l'etichetta dell'asse X
                strData = objReader.ReadLine

                intPosition = strData.IndexOf("=")
                If strData.Length - 1 > intPosition Then objNewTrack.XLabel = strData.Substring(intPosition + 1, strData.Length - 1 - intPosition)

                'Legge l'etichetta dell'asse Y
                strData = objReader.ReadLine
                intPosition = strData.IndexOf("=")
                If strData.Length - 1 > intPosition Then objNewTrack.YLabel = strData.Substring(intPosition + 1, strData.Length - 1 - intPosition)

                'salta la riga di intestazione
                strData = objReader.ReadLine

                'Legge il contenuto della traccia
                Do While objReader.Peek <> -1
                    strData = objReader.ReadLine
                    ' Splits at the first tab: the date text is before it and the Y value after; a
                    ' line without a tab, or bad numbers, throws and lands in the generic catch.
                    intPosition = strData.IndexOf(vbTab)
                    objDate = Date.Parse(strData.Substring(0, intPosition))
                    objValue = Double.Parse(strData.Substring(intPosition + 1, strData.Length - 1 - intPosition))
                    objNewTrack.AddPoint(objDate, objValue)

                Loop

                'Non è necessario aggiungere il menu nel modulo chiamante
                objReader.Close()
                AddTrack(objNewTrack)

            Catch ObjException As System.IO.IOException
                LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.GraphFileAlreadyUsed)

            Catch ObjException As Exception

                LibMessages.ShowMessageDialog(Me, LibMessages.MessageNames.GraphFileError)

            Finally
                If Not objReader Is Nothing Then
                    objReader.Close()

                End If
                System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            End Try

        End If

    End Sub

    Protected Overridable Sub ShowOptions()

    End Sub

    'Ridisegna le proprieta dell'ascissa
    Protected Overridable Sub SetAutoscaleX()

    End Sub

    ''' <summary>
    ''' With AutoscaleY on, the zoom uses the dblMin and dblMax passed to the current track's
    ''' MaxMinY; otherwise it uses DefaultMinY and DefaultMaxY.
    ''' </summary>
    Protected Overridable Sub SetAutoscaleY()
        Dim dblMin, dblMax As Double
        If AutoscaleY Then
            mCurrentTrack.MaxMinY(dblMin, dblMax)
            SetYZoom(dblMin, dblMax)
        Else
            SetYZoom(DefaultMinY, DefaultMaxY)
        End If
    End Sub


    Private Sub picXYGraph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picXYGraph.MouseUp
        Dim intMinIndex As Integer, intMaxIndex As Integer

        Dim intMin As Integer, intMax As Integer
        Dim dblMin, dblMax As Double


        ' Only the left button ends a drag; in NONE mode the release just hides the current-point
        ' marker.
        If e.Button = MouseButtons.Left Then

            Select Case mintZoomType
                'La zona di zoom non è ancora stata definita
                Case enumZoomType.NONE
                    mbolDrawCurrentPoint = False
                Case enumZoomType.ZOOMX
                    'è stato specificato il primo punto per lo zoom
                    If mobjZoomLineStart.X > mobjZoomLineEnd.X Then
                        intMinIndex = CInt(mobjZoomLineEnd.X)
                        intMaxIndex = CInt(mobjZoomLineStart.X)

                    Else
                        intMinIndex = CInt(mobjZoomLineStart.X)
                        intMaxIndex = CInt(mobjZoomLineEnd.X)
                    End If
                    mbolDrawZoom = False
                    'invocca la chiamata esplicita dello zoom su X
                    RaiseEvent XZoom(intMinIndex, intMaxIndex)

                Case enumZoomType.ZOOMY
                    ' The smaller pixel row is the top of the selection, which is the larger
                    ' value.
                    If mobjZoomLineStart.Y < mobjZoomLineEnd.Y Then
                        intMax = CInt(mobjZoomLineEnd.Y)
                        intMin = CInt(mobjZoomLineStart.Y)
                    Else
                        intMin = CInt(mobjZoomLineEnd.Y)
                        intMax = CInt(mobjZoomLineStart.Y)
                    End If
                    mbolDrawZoom = False
                    ' With mdblaY -2 and mdblbY 300, a drag from row 100 to row 200 gives dblMin =
                    ' PixeltoY(200) = 50 and dblMax = PixeltoY(100) = 100.
                    dblMin = PixeltoY(intMax)
                    dblMax = PixeltoY(intMin)
                    SetYZoom(dblMin, dblMax)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' A left press starts the zoom line of the active zoom, or with no zoom shows the value under
    ''' the mouse until the button is released.
    ''' </summary>
    Private Sub picXYGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' The press point is clamped into the plot area before it starts a marker or a zoom line.
        Dim p As PointF = ClampToGraph(e.X, e.Y)
        If mintZoomType = enumZoomType.NONE Then
            mobjCurrentPoint = p
            mbolDrawCurrentPoint = True
        Else
            mobjZoomLineStart = p
            mobjZoomLineEnd = p
            mbolDrawZoom = True
        End If
        picXYGraph.Invalidate(mobjGraphRectangle)
    End Sub

    Private Sub picXYGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Runs only while the left button is held, moving whichever of the zoom line end or the
        ' marker the press started.
        If e.Button <> MouseButtons.Left Then Exit Sub
        If mbolDrawZoom Then
            mobjZoomLineEnd = ClampToGraph(e.X, e.Y)
            picXYGraph.Invalidate(mobjGraphRectangle)
        ElseIf mbolDrawCurrentPoint Then
            mobjCurrentPoint = ClampToGraph(e.X, e.Y)
            picXYGraph.Invalidate(mobjGraphRectangle)
        End If
    End Sub

    Private Function ClampToGraph(ByVal x As Integer, ByVal y As Integer) As PointF
        ' Clamps X to mintMinX..mintMaxX and Y to mintMaxY..mintMinY; for example with mintMaxY 18
        ' and mintMinY 300, y 5 becomes 18 and y 400 becomes 300.
        Return New PointF(Math.Min(Math.Max(x, mintMinX), mintMaxX), Math.Min(Math.Max(y, mintMaxY), mintMinY))
    End Function

    Private Sub Chart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picXYGraph.MouseDown
        ' A right click toggles the toolbar and moves it to the mouse position when the current
        ' track can be drawn; with no current track it opens the load dialog.
        If e.Button = MouseButtons.Right Then
            If mCurrentTrack IsNot Nothing Then
                If mCurrentTrack.CanDraw Then
                    tlb.Visible = Not tlb.Visible
                    tlb.Location = New Point(e.X, e.Y)

                End If

            Else
                LoadTracks()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Frees the pens, brushes and fonts created for drawing and empties the track list; the menu
    ''' items are left in place, so the chart should not be drawn afterwards.
    ''' </summary>
    Public Sub DisposeGraphics()

        mobjAxisTitleFont.Dispose()
        mobjTextBrush.Dispose()
        mobjTitlesBrush.Dispose()
        mobjLegendFont.Dispose()
        mobjLabelFont.Dispose()
        mobjGridPen.Dispose()
        mobjZoomPen.Dispose()
        mobjBorderPen.Dispose()
        mobjTrackPen.Dispose()
        mobjAveragePen.Dispose()
        mobjStandardDeviationPen.Dispose()
        mobjCursorPen.Dispose()
        marrTracks.Clear()
    End Sub

    ''' <summary>
    ''' Owner-drawn menu item that shows a small bitmap at the left and the text, plus any shortcut,
    ''' to its right.
    ''' </summary>
    Public Class GraphicMenu
        Inherits MenuItem

        Private mobjIcon As Bitmap
        Private mobjFont As Font

        Public Property Icon() As Bitmap
            Get
                Return mobjIcon
            End Get
            Set(ByVal Value As Bitmap)
                mobjIcon = Value
            End Set
        End Property

        Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
            'Instanzio un oggetto per settare le opzioni di 
            'visualizzaizione
            Dim formatThing As New StringFormat
            'Compare assieme al nome
            formatThing.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
            'Set a single tab stop after 60 x 96 dpi
            formatThing.SetTabStops(60, New Single() {0.0F})

            ' The base sizes are replaced below: a fixed height of 22 fits the 22-pixel icon.
            MyBase.OnMeasureItem(e)

            'I set the item height,
            'so that it's not too tall if
            'you're using a large font. Change 
            'to suit your purposes
            e.ItemHeight = 22
            'I make the item width 20
            'pixels longer that the longest
            'text, this gives me a margin
            'of 10 px on the left
            e.ItemWidth = CInt( _
                e.Graphics.MeasureString( _
                GetRealText(), mobjFont, _
                10000, formatThing).Width) + 20

            formatThing.Dispose()
            formatThing = Nothing
        End Sub

        ''' <summary>
        ''' Draws the icon at 2 pixels in, fills the text area with a highlight gradient when
        ''' selected or the control color otherwise, then draws the text 25 pixels from the left.
        ''' </summary>
        Protected Overrides Sub OnDrawItem _
        (ByVal e As DrawItemEventArgs)

            MyBase.OnDrawItem(e)

            'Draw the icon leave lots of room for state, 
            'just in case
            If Not mobjIcon Is Nothing Then
                e.Graphics.DrawImage(mobjIcon, _
                    (e.Bounds.Left + 2), (e.Bounds.Top + 2))
            End If

            'shift the bounding box for the text
            'by 24 px
            Dim textBounds As Rectangle = e.Bounds
            textBounds.X += 24

            'Paint the selected gradient
            'otherwise clearrect
            Dim fillBrush As Brush
            Dim useGradient As Boolean

            If (e.State And DrawItemState.Selected) <> 0 Then
                fillBrush = New LinearGradientBrush _
                    (textBounds, SystemColors.Highlight, _
                    SystemColors.Control, 0.0F)

                useGradient = True
            Else
                fillBrush = SystemBrushes.Control

            End If

            e.Graphics.FillRectangle(fillBrush, _
                textBounds)

            ' Only the gradient brush was created here; SystemBrushes.Control is a shared system
            ' brush and must not be disposed.
            If useGradient Then
                fillBrush.Dispose()

            End If

            fillBrush = Nothing

            'create a StringFormat object aligned to
            'far left
            Dim formatThing As New StringFormat

            'Render the & as a string, and draw an
            'actual ampersand
            formatThing.HotkeyPrefix = _
                System.Drawing.Text.HotkeyPrefix.Show


            'Set a single tab stop after 60 x 96 dpi
            formatThing.SetTabStops(60, New Single() {0.0F})

            'Use the item's fore color
            fillBrush = New SolidBrush(e.ForeColor)

            'Draw String
            e.Graphics.DrawString(GetRealText(), _
                mobjFont, fillBrush, _
                e.Bounds.Left + 25, _
                e.Bounds.Top + 4, _
                formatThing)

            fillBrush.Dispose()
            fillBrush = Nothing

            formatThing.Dispose()
            formatThing = Nothing

        End Sub

        Private Function GetRealText() As String
            Dim realText As String = Text

            ' When a shortcut is shown it is appended after a tab, which the 60-pixel tab stop
            ' lines up in both measuring and drawing.
            If ShowShortcut And Shortcut <> Shortcut.None Then
                Dim regularKeys As Keys = CType(Shortcut, Keys)
                realText &= vbTab & _
                    System.ComponentModel.TypeDescriptor.GetConverter(GetType(Windows.Forms.Keys)).ConvertToString(regularKeys)
            End If

            Return realText
        End Function

        Public Sub New()
            ' Empty text, no icon, no click handler and no shortcut.
            Me.New("", Nothing, Nothing, Shortcut.None)
        End Sub
        Public Sub New(ByVal Text As String, ByVal Icon As Bitmap, ByVal onClick As EventHandler,
                       ByVal shortcut As Shortcut)
            MyBase.New(Text, onClick, shortcut)
            ' OwnerDraw makes the menu call OnMeasureItem and OnDrawItem for this item.
            OwnerDraw = True
            mobjFont = New Font("Microsoft Sans Serif", 8)
            mobjIcon = Icon


        End Sub
    End Class
End Class
