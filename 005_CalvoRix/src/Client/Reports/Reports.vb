' Builds a report of display lines from icons, then fills each line's text by reading its tag
' through client missions. CreateWithIcons turns each icon whose main tag is numeric or digital
' into a ReportTag that carries the icon's format and on/off texts. BeginRead sends one read
' mission per sourced line and files every line in Keys. The ReadOk and ReadTimeOut callbacks mark
' lines read while holding a lock on the report. CheckEndRead formats every line and raises
' EndRead once all lines are read and BeginRead has left its loop.
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Network
Imports CalvoRix.Common.Resources
Imports System.Threading.Timer
Imports System.Threading
Imports System.Windows.Forms

Namespace Client.Reports
Public Class Report
    Public ReportTags As ArrayList
    Public Name As String
    Public Enum Result
        OK
        FAILED
    End Enum

    Public Event EndRead(ByVal sender As Report)
    ''' <summary>
    ''' Maps each mission ID string, or "F" plus a counter for a line without a source, to its
    ''' ReportTag; CheckEndRead works only from this table.
    ''' </summary>
    Private Keys As Hashtable
    ''' <summary>
    ''' True while BeginRead is still sending, so callbacks that arrive early cannot finish the
    ''' report before every line is queued.
    ''' </summary>
    Private Reading As Boolean = False

    Public Sub CreateWithIcons(ByVal Icons As Icons)
        Dim i As Icon
        Dim t As Tag
        Dim rt As ReportTag

        ReportTags.Clear()
        For Each i In Icons
            t = i.GetMainTag
            If TypeOf t Is NumericTag Or TypeOf t Is DigitalTag Then
                rt = New ReportTag
                If TypeOf i Is AnalogIcon Then
                    rt.Format = CType(i, AnalogIcon).Format
                End If
                If TypeOf i Is DigitalIcon Then
                    ' With zero logic the texts are swapped, so a true value shows the icon's
                    ' false text, falling back to the resource strings when a text is missing.
                    If Not CType(i, DigitalIcon).ZeroLogic Then
                        If CType(i, DigitalIcon).TrueText IsNot Nothing Then
                            rt.TrueText = CType(i, DigitalIcon).TrueText
                        Else
                            rt.TrueText = StringResources.StringName(StringResources.StringNames.TextForON)
                        End If
                        If CType(i, DigitalIcon).FalseText IsNot Nothing Then
                            rt.FalseText = CType(i, DigitalIcon).FalseText
                        Else
                            rt.FalseText = StringResources.StringName(StringResources.StringNames.TextForOFF)
                        End If
                    Else
                        If CType(i, DigitalIcon).FalseText IsNot Nothing Then
                            rt.TrueText = CType(i, DigitalIcon).FalseText
                        Else
                            rt.TrueText = StringResources.StringName(StringResources.StringNames.TextForOFF)
                        End If
                        If CType(i, DigitalIcon).TrueText IsNot Nothing Then
                            rt.FalseText = CType(i, DigitalIcon).TrueText
                        Else
                            rt.FalseText = StringResources.StringName(StringResources.StringNames.TextForON)
                        End If
                    End If
                End If
                rt.Description = i.Name
                rt.Tag = i.GetMainTag
                ReportTags.Add(rt)
            End If
        Next


    End Sub

    Public Sub CreateWithTags(ByVal Tags As Tags)

    End Sub

    ''' <summary>
    ''' EndRead is raised from ReadOk, ReadTimeOut or the end of BeginRead, and only when a sourced
    ''' line was sent, so an empty report, or one with no sourced line, never raises it.
    ''' </summary>
    Public Sub BeginRead(ByVal caller As Form)
        ' idx counts sent missions, and idx_tag only numbers the keys of lines without a source.
        Dim idx As Integer = 0
        Dim idx_tag As Integer = 0
        Reading = True
        Keys.Clear()
        For Each rt As ReportTag In ReportTags
            If (rt.Tag.HasSource) Then
                Dim m As ReadBufferMission = GetReadMission(rt, AddressOf ReadOk, AddressOf ReadTimeOut)
                rt.Read = False
                rt.Valid = False
                idx = idx + 1
                ' The key is added before the mission is sent, so a callback always finds its line
                ' in Keys.
                Keys.Add(m.ID.ToString, rt)
                ClientEngine.SendMission(m)
                If Not (caller Is Nothing) Then
                    caller.Refresh()
                End If
                ' Each line adds a 250 ms pause on the caller's thread, with refreshes around it,
                ' so ten lines take about 2.5 s.
                System.Threading.Thread.Sleep(250)
                If Not (caller Is Nothing) Then
                    caller.Refresh()
                End If
            Else
                Keys.Add("F" & idx_tag.ToString, rt)
                rt.Read = True
                rt.Valid = True
                If Not (caller Is Nothing) Then
                    caller.Refresh()
                End If
                System.Threading.Thread.Sleep(250)
                If Not (caller Is Nothing) Then
                    caller.Refresh()
                End If
                idx_tag = idx_tag + 1
            End If
        Next
        ' Clearing Reading under the lock means a callback either saw Reading set and returned, or
        ' the final check below sees its result.
        Monitor.Enter(Me)
        Try
            Reading = False
            If idx > 0 Then CheckEndRead()
        Finally
            Monitor.Exit(Me)
        End Try

    End Sub

    Private Function GetReadMission(ByVal t As ReportTag, ByVal OK As ClientMission.OkCallBack, ByVal TimeOut As ClientMission.TimeOutCallBack) As ReadBufferMission
        Dim m As New ReadBufferMission
        Dim buffer() As Byte = New Byte(CInt(t.Tag.Source.Length - 1)) {}
        m.Source = t.Tag.Source.ToString
        m.Ok = OK
        m.TimeOut = TimeOut
        m.Tag = t.Tag
        m.Polling = False
        Return m
    End Function

    Public Sub ReadOk(ByVal m As ClientMission)
        Dim t As ReportTag
        Monitor.Enter(Me)
        Try
            ' IDs not in Keys are ignored, and the Finally block still releases the lock after
            ' Exit Sub.
            If Keys.Contains(CType(m, ReadBufferMission).ID.ToString) Then
                t = CType(Keys(CType(m, ReadBufferMission).ID.ToString), ReportTag)
                t.Tag.GetMission(m)
                t.Read = True
                ' The tag takes its value from the mission first, so CheckEndRead formats the
                ' value just read.
                t.Valid = Not m.Invalid
            Else
                Exit Sub
            End If
            CheckEndRead()
        Finally
            Monitor.Exit(Me)
        End Try
    End Sub

    Public Sub ReadTimeOut(ByVal m As ClientMission)
        Monitor.Enter(Me)
        Try
            If Keys.Contains(CType(m, ReadBufferMission).ID.ToString) Then
                ' Valid keeps the False that BeginRead set, so a timed-out line is shown as "-".
                CType(Keys(CType(m, ReadBufferMission).ID.ToString), ReportTag).Read = True
            Else
                Exit Sub
            End If
            CheckEndRead()
        Finally
            Monitor.Exit(Me)
        End Try
    End Sub

    Private Sub CheckEndRead()
        ' Monitor is re-entrant, so calls from ReadOk, ReadTimeOut and BeginRead, which already
        ' hold this lock, do not block.
        Monitor.Enter(Me)
        Try

        Dim EndRead As Boolean = True
        Dim t As ReportTag
        Dim Valid As Boolean = True

        For Each t In Keys.Values
            EndRead = EndRead And t.Read
            Valid = Valid And t.Valid
        Next
        ' Formula tags without a source are recalculated on every call, after each reply, so they
        ' use the latest values read.
        For Each t In Keys.Values
            If Not t.Tag.HasSource AndAlso TypeOf t.Tag Is FormulaTag Then
                CType(t.Tag, NumericTag).CalcFormula()
            End If
        Next

        ' With lines A and B, A's reply leaves B unread and nothing happens; B's reply completes
        ' the report unless BeginRead is still looping, in which case its closing call does.
        If EndRead And Not Reading Then
            For Each t In Keys.Values
                If t.Valid Then
                    If TypeOf t.Tag Is NumericTag Then
                        If CType(t.Tag, NumericTag).IsOutOfRange Then
                            ' An out-of-range numeric value shows "FS" whatever the format.
                            t.Text = "FS"
                        ElseIf t.Format Is Nothing Then
                            t.Text = String.Format("{0}", CType(t.Tag, NumericTag).Value)
                        Else
                            ' Format is used as a composite format, so "{0:F2}" turns 3.14159 into
                            ' "3.14".
                            t.Text = String.Format(t.Format, CType(t.Tag, NumericTag).Value)
                        End If
                    End If
                    If TypeOf t.Tag Is DigitalTag Then
                        t.Text = CStr(IIf(CType(t.Tag, DigitalTag).Value, t.TrueText, t.FalseText))
                    End If
                Else
                    t.Text = "-"
                End If

            Next
            ' Handlers run on the thread that called ReadOk, ReadTimeOut or BeginRead, while the
            ' lock on this report is held.
            RaiseEvent EndRead(Me)
        End If
        Finally
            Monitor.Exit(Me)
        End Try
    End Sub

    Public Sub New()
        Me.Keys = New Hashtable
        ReportTags = New ArrayList

    End Sub
End Class

''' <summary>
''' One report line: the tag it reads, how to show it, and the Read and Valid flags used during a
''' read cycle.
''' </summary>
Public Class ReportTag
    Implements IComparer
    Implements IComparable
    Public Description As String
    Public Tag As Tag
    Public Format As String
    Public Text As String
    ''' <summary>
    ''' These defaults remain only for lines whose texts are not set by CreateWithIcons.
    ''' </summary>
    Public TrueText As String = "ON"
    Public FalseText As String = "OFF"
    Public Read As Boolean = False
    Public Valid As Boolean = False

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Orders lines by description with the culture-aware String.Compare, where a Nothing
        ' description sorts first.
        Return String.Compare(CType(x, ReportTag).Description, CType(y, ReportTag).Description)
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Lets ReportTags be sorted without passing a comparer, using the same description order.
        Return Me.Compare(Me, obj)
    End Function
End Class
End Namespace
