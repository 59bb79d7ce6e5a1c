Imports System.Threading

Namespace Common.Threading


    ''' <summary>
    ''' Thread basato su un Threading.Thread
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ThreadBase
        Protected ReadOnly Thread As Thread
        Protected mDone As Boolean
        Public Sub New()
            ' One thread per object. A Thread can be started only once, so a second Start throws
            ' ThreadStateException.
            Thread = New Thread(AddressOf Me.RunThread)
        End Sub
        Public Sub SetThreadName(ByVal name As String)
            ' Thread.Name can be set only once; a second call throws InvalidOperationException.
            Me.Thread.Name = name
        End Sub
        Public Sub Join()
            Me.Thread.Join()
        End Sub
        Public Overridable Sub Start()
            Me.Thread.Start()
        End Sub
        Public Overridable Sub RunThread()
            mDone = False
            OnThread()
            ' Stays False if OnThread throws, and is also False before the thread starts.
            mDone = True
        End Sub

        ''' <summary>
        ''' Inizio dell'esecuzione del Thread
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub OnThread()

        Public ReadOnly Property Done() As Boolean
            Get
                Return mDone
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Thread con tempo di Sleep period costante
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PollingThread
        Inherits CalvoRix.Common.Threading.ThreadBase
        Private mExit As Boolean
        ''' <summary>
        ''' Tempo di Sleep, in milliseconds
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly SleepTime As Int32

        Public Sub New(ByVal SleepTimeToAssign As Int32)
            SleepTime = SleepTimeToAssign
        End Sub

        ''' <summary>
        ''' SleepTime stays 0 here, so the loop sleeps 0 ms and polls again at once.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Overrides Sub OnThread()
            While True
                ' The flag is checked once per cycle, so after Stop the loop ends only when the
                ' current OnPolling and Sleep finish.
                If mExit Then Exit While
                OnPolling()
                System.Threading.Thread.Sleep(SleepTime)
            End While
        End Sub

        ''' <summary>
        ''' Compare la funzione OnThread
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub OnPolling()

        End Sub
        Public Sub [Stop]()
            ' Does not wait for the thread; call Join afterwards to wait for it to end.
            mExit = True
        End Sub

    End Class
End Namespace
