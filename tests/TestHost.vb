' What the tests do as a host process does: fill a queue's work queue and pump the form's timers.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A host's clsMsgQueue whose worker ticks every 10 ms, counting each event it raises.
''' </summary>
Public Class CountingHost
    Public ReadOnly Queue As New clsMsgQueue()
    Public Sent, Heartbeats, Timeouts, DiagRefreshes, InactiveSessions As Integer

    Public Sub New()
        AddHandler Queue.SendData, Sub() Sent += 1
        AddHandler Queue.Heartbeat, Sub() Heartbeats += 1
        AddHandler Queue.Timeout, Sub() Timeouts += 1
        AddHandler Queue.DiagRefresh, Sub() DiagRefreshes += 1
        AddHandler Queue.InactiveSession, Sub() InactiveSessions += 1
        Queue.WorkerTimer.Interval = 10
    End Sub
End Class

Module TestHost
    Public Function NewGUID() As String
        Return Guid.NewGuid().ToString("B")
    End Function

    ''' <summary>
    ''' Creates one message a name, linked in order, and makes the first the work queue's head. The
    ''' messages are returned so that their blocks stay open.
    ''' </summary>
    Public Function Enqueue(ByVal Queue As clsMsgQueue, ByVal Data() As Byte, ByVal ParamArray Names() As String) As List(Of clsMessage)
        Dim Messages As New List(Of clsMessage)
        For Each sName As String In Names
            Dim Msg As New clsMessage()
            Assert.Equal(0, Msg.Create(NewGUID()))
            Msg.Name = sName
            Msg.Data = Data
            Msg.HeadGUID = Queue.WorkQueueGUID
            Msg.NextMsgGUID = Queue.WorkQueueGUID
            If Messages.Count > 0 Then Messages(Messages.Count - 1).NextMsgGUID = Msg.szGUID
            Messages.Add(Msg)
        Next
        Slot(Queue.WorkQueueGUID).FirstMsgGUID = Messages(0).szGUID
        Return Messages
    End Function

    Public Function Slot(ByVal sGUID As String) As clsMessages
        Slot = New clsMessages()
        Assert.Equal(0, Slot.Load(sGUID))
    End Function

    ''' <summary>
    ''' Runs the form's timers until Done is true or Milliseconds pass; returns Done.
    ''' </summary>
    Public Function PumpUntil(ByVal Done As Func(Of Boolean), Optional ByVal Milliseconds As Integer = 3000) As Boolean
        Dim Watch = Diagnostics.Stopwatch.StartNew()
        Do Until Done() OrElse Watch.ElapsedMilliseconds > Milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return Done()
    End Function

    ''' <summary>
    ''' The VB error number that Action raises, or 0.
    ''' </summary>
    Public Function ErrorOf(ByVal Action As Action) As Integer
        Try
            Action()
        Catch
            Return Err.Number
        End Try
        Return 0
    End Function
End Module
