' A host's part: puts each command-line text into a new queue's work queue as a message, and prints
' each message the queue hands to SendData.

Module Program
    Private WithEvents m_Queue As clsMsgQueue
    Private m_iSent As Integer

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: MsgQ.Example.exe text [text ...]")
            Return 1
        End If

        m_Queue = New clsMsgQueue()

        ' The messages are kept until sent: a shared block lasts while a handle to it is open.
        Dim Messages As New List(Of clsMessage)
        For Each sText As String In args
            Dim Msg As New clsMessage()
            Msg.Create(Guid.NewGuid().ToString("B").ToUpper())
            Msg.Name = sText
            Msg.Data = Encoding.UTF8.GetBytes(sText)
            Msg.HeadGUID = m_Queue.WorkQueueGUID
            Msg.NextMsgGUID = m_Queue.WorkQueueGUID
            If Messages.Count > 0 Then Messages(Messages.Count - 1).NextMsgGUID = Msg.szGUID
            Messages.Add(Msg)
        Next

        Dim WorkQueue As New clsMessages()
        WorkQueue.Load(m_Queue.WorkQueueGUID)
        WorkQueue.FirstMsgGUID = Messages(0).szGUID

        Do While m_iSent < Messages.Count
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop

        m_Queue.UnloadQueue()
        Return 0
    End Function

    Private Sub m_Queue_SendData() Handles m_Queue.SendData
        Dim Current As New clsMessages()
        Current.Load(m_Queue.CurrentMsgGUID)
        Dim Msg As clsMessage = Current.FirstMsg

        Console.WriteLine("{0}: {1}", Msg.Name, String.Join(" ", If(CType(Msg.Data, Byte()), New Byte() {})))
        ' Frees the slot, so the queue moves the next message in.
        Current.FirstMsgGUID = m_Queue.CurrentMsgGUID
        m_iSent += 1
    End Sub
End Module
