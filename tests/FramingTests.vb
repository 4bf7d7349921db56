''' <summary>
''' Checks the frame a networked queue leaves in the current slot: a CRC over all but the last two
''' bytes, an XOR mask from byte 14 on, and two hash bytes at 18 and 19. It also checks the form's
''' HashAlgo, HiByte, LoByte and Rand helpers. Each test sends a 24-byte payload through a
''' CountingHost and undoes the mask itself. The keys, passcode and bIsNetwork are shared fields on
''' frmMsgQueue, so each test sets them in the constructor and Dispose clears bIsNetwork for the
''' other test classes.
''' </summary>
Public Class FramingTests
    Implements IDisposable

    Private Const TID As Byte = 9
    Private ReadOnly m_Form As New frmMsgQueue()

    ''' <summary>
    ''' xUnit builds a new instance for every test, so keys that a test changes, as
    ''' HashAlgoFormsAndReduction does, are set back here before the next one.
    ''' </summary>
    Public Sub New()
        frmMsgQueue.key1 = 5
        frmMsgQueue.key2 = 7
        frmMsgQueue.statKey = 3
        frmMsgQueue.Passcode = "12AB"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frmMsgQueue.bIsNetwork = False
        m_Form.Dispose()
    End Sub

    ''' <summary>
    ''' Sends Payload through a networked queue and returns the bytes SendData finds in the slot.
    ''' </summary>
    Private Function SendFramed(ByVal Payload() As Byte) As Byte()
        frmMsgQueue.bIsNetwork = True
        Dim Host As New CountingHost()
        Dim Messages = Enqueue(Host.Queue, Payload, "framed")
        Assert.True(PumpUntil(Function() Host.Sent = 1))
        SendFramed = Slot(Host.Queue.CurrentMsgGUID).FirstMsg.Data
        Host.Queue.UnloadQueue()
        ' Keeps the message blocks open until the frame has been read from the slot.
        GC.KeepAlive(Messages)
    End Function

    Private Shared Function Payload(ByVal bySpec As Byte) As Byte()
        Dim Data = Enumerable.Range(&H40, 24).Select(Function(i) CByte(i)).ToArray()
        Data(13) = TID
        Data(14) = bySpec
        Return Data
    End Function

    ''' <summary>
    ''' Undoes the XOR with (TID + the passcode's last two hex digits) from byte 14 to the third-last.
    ''' </summary>
    Private Shared Function Unmasked(ByVal Frame() As Byte) As Byte()
        Dim Plain = CType(Frame.Clone(), Byte())
        For i = 14 To Frame.Length - 3
            ' With TID 9 and the passcode's AB, every byte in range is XORed with (9 + &HAB) And
            ' &HFF = &HB4.
            Plain(i) = Frame(i) Xor CByte((TID + &HAB) And &HFF)
        Next
        Return Plain
    End Function

    <Fact>
    Public Sub SentMessageIsHashedMaskedAndChecksummed()
        Dim Sent = Payload(1)
        Dim Frame = SendFramed(Sent)

        Dim Crc = m_Form.Calc_crc16(Frame.Take(Frame.Length - 2).ToArray())
        Assert.Equal({m_Form.HiByte(Crc), m_Form.LoByte(Crc)}, Frame.Skip(Frame.Length - 2))
        Dim Plain = Unmasked(Frame)
        Assert.Equal(Sent.Take(18), Plain.Take(18))
        ' Bytes 18 and 19 hold the same values that HashAlgoFormsAndReduction expects from
        ' HashAlgo with the payload length 24 and TID, for forms 1 and 2.
        Assert.Equal({CByte(16), CByte(46)}, Plain.Skip(18).Take(2))
        Assert.Equal(Sent.Skip(20).Take(2), Plain.Skip(20).Take(2))
    End Sub

    <Fact>
    Public Sub PollSpecV0KeepsItsHeaderBytes()
        Dim Sent = Payload(&H3F)
        Dim Plain = Unmasked(SendFramed(Sent))
        ' With spec &H3F, bytes 18 and 19 come back as sent, where spec 1 replaces them.
        Assert.Equal(Sent.Take(22), Plain.Take(22))
    End Sub

    <Fact>
    Public Sub HashAlgoFormsAndReduction()
        Assert.Equal(16, m_Form.HashAlgo(24, TID, 1))
        Assert.Equal(46, m_Form.HashAlgo(24, TID, 2))
        frmMsgQueue.key1 = 200
        frmMsgQueue.key2 = 100
        frmMsgQueue.statKey = 250
        Assert.Equal(164, m_Form.HashAlgo(10, 20, 1))
    End Sub

    <Fact>
    Public Sub ByteHelpers()
        Assert.Equal(&H12, m_Form.HiByte(&H1234))
        Assert.Equal(&H34, m_Form.LoByte(&H1234))
        For i = 1 To 200
            Assert.InRange(m_Form.Rand(3, 5), 3, 5)
        Next
    End Sub
End Class
