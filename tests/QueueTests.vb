''' <summary>
''' Checks what a new clsMsgQueue sets up: three distinct empty blocks, the poll rate and warning
''' level written to the registry when they are absent, and the worker's interval taken from the
''' stored poll rate. It also checks how the worker moves messages: one at a time into the current
''' slot, with PanelEventWarning holding back every message but Keep Alive.
''' </summary>
Public Class QueueTests
    Private Const SETTINGS As String = "Software\Ixdalin\RPS"

    <Fact>
    Public Sub NewQueueHasThreeEmptyBlocksAndWritesMissingSettings()
        ' Deleting the settings first makes the queue write its defaults; False suppresses the
        ' error when the key is absent.
        Registry.LocalMachine.DeleteSubKeyTree(SETTINGS, False)
        Dim Queue As New clsMsgQueue()

        Dim GUIDs = {Queue.WorkQueueGUID, Queue.CurrentMsgGUID, Queue.LastSentMsgGUID}
        Assert.Equal(3, GUIDs.Distinct().Count())
        For Each sGUID In GUIDs
            Assert.Matches("^\{[0-9a-fA-F-]{36}\}$", sGUID)
            Assert.Null(Slot(sGUID).FirstMsg)
        Next
        Assert.Equal("500", Registry.LocalMachine.OpenSubKey(SETTINGS & "\Communications").GetValue("StandardPollRate"))
        Assert.Equal("5", Registry.LocalMachine.OpenSubKey(SETTINGS & "\Setup").GetValue("WarningLevel"))
        Assert.Equal(500, Queue.WorkerTimer.Interval)
        Queue.UnloadQueue()
    End Sub

    <Fact>
    Public Sub StoredPollRateIsTheWorkersInterval()
        Registry.LocalMachine.CreateSubKey(SETTINGS & "\Communications").SetValue("StandardPollRate", "250")
        Dim Queue As New clsMsgQueue()

        Assert.Equal(250, Queue.WorkerTimer.Interval)
        Queue.UnloadQueue()
        ' Removed so that the stored 250 does not reach queues made by later tests.
        Registry.LocalMachine.DeleteSubKeyTree(SETTINGS, False)
    End Sub

    <Fact>
    Public Sub MessageMovesToCurrentSlotAndNextWaitsUntilSlotIsFree()
        Dim Host As New CountingHost(), Queue = Host.Queue
        Dim Messages = Enqueue(Queue, {1, 2, 3}, "first", "second")

        Assert.True(PumpUntil(Function() Host.Sent = 1))
        Dim Current = Slot(Queue.CurrentMsgGUID)
        Assert.Equal("first", Current.FirstMsg.Name)
        Assert.Equal(New Byte() {1, 2, 3}, Current.FirstMsg.Data)
        ' The work queue's head has moved on to the second message.
        Assert.Equal(Messages(1).szGUID, Slot(Queue.WorkQueueGUID).FirstMsgGUID)

        ' While the slot still holds the first message, no second SendData comes within 200 ms.
        PumpUntil(Function() False, 200)
        Assert.Equal(1, Host.Sent)
        Current.FirstMsgGUID = Queue.CurrentMsgGUID
        Assert.True(PumpUntil(Function() Host.Sent = 2))
        Assert.Equal("second", Current.FirstMsg.Name)
        ' The last message's NextMsgGUID is the work queue's own GUID, so the work queue is left
        ' empty.
        Assert.Null(Slot(Queue.WorkQueueGUID).FirstMsg)
        Queue.UnloadQueue()
    End Sub

    <Fact>
    Public Sub PanelEventWarningLetsOnlyKeepAlivePass()
        Dim Host As New CountingHost(), Queue = Host.Queue
        Queue.PanelEventWarning = True
        Dim Messages = Enqueue(Queue, {1}, "Keep Alive", "Status")

        Assert.True(PumpUntil(Function() Host.Sent = 1))
        ' Freeing the slot shows that Status is held back by the flag, not by a busy slot.
        Slot(Queue.CurrentMsgGUID).FirstMsgGUID = Queue.CurrentMsgGUID
        PumpUntil(Function() False, 200)
        Assert.Equal(1, Host.Sent)

        Queue.PanelEventWarning = False
        Assert.True(PumpUntil(Function() Host.Sent = 2))
        Assert.Equal("Status", Slot(Queue.CurrentMsgGUID).FirstMsg.Name)
        GC.KeepAlive(Messages)
        Queue.UnloadQueue()
    End Sub
End Class
