''' <summary>
''' Checks the events a clsMsgQueue raises from its heartbeat, timeout, diagnostic-refresh and
''' inactivity timers, and how Disconnecting, Unattended and PanelEventWarning silence them. The
''' tests start the timers themselves at 10 ms and count events through CountingHost while PumpUntil
''' runs the message loop. A message placed in the last-sent slot stands for one the host has just
''' sent, and its Auto flag decides whether InactiveSession follows.
''' </summary>
Public Class SessionTests
    ''' <summary>
    ''' Late-bound, so any of the queue's timers can be passed in; each is set to tick every 10 ms
    ''' and then started.
    ''' </summary>
    Private Shared Sub Start(ByVal Timer As Object)
        Timer.Interval = 10
        Timer.Enabled = True
    End Sub

    Private Shared Sub StartAll(ByVal Queue As clsMsgQueue)
        Start(Queue.HeartbeatTimer)
        Start(Queue.TimeoutTimer)
        Start(Queue.DiagRefreshTimer)
    End Sub

    ''' <summary>
    ''' Puts a new message, Auto or not, into the queue's last-sent slot, as the host does after
    ''' sending it.
    ''' </summary>
    Private Shared Function PutLastSent(ByVal Queue As clsMsgQueue, ByVal bAuto As Boolean) As clsMessage
        Dim Msg As New clsMessage()
        Assert.Equal(0, Msg.Create(NewGUID()))
        Msg.Auto_Renamed = bAuto
        Slot(Queue.LastSentMsgGUID).FirstMsgGUID = Msg.szGUID
        Return Msg
    End Function

    <Fact>
    Public Sub HeartbeatOnlyWhileTheCurrentSlotIsFree()
        Dim Host As New CountingHost()
        Start(Host.Queue.HeartbeatTimer)
        Assert.True(PumpUntil(Function() Host.Heartbeats > 0))

        Dim Messages = Enqueue(Host.Queue, {1}, "busy")
        Assert.True(PumpUntil(Function() Host.Sent = 1))
        ' Counting starts again once the slot holds the unfreed message; no heartbeat may come
        ' while it stays busy.
        Host.Heartbeats = 0
        PumpUntil(Function() False, 200)
        Assert.Equal(0, Host.Heartbeats)
        GC.KeepAlive(Messages)
        Host.Queue.UnloadQueue()
    End Sub

    <Fact>
    Public Sub TimeoutIsRaisedOnce()
        Dim Host As New CountingHost()
        Start(Host.Queue.TimeoutTimer)
        PumpUntil(Function() False, 200)
        ' Ten-millisecond ticks over 200 ms would give many timeouts if the timer stayed on, so
        ' the test expects exactly one and a disabled timer.
        Assert.Equal(1, Host.Timeouts)
        Assert.False(Host.Queue.TimeoutTimer.Enabled)
        Host.Queue.UnloadQueue()
    End Sub

    ''' <summary>
    ''' Starts the three timers with a flag set and returns what Heartbeat, Timeout and DiagRefresh
    ''' counted in 200 ms; then clears the flag, starts them again and checks that all three come.
    ''' </summary>
    Private Shared Function RaisedWith(ByVal SetFlag As Action(Of clsMsgQueue, Boolean)) As Integer()
        Dim Host As New CountingHost()
        SetFlag(Host.Queue, True)
        StartAll(Host.Queue)
        PumpUntil(Function() False, 200)
        Dim Counts = {Host.Heartbeats, Host.Timeouts, Host.DiagRefreshes}

        SetFlag(Host.Queue, False)
        StartAll(Host.Queue)
        ' And rather than AndAlso: all three counts are read on each pass, and all of them must
        ' have grown.
        Assert.True(PumpUntil(Function() Host.Heartbeats > Counts(0) And Host.Timeouts > Counts(1) And Host.DiagRefreshes > Counts(2)))
        Host.Queue.UnloadQueue()
        Return Counts
    End Function

    <Fact>
    Public Sub DisconnectingSilencesHeartbeatTimeoutAndDiagRefresh()
        Assert.Equal({0, 0, 0}, RaisedWith(Sub(Queue, bValue) Queue.Disconnecting = bValue))
    End Sub

    <Fact>
    Public Sub UnattendedSilencesHeartbeatAndDiagRefreshButNotTimeout()
        ' Timeout counts 1, not more, because it stops its own timer, as TimeoutIsRaisedOnce
        ' shows.
        Assert.Equal({0, 1, 0}, RaisedWith(Sub(Queue, bValue) Queue.Unattended = bValue))
    End Sub

    <Fact>
    Public Sub PanelEventWarningSilencesDiagRefreshAndInactivity()
        Dim Host As New CountingHost()
        Host.Queue.PanelEventWarning = True
        Host.Queue.InactivityTimeout = 1
        Dim Auto = PutLastSent(Host.Queue, True)
        Start(Host.Queue.DiagRefreshTimer)
        Start(Host.Queue.HeartbeatTimer)
        PumpUntil(Function() False, 200)
        Assert.Equal({0, 0}, {Host.DiagRefreshes, Host.InactiveSessions})
        ' The heartbeat keeps coming, which proves the timers ran while the other two events
        ' stayed silent.
        Assert.NotEqual(0, Host.Heartbeats)

        Host.Queue.PanelEventWarning = False
        ' The Auto message is still in the last-sent slot, so clearing the flag lets
        ' InactiveSession through.
        Assert.True(PumpUntil(Function() Host.DiagRefreshes > 0 And Host.InactiveSessions = 1))
        GC.KeepAlive(Auto)
        Host.Queue.UnloadQueue()
    End Sub

    <Fact>
    Public Sub InactiveSessionFollowsAnAutoMessageOnceATimeoutPasses()
        Dim Host As New CountingHost()
        Host.Queue.InactivityTimeout = 1
        ' A new message that is not Auto re-arms the countdown instead of raising.
        Dim Sent = PutLastSent(Host.Queue, False)
        PumpUntil(Function() False, 300)
        Dim Auto = PutLastSent(Host.Queue, True)
        ' Within 300 ms of the Auto message, nothing has been raised yet.
        PumpUntil(Function() False, 300)
        Assert.Equal(0, Host.InactiveSessions)

        Assert.True(PumpUntil(Function() Host.InactiveSessions = 1))
        ' Once raised, InactiveSession is not repeated until the host calls InactivityComplete.
        PumpUntil(Function() False, 300)
        Assert.Equal(1, Host.InactiveSessions)

        Host.Queue.InactivityComplete()
        ' InactivityComplete starts a fresh wait rather than raising at once: nothing comes for
        ' 500 ms, then a second event follows.
        PumpUntil(Function() False, 500)
        Assert.Equal(1, Host.InactiveSessions)
        Assert.True(PumpUntil(Function() Host.InactiveSessions = 2))
        GC.KeepAlive({Sent, Auto})
        Host.Queue.UnloadQueue()
    End Sub

    <Fact>
    Public Sub NothingIsRaisedAfterUnloadQueue()
        Dim Host As New CountingHost()
        Host.Queue.InactivityTimeout = 1
        Dim Auto = PutLastSent(Host.Queue, True)
        Dim Messages = Enqueue(Host.Queue, {1}, "late")
        StartAll(Host.Queue)

        ' Unloading right after starting every timer and queuing a message must stop all five
        ' events, SendData included.
        Host.Queue.UnloadQueue()
        PumpUntil(Function() False, 300)
        Assert.Equal({0, 0, 0, 0, 0}, {Host.Sent, Host.Heartbeats, Host.Timeouts, Host.DiagRefreshes, Host.InactiveSessions})
        GC.KeepAlive({Auto, Messages})
    End Sub
End Class
