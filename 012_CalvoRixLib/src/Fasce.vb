Public Class OnOffTime
    Private mHours As Short
    Private mMinutes As Short

    Public Property Hours() As Short
        Get
            Return mHours
        End Get
        Set(ByVal Value As Short)
            ' Out-of-range values are stored as 0 instead of raising an error, so setting 24 gives
            ' 0.
            If Value >= 0 And Value <= 23 Then
                mHours = Value
            Else
                mHours = 0
            End If
        End Set
    End Property

    Public Property Minutes() As Short
        Get
            Return mMinutes
        End Get
        Set(ByVal Value As Short)
            ' Same rule as Hours: 60 or a negative value is stored as 0.
            If Value >= 0 And Value <= 59 Then
                mMinutes = Value
            Else
                mMinutes = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' 00:00 counts as null, so an unset time and a real midnight look the same.
    ''' </summary>
    Function IsNull() As Boolean
        If mHours = 0 And mMinutes = 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Hours decide first and minutes only on equal hours: 08:59 against 09:00 gives -1, and 09:00
    ''' against 09:00 gives 0.
    ''' </summary>
    Public Shared Function Compare(ByVal t1 As OnOffTime, ByVal t2 As OnOffTime) As Integer
        If t2.Hours > t1.Hours Then
            ' t1 anterior a t2
            Return -1
        ElseIf t2.Hours < t1.Hours Then
            ' t1 successivo a t2
            Return 1
        ElseIf t2.Hours = t1.Hours Then
            ' stessa ora: confrontare i minuti
            If t2.Minutes > t1.Minutes Then
                ' t1 anterior a t2
                Return -1
            ElseIf t2.Minutes = t1.Minutes Then
                ' stessa ora, stessi minuti
                Return 0
            ElseIf t2.Minutes < t1.Minutes Then
                ' t1 successivo a t2
                Return 1
            End If
        End If
    End Function
End Class

Public Class Band
    ' In sostanza una banda è formata da 7 periodi di trasmissione
    Public StartTime(6) As OnOffTime
    ''' <summary>
    ''' A bound of 6 gives 7 entries, indices 0 to 6, one per day of the week.
    ''' </summary>
    Public StopTime(6) As OnOffTime
    Public UI As TimeBand
    Public Name As String

    ''' <summary>
    ''' A stop equal to its start is accepted. StopTime must be at least as long as StartTime.
    ''' </summary>
    Public Shared Function IsValidData(ByVal StartTime() As OnOffTime, ByVal StopTime() As OnOffTime) As Boolean
        Dim i As Integer

        ' Verifica se ciascuno stop non precede il proprio start
        For i = 0 To StartTime.Length - 1
            If OnOffTime.Compare(StopTime(i), StartTime(i)) < 0 Then
                Return False
            End If
        Next
        Return True
    End Function


    Public Shared Function IsValidData(ByVal FirstStopTime() As OnOffTime, ByVal SecondStartTime() As OnOffTime, ByVal SecondStopTime() As OnOffTime) As Boolean
        Dim i As Integer

        ' Verifica se ciascuno stop della prima fascia non oltrepassa lo start
        ' della seconda fascia; oer consentire il caso di una banda chiusa, in tal caso
        ' le il secondo Start/Stop debbono essere nulli; se lo start non e' null e nemmeno stop
        ' va sempre generato l'errore.
        For i = 0 To FirstStopTime.Length - 1
            ' An overlap is tolerated only when the second band is closed, with both its start and
            ' stop at 00:00.
            If OnOffTime.Compare(FirstStopTime(i), SecondStartTime(i)) > 0 Then
                If SecondStartTime(i).IsNull() = False OrElse SecondStopTime(i).IsNull() = False Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    Public Shared Function IsNullBand(ByVal StartTime() As OnOffTime, ByVal StopTime() As OnOffTime) As Boolean
        Dim i As Integer
        Dim IsNull As Boolean = True

        ' True only if every start and stop is 00:00. Empty arrays return True.
        For i = 0 To StartTime.Length - 1
            If StartTime(i).Hours <> 0 Or StartTime(i).Minutes <> 0 Or StopTime(i).Hours <> 0 Or StopTime(i).Minutes <> 0 _
                Then IsNull = False
        Next
        Return IsNull
    End Function

    Public Sub New()
        Dim i As Integer

        ' Fills every slot, so a fresh Band holds no Nothing entries.
        For i = 0 To 6
            StartTime(i) = New OnOffTime()
            StopTime(i) = New OnOffTime()
        Next
    End Sub
End Class
