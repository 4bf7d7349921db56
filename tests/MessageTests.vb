''' <summary>
''' Checks clsMessage and clsMessages blocks on their own, through the VB error numbers and return
''' codes they give. The codes are 13 before Create or Load, 160 for a name that is not a
''' 38-character braced GUID, 5 for a field past its room, and 183 when Create joins an existing
''' block. The tests also check the links NextMessage follows, that finalizing a message frees its
''' block, and that errors reach Comm.err.
''' </summary>
Public Class MessageTests
    Public Sub New()
        ' The host's first clsMsgQueue does this; the blocks log their errors through gErrObj.
        InitApplicationVariables()
    End Sub

    <Fact>
    Public Sub FieldsRaise13BeforeCreateOrLoad()
        Dim Msg As New clsMessage()
        Assert.Equal(13, ErrorOf(Sub() Msg.Name = "x"))
        Assert.Equal(13, ErrorOf(Sub() Msg.Data.ToString()))
        Assert.Equal(13, ErrorOf(Sub() Msg.NextMsgGUID.ToString()))
        Assert.Equal(13, ErrorOf(Sub() Call New clsMessages().FirstMsgGUID.ToString()))
    End Sub

    <Fact>
    Public Sub NamesNot38LongGive160()
        Assert.Equal(160, New clsMessage().Create("{short}"))
        Assert.Equal(160, New clsMessage().Load("{short}"))
        ' A braced GUID is 38 characters, so the added space makes 39.
        Assert.Equal(160, New clsMessages().Create(NewGUID() & " "))
        Dim Queue As New clsMessages()
        Assert.Equal(0, Queue.Create(NewGUID()))
        Assert.Equal(160, ErrorOf(Sub() Queue.FirstMsgGUID = "{short}"))
    End Sub

    <Fact>
    Public Sub FieldsPastTheirRoomRaise5()
        Dim Msg As New clsMessage()
        Assert.Equal(0, Msg.Create(NewGUID()))
        Msg.Priority = 7
        Msg.OwnerGUID = Msg.szGUID
        ' Name and OwnerName hold 50 characters and Data 256 bytes, so one more raises 5.
        Assert.Equal(5, ErrorOf(Sub() Msg.Name = New String("n"c, 51)))
        Assert.Equal(5, ErrorOf(Sub() Msg.OwnerName = New String("o"c, 51)))
        Assert.Equal(5, ErrorOf(Sub() Msg.Data = New Byte(256) {}))

        ' A full field ends where the next one begins.
        Msg.Name = New String("n"c, 50)
        Msg.OwnerName = New String("o"c, 50)
        Msg.Data = New Byte(255) {}
        Assert.Equal(7, Msg.Priority)
        Assert.Equal(New String("o"c, 50), Msg.OwnerName)
        Assert.Equal(Msg.szGUID, Msg.OwnerGUID)
    End Sub

    <Fact>
    Public Sub CreateOfAnExistingQueueJoinsItWith183()
        Dim sGUID = NewGUID(), sOther = NewGUID()
        Dim First As New clsMessages()
        Assert.Equal(0, First.Create(sGUID))
        Assert.Equal(sGUID, First.FirstMsgGUID)
        First.FirstMsgGUID = sOther

        Dim Second As New clsMessages()
        ' 183 still leaves a working handle: Second reads the head that First stored.
        Assert.Equal(183, Second.Create(sGUID))
        Assert.Equal(sOther, Second.FirstMsgGUID)
    End Sub

    <Fact>
    Public Sub UnknownNamesFailToLoad()
        Assert.NotEqual(0, New clsMessage().Load(NewGUID()))
        Assert.NotEqual(0, New clsMessages().Load(NewGUID()))

        Dim Queue As New clsMessages()
        Assert.Equal(0, Queue.Create(NewGUID()))
        Queue.FirstMsgGUID = NewGUID()
        ' A head that names no block gives Nothing rather than raising.
        Assert.Null(Queue.FirstMsg)
    End Sub

    <Fact>
    Public Sub NextMessageStopsAtHeadGUID()
        Dim sHead = NewGUID()
        Dim A As New clsMessage(), B As New clsMessage()
        Assert.Equal(0, A.Create(NewGUID()))
        Assert.Equal(0, B.Create(NewGUID()))
        A.HeadGUID = sHead
        B.HeadGUID = sHead
        A.NextMsgGUID = B.szGUID
        B.NextMsgGUID = sHead

        Assert.Equal(B.szGUID, A.NextMessage.szGUID)
        ' B's next is the head GUID, which ends the chain.
        Assert.Null(B.NextMessage)
    End Sub

    <Fact>
    Public Sub FinalizingAMessageReleasesItsBlock()
        Dim Msg As New clsMessage()
        Dim sGUID = NewGUID()
        Assert.Equal(0, Msg.Create(sGUID))
        Msg.CallFinalizeMethod()
        ' Once the only handle is released, the block no longer exists to load.
        Assert.NotEqual(0, New clsMessage().Load(sGUID))
    End Sub

    <Fact>
    Public Sub ErrorsReachCommErr()
        ' Only the text this test appends is checked; a missing file counts as length 0.
        Dim lBefore = If(IO.File.Exists("Comm.err"), New IO.FileInfo("Comm.err").Length, 0)
        Assert.Equal(160, New clsMessage().Create("{short}"))

        Dim sAdded = IO.File.ReadAllText("Comm.err").Substring(CInt(lBefore))
        Assert.StartsWith("[COMM] ", sAdded)
        ' The stub writes the module, procedure, number and level in this order, and only at or
        ' above WarningLevel.
        Assert.Contains("clsMessage Create() error 160 level 5", sAdded)
    End Sub
End Class
