' Defines the page's display icons and the ordered collection that holds them. An Icon keeps its
' layout and styling in public fields. It builds its on-screen control with CreateGraphic or
' CreateModifyGraphic and copies those fields onto it with UpdateToGraphic, so one of the create
' calls must come first. Assigning Tags resolves the names in SourceTags to live tags and
' subscribes UpdateIconData to each one. Subclasses override UpdateIconData to recompute their
' text or state from the first resolved tag, then call the base, which invalidates the control so
' the overridden UIPaintImage redraws with the new values.
Imports System.Drawing
Imports System
Imports System.Xml
Imports System.Collections.Specialized

Imports CalvoRix.Client.Serializer
Imports CalvoRix.Lib
Imports CalvoRix.Client.SystemStructure

Namespace Client.SystemStructure

    ''' <summary>
    ''' List position serves as stacking order: BringToFront moves an icon to the end and SendToBack
    ''' moves it to index 0.
    ''' </summary>
    Public Class Icons
        Inherits CollectionBase

        Public Sub Add(ByRef value As Icon)

            Me.InnerList.Add(value)

        End Sub

        ''' <summary>
        ''' Remove followed by Insert at Count appends the icon. An icon not yet in the list is
        ''' simply appended, because ArrayList.Remove does nothing when the item is absent.
        ''' </summary>
        Public Sub BringToFront(ByRef value As Icon)
            Dim iLast As Integer

            Me.InnerList.Remove(value)
            iLast = Me.InnerList.Count
            Me.InnerList.Insert(iLast, value)
        End Sub

        ''' <summary>
        ''' As with BringToFront, an icon not already in the list is still inserted, here at
        ''' position 0.
        ''' </summary>
        Public Sub SendToBack(ByRef value As Icon)

            Me.InnerList.Remove(value)
            Me.InnerList.Insert(0, value)
        End Sub

        Public Sub Remove(ByRef value As Icon)
            Me.InnerList.Remove(value)
        End Sub

        ''' <summary>
        ''' Linear search that returns the first icon whose Name is equal, or Nothing when none
        ''' matches. With duplicate names, later icons are unreachable through this indexer.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal Name As String) As Icon
            Get
                Dim Elem As Icon

                For Each Elem In Me
                    If Elem.Name = Name Then
                        Return Elem
                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

    Public Class Icon
        Implements IDisposable

        Public Delegate Sub UpdateIconDataDelegate(ByVal Tag As Tag)

        ''' <summary>
        ''' Optional external callback, invoked by the base UpdateIconData after the control is
        ''' invalidated, and only while UI exists.
        ''' </summary>
        Public onUpdateIconData As UpdateIconDataDelegate

        ''' <summary>
        ''' WithEvents makes the Handles clauses below follow whatever control is currently
        ''' assigned, so CreateGraphic and CreateModifyGraphic both rewire PaintImage and Paint.
        ''' </summary>
        Public WithEvents UI As GraphicIcon

        Public Name As String
        Public Description As String
        Public EventLeftClick As String
        Public EventRigthClick As String
        Public Rotation As RotateFlipType
        Public BackgroundImageURL As String
        Public Location As Point
        Public Size As Size
        Public Font As Font
        Public TrasparentBackground As Boolean
        Public Bord As Boolean
        Public ForegroundColor As Color
        Public Selectable As Boolean
        Public BackGroundColor As Color
        Public BordColor As Color
        ''' <summary>
        ''' Tag names resolved by the Tags setter; the first one that resolves becomes the main tag
        ''' returned by GetMainTag.
        ''' </summary>
        Public SourceTags As StringCollection
        Public Group As String
        Public SizeMode As PictureBoxSizeMode
        Public OriginalSize As Boolean

        Protected mTags As Tags
        ''' <summary>
        ''' Tags actually resolved from SourceTags, in SourceTags order; the subclasses read their
        ''' value from index 0.
        ''' </summary>
        Protected mSourceTags As New ArrayList

        ''' <summary>
        ''' Base icons accept no tag type; subclasses return the tag type names they can display.
        ''' </summary>
        Public Overridable Function GetValidTagsType() As StringCollection
            Return New StringCollection
        End Function

        Public Sub CreateGraphic()
            UI = New GraphicIcon
        End Sub

        Public Sub CreateModifyGraphic()
            UI = New GraphicModifyIcon
        End Sub

        ''' <summary>
        ''' Loads the background image from the data server's icons folder. With no URL, a blank
        ''' bitmap of the icon's Size is used instead. If loading fails, a 10x10 bitmap stretched to
        ''' fit and carrying the resource's not-found message takes its place.
        ''' </summary>
        Public Sub UpdateToGraphic()
            Try
                If BackgroundImageURL <> "" Then
                    UI.Image = Image.FromFile(ClientEngine.ClientConfiguration.DataServerPath & CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.IconsPath) & "\" & BackgroundImageURL)
                Else
                    UI.Image = New Bitmap(Me.Size.Width, Me.Size.Height)
                End If

            Catch
                Dim b As New Bitmap(10, 10)
                UI.Image = b
                UI.SizeMode = PictureBoxSizeMode.StretchImage
                Dim g As Graphics = Graphics.FromImage(UI.Image)
                g.DrawString(CalvoRix.Common.Resources.StringResources.StringName(CalvoRix.Common.Resources.StringResources.StringNames.IconURLNotExists), Font, New SolidBrush(Color.Black), 5, 5)
                g.Dispose()
            End Try

            ' RotateFlip changes the loaded bitmap in place, so calling this method again reloads
            ' the image rather than rotating it twice.
            If Not UI.Image Is Nothing Then
                If Rotation <> RotateFlipType.RotateNoneFlipNone Then
                    UI.Image.RotateFlip(Rotation)
                End If
            End If
            If TrasparentBackground Then
                UI.BackColor = Color.Transparent
            Else
                UI.BackColor = BackGroundColor
            End If
            If Selectable Then
                UI.Cursor = Cursors.Hand
            Else
                UI.Cursor = Cursors.Arrow
            End If
            ' Only the editing control has a TextLocation to receive, and only text icons have one
            ' to give.
            If TypeOf UI Is GraphicModifyIcon Then
                If TypeOf Me Is TextIcon Then
                    DirectCast(UI, GraphicModifyIcon).TextLocation = DirectCast(Me, TextIcon).TextLocation
                End If
            End If

            UI.Selectable = Selectable
            UI.SizeMode = SizeMode
            UI.Bord = Bord
            UI.BordColor = BordColor
            UI.Size = Size
            UI.Refresh()
        End Sub

        ''' <summary>
        ''' Hook for loading extra resources; the base does nothing, and DigitalIcon overrides it to
        ''' load its state bitmaps.
        ''' </summary>
        Public Overridable Sub Initialize()

        End Sub

        ''' <summary>
        ''' Drawing hook raised by the control; the base draws nothing. Overrides draw their own
        ''' layer and then call MyBase, so text drawn by TextIcon lands on top.
        ''' </summary>
        Protected Overridable Sub UIPaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single) Handles UI.PaintImage

        End Sub

        ''' <summary>
        ''' SourceTags must be set before this assignment, because the loop reads its Count. Names
        ''' missing from Value are skipped silently, and each resolved tag has UpdateIconData
        ''' subscribed to its IconsTagIsUpdated event.
        ''' </summary>
        Public Property Tags() As Tags
            Get
                Return mTags
            End Get
            Set(ByVal Value As Tags)
                Dim i As Integer
                Dim t As Tag
                mTags = Value
                mSourceTags.Clear()
                For i = 0 To SourceTags.Count - 1
                    t = Value.Item(SourceTags.Item(i))
                    If Not t Is Nothing Then
                        mSourceTags.Add(t)
                        AddHandler t.IconsTagIsUpdated, AddressOf UpdateIconData
                    End If
                Next
            End Set
        End Property

        ''' <summary>
        ''' Needs at least one resolved source tag, since it calls Details on the main tag without a
        ''' null check.
        ''' </summary>
        Public Overridable Function Details() As String
            Dim tag As Tag = GetMainTag()
            Details = tag.Details()
        End Function

        Public Overridable Function GetMainTag() As Tag
            If mSourceTags.Count > 0 Then
                Return mSourceTags.Item(0)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' The base only invalidates the control and forwards the tag to onUpdateIconData.
        ''' Overrides must set their state before calling it so that the repaint sees the new
        ''' values.
        ''' </summary>
        Public Overridable Sub UpdateIconData(ByVal Tag As Tag)

            If UI IsNot Nothing Then
                UI.Invalidate()
                If onUpdateIconData IsNot Nothing Then
                    onUpdateIconData.Invoke(Tag)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Serializes this icon to an XML node and deserializes it into a new object, so the clone
        ''' shares no references with the original. Each subclass repeats this with its own type and
        ''' matching Deserialize method.
        ''' </summary>
        Public Overridable Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New Icon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeIcon(clon, el.OuterXml)
            Return clon
        End Function

        Protected Overridable Sub UIPaint(ByVal sender As Object, ByVal e As Global.System.Windows.Forms.PaintEventArgs) Handles UI.Paint

        End Sub

        ''' <summary>
        ''' Releases the control and drops the Tags reference; the handlers added in the Tags setter
        ''' remain attached to the tags.
        ''' </summary>
        Public Overridable Sub Dispose() Implements Global.System.IDisposable.Dispose
            mTags = Nothing

            If UI IsNot Nothing Then
                UI.Dispose()
            End If
            UI = Nothing

        End Sub
    End Class

    Public Class GenericIcon
        Inherits Icon

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New GenericIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeGenericIcon(clon, el.OuterXml)
            Return clon
        End Function
    End Class

    ''' <summary>
    ''' Icon that draws a text string, mIconText, at TextLocation; subclasses fill that string in
    ''' their UpdateIconData.
    ''' </summary>
    Public Class TextIcon
        Inherits Icon

        Public TextLocation As Point
        Public ColorOfText As Color

        Protected mIconText As String
        Protected mFormat As StringFormat

        Public ReadOnly Property IconText() As String
            Get
                IconText = mIconText
            End Get
        End Property

        ''' <summary>
        ''' Scales the font by the average of the two factors. When either factor is below 1, it
        ''' divides by 1.8 and rounds up so small views keep readable text. Example: size 10 with
        ''' dx=dy=0.5 gives Ceiling(10*1/1.8)=6, while dx=dy=2 gives 10*4/2=20. The text position is
        ''' scaled by the same factors.
        ''' </summary>
        Protected Overrides Sub UIPaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single)
            MyBase.UIPaintImage(g, dx, dy)
            Dim TBrush As New SolidBrush(ColorOfText)
            Dim f As Font
            Dim FontSize As Single
            'Resize Text 
            If dx <> 1 Or dy <> 1 Then
                If dx < 1 Or dy < 1 Then
                    FontSize = Math.Ceiling(Font.Size * (dx + dy) / 1.8)
                Else
                    FontSize = Font.Size * (dx + dy) / 2
                End If
                f = New Font(Font.FontFamily, FontSize)
                g.DrawString(mIconText, f, TBrush, TextLocation.X * dx, TextLocation.Y * dy, mFormat)
                f.Dispose()
            Else

                g.DrawString(mIconText, Font, TBrush, TextLocation.X, TextLocation.Y, mFormat)
            End If

            TBrush.Dispose()

        End Sub

    End Class

    Public Class AnalogIcon
        Inherits TextIcon

        ''' <summary>
        ''' Composite format string passed to String.Format with the tag value as argument {0}.
        ''' </summary>
        Public Format As String
        Public UM As String
        Public Digits As Integer
        Public MinValue As Double
        Public MaxValue As Double

        Public Overloads Overrides Function GetValidTagsType() As StringCollection
            Dim Collection As New StringCollection
            Collection.Add("NumericTag")
            Collection.Add("FormulaTag")
            Return Collection
        End Function

        ''' <summary>
        ''' Bounds are inclusive. An invalid source or a NaN value counts as in range. Example: with
        ''' the defaults 0 to 65535, a value of 70000 returns True.
        ''' </summary>
        Public Function IsOutOfRange() As Boolean
            Dim value As Double
            If IsValidValue() Then
                value = GetTagValue()
                If Double.IsNaN(value) Then
                    Return False
                ElseIf value >= MinValue And value <= MaxValue Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The main tag must be a NumericTag or Nothing, or the DirectCast throws
        ''' InvalidCastException before the validity check runs.
        ''' </summary>
        Public Function GetTagValue() As Double
            Dim nt As NumericTag = DirectCast(Me.GetMainTag, NumericTag)
            If IsValidValue() Then
                GetTagValue = nt.Value
            Else
                GetTagValue = Double.NaN
            End If
        End Function

        Public Function IsValidValue() As Boolean
            Dim nt As NumericTag = DirectCast(Me.GetMainTag, NumericTag)
            If nt IsNot Nothing AndAlso Not nt.InvalidSource Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Text priority: empty for an invalid source, "F.S." when out of range, "Error" for NaN,
        ''' and otherwise the formatted value. Example: 12.7 with the default "{0:#0}" gives "13".
        ''' Any exception, such as a malformed Format, yields "NaN". With no source tags, the text
        ''' keeps its previous value.
        ''' </summary>
        Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
            Dim nt As NumericTag

            If mSourceTags.Count > 0 Then
                nt = Me.GetMainTag
                Try
                    If IsValidValue() Then
                        If Not IsOutOfRange() Then
                            Dim value As Double = GetTagValue()
                            If Double.IsNaN(value) Then
                                mIconText = "Error"
                            Else
                                mIconText = String.Format(Format, value)
                            End If
                        Else
                            mIconText = "F.S."
                        End If
                    Else
                        mIconText = ""
                    End If
                Catch
                    mIconText = "NaN"

                End Try
            End If
            MyBase.UpdateIconData(Tag)
        End Sub

        Public Sub New()
            'Default value
            MinValue = 0
            MaxValue = 65535
            Format = "{0:#0}"
        End Sub

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New AnalogIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeAnalogIcon(clon, el.OuterXml)
            Return clon
        End Function

    End Class

    ''' <summary>
    ''' Draws a vertical bar that fills the icon from the bottom in proportion to the tag value,
    ''' with the TextIcon text on top.
    ''' </summary>
    Public Class SlideIcon
        Inherits AnalogIcon

        Public TextVisible As Boolean

        ''' <summary>
        ''' Example: height 100, range 0 to 200 and value 50 give deltaValue 0.5 and iValue 25, so
        ''' the bar covers the bottom 25 pixels. Above MaxValue fills the whole height, and below
        ''' MinValue, an invalid source or MaxValue&lt;=MinValue leaves it empty.
        ''' </summary>
        Protected Overrides Sub UIPaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single) Handles UI.PaintImage
            Dim iValue As Integer = 0
            Dim rectOrigin As Rectangle
            Dim rect As Rectangle
            Dim deltaValue As Double
            Dim location As New Point(0, 0)
            Dim i As Integer

            rect = New Rectangle(location, Me.UI.Size)
            If IsValidValue() Then
                i = Me.UI.Size.Height
                deltaValue = 0

                Dim d As Double
                d = GetTagValue()
                If MaxValue - MinValue > 0 Then
                    deltaValue = i / Math.Abs(MaxValue - MinValue)
                Else
                    deltaValue = 0
                End If
                If IsOutOfRange() Then
                    If d > MaxValue Then
                        iValue = i
                    Else
                        iValue = 0
                    End If
                Else
                    iValue = CInt((d - MinValue) * deltaValue)
                End If
            End If

            ' Because rect starts at the origin, Right and Bottom equal the width and height, so
            ' this rectangle starts iValue pixels above the bottom edge and extends below it.
            rectOrigin = New Rectangle(rect.Left, rect.Bottom - iValue, rect.Right, rect.Bottom)
            g.FillRectangle(New SolidBrush(ForegroundColor), rectOrigin)
            MyBase.UIPaintImage(g, dx, dy)
        End Sub

        Protected Overrides Sub UIPaint(ByVal sender As Object, ByVal e As Global.System.Windows.Forms.PaintEventArgs) Handles UI.Paint
            If TextVisible Then
                MyBase.UIPaint(sender, e)
            End If
        End Sub

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New SlideIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeSlideIcon(clon, el.OuterXml)
            Return clon
        End Function

    End Class

    ''' <summary>
    ''' Two-state icon that shows TrueBitmap or FBitmap according to a boolean derived from its tag,
    ''' and BackBitmap while the source is invalid.
    ''' </summary>
    Public Class DigitalIcon
        Inherits Icon

        Public TrueText As String
        Public FalseText As String
        Public ZeroLogic As Boolean

        Public TrueBitmap As Image
        Public FBitmap As Image
        Public BackBitmap As Image

        ''' <summary>
        ''' Starts True, so BackBitmap is shown until the first tag update arrives.
        ''' </summary>
        Protected mInvalidSource As Boolean = True
        Protected mValue As Boolean

        Private mTrueImage As String = ""
        Private mFalseImage As String = ""

        Public Overloads Overrides Function GetValidTagsType() As StringCollection
            Dim Collection As New StringCollection
            Collection.Add("NumericTag")
            Collection.Add("DigitalTag")
            Collection.Add("FormulaTag")
            Return Collection
        End Function

        ''' <summary>
        ''' Loads the three bitmaps from the icons folder and rotates each in place. An empty name
        ''' gives Nothing. A failed load stops the remaining loads, and the exception is swallowed.
        ''' </summary>
        Public Overrides Sub Initialize()
            Try
                If BackgroundImageURL <> "" Then
                    BackBitmap = Image.FromFile(ClientEngine.ClientConfiguration.DataServerPath & CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.IconsPath) & "\" & BackgroundImageURL)
                    If Rotation <> RotateFlipType.RotateNoneFlipNone Then
                        BackBitmap.RotateFlip(Rotation)
                    End If
                Else
                    BackBitmap = Nothing
                End If
                If mTrueImage <> "" Then
                    TrueBitmap = Image.FromFile(ClientEngine.ClientConfiguration.DataServerPath & CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.IconsPath) & "\" & mTrueImage)
                    If Rotation <> RotateFlipType.RotateNoneFlipNone Then
                        TrueBitmap.RotateFlip(Rotation)
                    End If
                Else
                    TrueBitmap = Nothing
                End If
                If mFalseImage <> "" Then
                    FBitmap = Image.FromFile(ClientEngine.ClientConfiguration.DataServerPath & CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.IconsPath) & "\" & mFalseImage)
                    If Rotation <> RotateFlipType.RotateNoneFlipNone Then
                        FBitmap.RotateFlip(Rotation)
                    End If
                Else
                    FBitmap = Nothing
                End If
            Catch

            End Try
        End Sub

        Overridable ReadOnly Property Value() As Boolean
            Get
                Return mValue
            End Get
        End Property

        ''' <summary>
        ''' Nothing is stored as an empty string, so Initialize only needs to compare against the
        ''' empty string.
        ''' </summary>
        Property TrueImage() As String
            Get
                Return mTrueImage
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                mTrueImage = value
            End Set
        End Property

        Property FalseImage() As String
            Get
                Return mFalseImage
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = ""
                mFalseImage = value
            End Set
        End Property

        ''' <summary>
        ''' The invalid flag is always taken from the tag, but the value changes only for the three
        ''' tag types handled here. ZeroLogic inverts the result. For a NumericTag, nonzero means
        ''' True, so 0 with ZeroLogic gives True.
        ''' </summary>
        Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
            mInvalidSource = Tag.InvalidSource
            If TypeOf Tag Is OnOffProgramTag Then
                Dim t As OnOffProgramTag = DirectCast(Tag, OnOffProgramTag)
                If ZeroLogic Then
                    mValue = Not t.Value
                Else
                    mValue = t.Value
                End If
            End If

            If TypeOf Tag Is NumericTag Then
                Dim t As NumericTag = DirectCast(Tag, NumericTag)
                If ZeroLogic Then
                    mValue = t.Value = 0
                Else
                    mValue = t.Value <> 0
                End If
            End If

            If TypeOf Tag Is DigitalTag Then
                Dim t As DigitalTag = DirectCast(Tag, DigitalTag)
                If ZeroLogic Then
                    mValue = Not t.Value
                Else
                    mValue = t.Value
                End If
            End If

            MyBase.UpdateIconData(Tag)
        End Sub

        ''' <summary>
        ''' Switches the control's image to match the current state. Invalidate runs only when the
        ''' image reference actually changes, so a paint that finds the right image already set does
        ''' not queue another one.
        ''' </summary>
        Protected Overrides Sub UIPaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single) Handles UI.PaintImage
            Dim v As Boolean
            Dim rect As Rectangle
            Dim location As New Point(0, 0)
            If Not mInvalidSource Then
                rect = New Rectangle(location, Me.UI.Size)
                v = Value
                If v Then
                    If Not UI.Image Is TrueBitmap Then
                        UI.Image = TrueBitmap
                        UI.Invalidate()
                    End If
                Else
                    If Not UI.Image Is FBitmap Then
                        UI.Image = FBitmap
                        UI.Invalidate()
                    End If
                End If
            Else
                If Not UI.Image Is BackBitmap Then
                    UI.Image = BackBitmap
                    UI.Invalidate()
                End If
            End If

            MyBase.UIPaintImage(g, dx, dy)
        End Sub

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New DigitalIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeDigitalIcon(clon, el.OuterXml)
            Return clon
        End Function


        ''' <summary>
        ''' The base disposes the control first, then the three bitmaps are released and cleared.
        ''' </summary>
        Public Overloads Overrides Sub Dispose()
            MyBase.Dispose()
            If TrueBitmap IsNot Nothing Then
                TrueBitmap.Dispose()
            End If
            If FBitmap IsNot Nothing Then
                FBitmap.Dispose()
            End If
            If BackBitmap IsNot Nothing Then
                BackBitmap.Dispose()
            End If
            TrueBitmap = Nothing
            BackBitmap = Nothing
            FBitmap = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Shows a date and/or time read from the first source tag, formatted according to the kind of
    ''' tag raising the update.
    ''' </summary>
    Public Class ClockIcon
        Inherits TextIcon

        Public Format As String

        Public Overloads Overrides Function GetValidTagsType() As StringCollection
            Dim Collection As New StringCollection
            Collection.Add("PICClockTag")
            Collection.Add("PICTimeTag")
            Return Collection
        End Function

        Protected Overrides Sub UIPaintImage(ByVal g As Graphics, ByVal dx As Single, ByVal dy As Single)
            MyBase.UIPaintImage(g, dx, dy)
        End Sub

        ''' <summary>
        ''' The value is always read from the first source tag, while the layout is chosen by the
        ''' type of the Tag argument. For other clock tags, a Source length of 3 or 4 gives the long
        ''' time, 5 gives day/month padded to two digits (for example 05/03) above the long time,
        ''' and 6 gives the short date above the long time. Any other length leaves the text
        ''' unchanged.
        ''' </summary>
        Public Overrides Sub UpdateIconData(ByVal Tag As Tag)
            Dim dt As Date
            Dim ct As ClockTag
            If mSourceTags.Count > 0 Then
                ct = mSourceTags.Item(0)
                dt = ct.Value
                If ct.InvalidSource Then
                    mIconText = ""
                Else
                    If Not ct.CorruptsData Then

                        If TypeOf Tag Is PICClockTag Then
                            mIconText = dt.ToShortDateString() & vbCrLf & dt.ToShortTimeString

                        ElseIf TypeOf Tag Is EXPClockTag Then
                            mIconText = dt.ToShortDateString() & vbCrLf & dt.ToShortTimeString()
                        Else
                            If Tag.Source.Length = 3 Then
                                mIconText = dt.ToLongTimeString

                            ElseIf Tag.Source.Length = 4 Then
                                mIconText = dt.ToLongTimeString()


                            ElseIf Tag.Source.Length = 5 Then
                                mIconText = dt.Day.ToString.PadLeft(2, "0") & "/" & dt.Month.ToString.PadLeft(2, "0") & vbCrLf & dt.ToLongTimeString()

                            ElseIf Tag.Source.Length = 6 Then
                                mIconText = dt.ToShortDateString() & vbCrLf & dt.ToLongTimeString()


                            End If
                        End If
                    Else
                        ' Corrupt data shows "Err" for PICClockTag and "-" for any other clock
                        ' tag.
                        If TypeOf Tag Is PICClockTag Then
                            mIconText = "Err"
                        Else
                            mIconText = "-"
                        End If
                    End If
                End If
            End If
            MyBase.UpdateIconData(Tag)
        End Sub

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New ClockIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeClockIcon(clon, el.OuterXml)
            Return clon
        End Function
    End Class

    ''' <summary>
    ''' Reuses DigitalIcon's display; its OnOffProgramTag branch in UpdateIconData supplies the
    ''' on/off value.
    ''' </summary>
    Public Class OnOffProgramIcon
        Inherits DigitalIcon

        Public Format As String

        Public Overloads Overrides Function GetValidTagsType() As StringCollection
            Dim Collection As New StringCollection
            Collection.Add("PICOnOffProgramTag")
            Collection.Add("EXPOnOffProgramTag")
            Return Collection
        End Function

        Public Overloads Overrides Function Clone() As Icon
            Dim doc As New XmlDocument
            Dim el As XmlNode
            Dim clon As New OnOffProgramIcon

            el = XmlSystemSerializer.SerializeIcon(doc, Me)
            XmlSystemSerializer.DeserializeOnOffProgramIcon(clon, el.OuterXml)
            Return clon
        End Function
    End Class

End Namespace
