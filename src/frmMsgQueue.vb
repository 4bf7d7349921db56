Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' Owns three GUID-keyed message lists (pending work, message in progress, last sent) and a set of
''' timers that poll them, passing each step back to Parent_Renamed as a raised event. tmrWorker
''' moves one message at a time from the work list to the current list, and on network links it
''' rewrites the frame before sending. The other timers raise heartbeat, timeout and diagnostic
''' events. The Disconnecting, Unattended and PanelEventWarning flags suppress those events.
''' </summary>
Public Class frmMsgQueue
    Inherits System.Windows.Forms.Form

    '‘REVISION HISTORY
    '‘Revision 1.0.4 29 August 2005
    '‘      Added function HiByte() for comm sequencing improvements

    Private Const mcMODULE_NAME As String = "frmMsgQueue"
    ''' <summary>
    ''' Set by the Closed handler; tmrWorker checks it after each pass and closes the form when it
    ''' is set.
    ''' </summary>
    Private m_bUnload As Boolean
    ''' <summary>
    ''' Deadline for the inactivity check, pushed out by m_iInactivityTimeout seconds each time a
    ''' new non-automatic message is seen or InactivityComplete is called.
    ''' </summary>
    Private m_dDisconnectTime As Date
    ''' <summary>
    ''' Set once RaiseInactiveSession fires, so the event fires only once; only InactivityComplete
    ''' clears it and re-arms the check.
    ''' </summary>
    Private m_bInactivityInProgress As Boolean
    Private m_bPanelEventWarning As Boolean
    Private m_bDisconnecting As Boolean
    Private m_bUnattended As Boolean
    ''' <summary>
    ''' Timeout in seconds; zero turns the inactivity check off completely.
    ''' </summary>
    Private m_iInactivityTimeout As Short
    ''' <summary>
    ''' Pending messages; tmrWorker takes its first entry only while m_CurrentMsg is empty, so at
    ''' most one message is in progress at a time.
    ''' </summary>
    Private m_WorkQueue As clsMessages
    Private m_CurrentMsg As clsMessages
    Private m_LastSentMsg As clsMessages
    Public WorkQueueGUID As String
    Public CurrentMsgGUID As String
    Public LastSentMsgGUID As String
    ''' <summary>
    ''' Receiver of every Raise... call; the timer handlers do nothing while it is Nothing.
    ''' </summary>
    Public Parent_Renamed As clsMsgQueue

    Private Declare Function CoCreateGuid Lib "OLE32.DLL" (ByRef pguid As GUID) As Integer
    Private Declare Function StringFromGUID2 Lib "OLE32.DLL" (ByRef pguid As GUID, ByVal lpsz As IntPtr, ByVal cbMax As Integer) As Integer
    ''' <summary>
    ''' HashAlgo does late-bound arithmetic on key1, key2 and statKey, so they must hold numeric
    ''' values before a network frame that is not marked &amp;H3F is built.
    ''' </summary>
    Public Shared key1 As New System.Object
    Public Shared key2 As New System.Object
    Public Shared statKey As New System.Object
    ''' <summary>
    ''' When True, tmrWorker rewrites each dequeued frame (header bytes, XOR and CRC trailer) before
    ''' raising RaiseSendData.
    ''' </summary>
    Public Shared bIsNetwork As Boolean = False
    <System.Runtime.InteropServices.DllImport("Qpro32.dll", EntryPoint:="ShiftLR", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Public Shared Function ShiftLR(ByVal Value As Integer, ByVal numbits As Integer) As Integer
    End Function
    ''' <summary>
    ''' Only the last two characters are used, read as hexadecimal; for example, a Passcode ending
    ''' in "1A" gives PassKey 26.
    ''' </summary>
    Public Shared Passcode As String
    Public Sub frmMsgQueue_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo PROC_ERR

        Dim tmpFont As New RPSFont.clsFont
        Dim Status As Integer

        tmpFont.SetFont(Me.Controls)

        ' Centres the form on the primary screen by converting to twips and back;
        ' BoundsSpecified.Location leaves the size unchanged.
        SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, System.Windows.Forms.BoundsSpecified.Location)

        m_WorkQueue = New clsMessages
        m_CurrentMsg = New clsMessages
        m_LastSentMsg = New clsMessages

        ' Each list gets a fresh braced GUID. Any nonzero status jumps to PROC_ERR, which logs the
        ' error and exits before tmrWorker is started, so no polling happens.
        Status = GetGUID(WorkQueueGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = GetGUID(CurrentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = GetGUID(LastSentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_WorkQueue.Create(WorkQueueGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_CurrentMsg.Create(CurrentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_LastSentMsg.Create(LastSentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        ' The worker starts only after all three lists exist, because every tick dereferences
        ' them.
        tmrWorker.Interval = gStandardPollRate
        tmrWorker.Enabled = True

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "Form_Load()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub
    Private Sub frmMsgQueue_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        On Error Resume Next

        ' tmrWorker's PROC_EXIT reads this flag and calls Close itself.
        m_bUnload = True

        tmrTimeOut.Enabled = False
        tmrWorker.Enabled = False
        tmrHeartBeat.Enabled = False
        tmrDiagRefresh.Enabled = False

        m_WorkQueue = Nothing
        m_CurrentMsg = Nothing
        m_LastSentMsg = Nothing
        Parent_Renamed = Nothing
    End Sub
    Private Sub tmrDiagRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDiagRefresh.Tick
        On Error GoTo PROC_ERR

        ' Diagnostic refreshes are held back while disconnecting, unattended or under a panel
        ' event warning.
        If Not m_bDisconnecting And Not m_bUnattended And Not m_bPanelEventWarning Then
            If Not Parent_Renamed Is Nothing Then
                Parent_Renamed.RaiseDiagRefresh()
            End If
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "tmrDiagRefresh_Timer()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub

    Private Sub tmrHeartBeat_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHeartBeat.Tick
        On Error GoTo PROC_ERR

        Dim Msg As clsMessage

        ' A heartbeat is raised only while the current list is empty, so heartbeats never go out
        ' while a message is in progress.
        If Not m_bDisconnecting And Not m_bUnattended Then
            If Not Parent_Renamed Is Nothing Then
                Msg = m_CurrentMsg.FirstMsg
                If Not Msg Is Nothing Then
                    'Do not send heartbeats on top of the message in process
                Else
                    Parent_Renamed.RaiseHeartbeat()
                End If
            End If
        End If

PROC_EXIT:
        On Error Resume Next
        Msg = Nothing
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "tmrHeartBeat_Timer()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub
    Private Sub tmrTimeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick
        On Error GoTo PROC_ERR

        ' One-shot: the timer turns itself off so RaiseTimeout fires once each time it is enabled.
        tmrTimeOut.Enabled = False

        If Not m_bDisconnecting Then
            If Not Parent_Renamed Is Nothing Then
                Parent_Renamed.RaiseTimeout()
            End If
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "tmrTimeOut_Timer()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub

    Private Sub tmrWorker_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrWorker.Tick
        On Error GoTo PROC_ERR

        ' Keeps the GUID of the last non-automatic sent message across ticks, so the inactivity
        ' deadline is reset only when that message changes.
        Static lastGUID As String
        Dim NextMsg As clsMessage
        Dim CurrMsg As clsMessage
        Dim LastMsg As clsMessage
        Dim iMsg, R, Lo, Q As Byte
        Dim Len_Renamed, PassKey As Short
        Dim Checksum As Integer
        Dim temp, i As Integer
        Dim vData_Spec As Byte
        Dim frame_data() As Byte

        ' Keeps ticks from stacking up while a pass runs; PROC_EXIT turns the timer back on.
        tmrWorker.Enabled = False 'Disable within this routine only

        ' Returns before PROC_EXIT, so on this path the timer stays off and polling stops.
        If Parent_Renamed Is Nothing Then
            Exit Sub
        End If

        'Perform Inactivity Timeout if No Warnings or Disconnecting
        If Not m_bInactivityInProgress And Not m_bDisconnecting And Not m_bUnattended And Not m_bPanelEventWarning Then
            'Idle panel body
            If m_iInactivityTimeout Then

                If Not m_LastSentMsg Is Nothing Then
                    LastMsg = m_LastSentMsg.FirstMsg

                    If Not LastMsg Is Nothing Then
                        ' Automatic messages do not count as activity: they only check the
                        ' deadline, while a new non-automatic message restarts the countdown.
                        If LastMsg.Auto_Renamed Then
                            If Date.Now >= m_dDisconnectTime Then
                                'Disconnect after 'm_iInactivityTimeout' seconds
                                m_bInactivityInProgress = True
                                Parent_Renamed.RaiseInactiveSession()
                            End If
                        Else
                            If lastGUID <> LastMsg.szGUID Then
                                lastGUID = LastMsg.szGUID

                                'Retrigger inactivity if a message was sent
                                m_dDisconnectTime = Date.Now.AddSeconds(m_iInactivityTimeout)
                            End If
                        End If

                        'UPGRADE_NOTE: Object LastMsg may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                        LastMsg = Nothing
                    End If
                End If
            End If
        End If


        If Not m_WorkQueue Is Nothing Then
            NextMsg = m_WorkQueue.FirstMsg
        End If

        If Not m_CurrentMsg Is Nothing Then
            CurrMsg = m_CurrentMsg.FirstMsg
        End If

        ' Dequeues only when work is pending and nothing is in progress. Under a panel event
        ' warning, only a message named "Keep Alive" may pass.
        If Not NextMsg Is Nothing And CurrMsg Is Nothing Then
            If (m_bPanelEventWarning And NextMsg.Name = "Keep Alive") Or Not m_bPanelEventWarning Then
                'Get message from the workqueue
                m_WorkQueue.FirstMsgGUID = NextMsg.NextMsgGUID
                NextMsg.NextMsgGUID = CurrentMsgGUID
                NextMsg.HeadGUID = CurrentMsgGUID
                m_CurrentMsg.FirstMsgGUID = NextMsg.szGUID

                If bIsNetwork Then

                    ' frame_data matches the message length. Each stage writes into it and assigns
                    ' the whole array back to Data.
                    ReDim frame_data(UBound(m_CurrentMsg.FirstMsg.Data))

                    iMsg = m_CurrentMsg.FirstMsg.Data(13)
                    ' Len_Renamed is the low byte of the total length (300 bytes gives 44). Q
                    ' holds the full length and is the base for the trailer positions.
                    Len_Renamed = LoByte(UBound(m_CurrentMsg.FirstMsg.Data) + 1)
                    Q = UBound(m_CurrentMsg.FirstMsg.Data) + 1

                    If m_CurrentMsg.FirstMsg.Data(14) = &H3F Then ' if the poll spec v0, do not encrypt header

                    Else

                        If Not key1 Is Nothing Then

                            For i = 0 To UBound(m_CurrentMsg.FirstMsg.Data)
                                frame_data(i) = m_CurrentMsg.FirstMsg.Data(i)
                            Next i

                            ' Bytes 18 and 19 are overwritten with HashAlgo results, mode 1 and
                            ' mode 2, computed from the length byte and the byte at index 13.
                            frame_data(18) = HashAlgo(Len_Renamed, iMsg, 1)
                            frame_data(19) = HashAlgo(Len_Renamed, iMsg, 2)

                            m_CurrentMsg.FirstMsg.Data = frame_data

                        End If

                    End If

                    ' R becomes the XOR byte: (byte 13 + PassKey) masked to 8 bits. For example,
                    ' 250 + 26 = 276, which masks to 20.
                    PassKey = CShort(Val("&H" & Microsoft.VisualBasic.Right(Passcode, 2)))
                    'At the end of the next line And &HFF was added for byte overflow control and a TID that counter went negative.
                    R = CByte((iMsg + PassKey) And &HFF)

                    ' Spec_Data spans indices 0 to Q-3, which is everything except the two trailer
                    ' bytes; a 30-byte frame gives 28 bytes, indices 0 to 27.
                    Dim Spec_Data As Byte() = New Byte(Q - 3) {}

                    For i = 0 To UBound(m_CurrentMsg.FirstMsg.Data)
                        frame_data(i) = m_CurrentMsg.FirstMsg.Data(i)
                    Next

                    ' XORs bytes 14 through Q-3 with R (14 to 27 in the 30-byte example); bytes 0
                    ' to 13 and the trailer are left unchanged.
                    For temp = 14 To UBound(Spec_Data)
                        vData_Spec = CByte(m_CurrentMsg.FirstMsg.Data(temp) Xor R)
                        frame_data(temp) = vData_Spec
                    Next

                    m_CurrentMsg.FirstMsg.Data = frame_data

                    For temp = 0 To UBound(Spec_Data)
                        Spec_Data(temp) = m_CurrentMsg.FirstMsg.Data(temp)
                    Next

                    ' The CRC covers the bytes after the XOR step, because Spec_Data is filled
                    ' from the already updated Data.
                    Checksum = Calc_crc16(Spec_Data)

                    ' R is reused here for the CRC high byte. High then low are written into the
                    ' last two bytes (28 and 29 in the example).
                    R = HiByte(Checksum)
                    Lo = LoByte(Checksum)

                    For i = 0 To UBound(m_CurrentMsg.FirstMsg.Data)
                        frame_data(i) = m_CurrentMsg.FirstMsg.Data(i)
                    Next

                    frame_data(Q - 2) = R
                    frame_data(Q - 1) = Lo

                    m_CurrentMsg.FirstMsg.Data = frame_data

                End If

                'Roll with the current message
                Parent_Renamed.RaiseSendData()

            End If
        End If

PROC_EXIT:
        On Error Resume Next
        NextMsg = Nothing
        CurrMsg = Nothing
        LastMsg = Nothing
        ' Runs on success and after any logged error, so a single failure does not stop polling.
        tmrWorker.Enabled = True

        If m_bUnload Then
            Me.Close()
        End If
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "tmrWorker_Timer()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume

    End Sub
    ''' <summary>
    ''' The four write-only flags below are read only by the timer handlers; each takes effect on
    ''' the next tick.
    ''' </summary>
    Public WriteOnly Property Disconnecting() As Boolean
        Set(ByVal Value As Boolean)

            m_bDisconnecting = Value

        End Set
    End Property

    Public WriteOnly Property InactivityTimeout() As Short
        Set(ByVal Value As Short)

            m_iInactivityTimeout = Value

        End Set
    End Property

    Public WriteOnly Property PanelEventWarning() As Boolean
        Set(ByVal Value As Boolean)

            m_bPanelEventWarning = Value

        End Set
    End Property

    Public WriteOnly Property Unattended() As Boolean
        Set(ByVal Value As Boolean)

            m_bUnattended = Value

        End Set
    End Property

    ''' <summary>
    ''' Must be called after handling RaiseInactiveSession: it clears the in-progress flag and
    ''' starts a new countdown of m_iInactivityTimeout seconds.
    ''' </summary>
    Public Sub InactivityComplete()
        On Error GoTo PROC_ERR

        m_bInactivityInProgress = False
        m_dDisconnectTime = Date.Now.AddSeconds(m_iInactivityTimeout)

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "InactivityComplete()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub

    ''' <summary>
    ''' Returns SUCCESS with a 38-character braced GUID in szNewGUID, or the error number if
    ''' creation failed.
    ''' </summary>
    Private Function GetGUID(ByRef szNewGUID As String) As Integer
        On Error GoTo PROC_ERR

        Dim Status As Integer

        Status = 1
        szNewGUID = System.Guid.NewGuid.ToString("B")

        Status = SUCCESS

PROC_EXIT:
        On Error Resume Next
        GetGUID = Status
        Exit Function
PROC_ERR:
        Status = Err.Number

        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "GetGUID()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        Resume PROC_EXIT
        Resume

    End Function

    ''' <summary>
    ''' Pins a 38-character buffer so StringFromGUID2 can write into it at a fixed address, then
    ''' frees the handle before copying the result out. pguid must have had Initialize called.
    ''' </summary>
    Private Function GuidString(ByRef pguid As GUID, ByRef szGUID As String) As Integer
        On Error GoTo PROC_ERR

        Dim szTemp As String
        Dim Status As Integer
        Dim pszTemp As System.IntPtr
        Dim GCH1 As System.Runtime.InteropServices.GCHandle

        szTemp = New String(Chr(0), 38)

        GCH1 = System.Runtime.InteropServices.GCHandle.Alloc(szTemp, System.Runtime.InteropServices.GCHandleType.Pinned)
        pszTemp = GCH1.AddrOfPinnedObject
        Status = StringFromGUID2(pguid, pszTemp, 39)
        GCH1.Free()
        szGUID = szTemp

        Status = SUCCESS

PROC_EXIT:
        On Error Resume Next
        GuidString = Status
        Exit Function
PROC_ERR:
        Status = Err.Number
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "GuidString()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        Resume PROC_EXIT
        Resume

    End Function
    ''' <summary>
    ''' Mode 1 mixes (key1 + length) XOR (key2 + tid); any other cal mixes (key1 XOR tid) + (key2
    ''' XOR length). Both then add statKey. The loop then subtracts 256 until the value fits, so 600
    ''' becomes 344 and then 88.
    ''' </summary>
    Public Function HashAlgo(ByVal length As Object, ByVal tid As Object, ByVal cal As Short) As Byte
        Dim hash As Object

        If cal = 1 Then
            hash = ((key1 + length) Xor (key2 + tid)) + statKey
        Else
            hash = ((key1 Xor tid) + (key2 Xor length)) + statKey
        End If

        Do While hash > &HFF
            hash = hash - 256
        Loop

        HashAlgo = hash
    End Function

    ''' <summary>
    ''' Keeps bits 0 to 7; &amp;H1234 gives &amp;H34.
    ''' </summary>
    Public Function LoByte(ByVal lNum As Integer) As Byte
        On Error GoTo PROC_ERR

        LoByte = lNum And &HFF
PROC_EXIT:
        On Error Resume Next
        Exit Function
PROC_ERR:
        gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , mcMODULE_NAME, "LoByte()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        Resume PROC_EXIT
        Resume
    End Function

    ''' <summary>
    ''' Feeds the bytes one at a time into the CRC16 component, passing the previous result as the
    ''' running value; the running value starts at 0.
    ''' </summary>
    Public Function Calc_crc16(ByVal data_in As Object) As Integer
        Dim i As Short, result As Integer
        Dim x As Integer
        Dim crc As CRC16.CChecksum
        'UPGRADE_WARNING: Narrowing conversion may cause conversion problems: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="FADDEAE0-916A-479E-B43D-876B0BB65C10"'
        crc = New CRC16.CChecksum
        For i = LBound(data_in) To UBound(data_in)
            x = result
            crc.calc_crc16(x, (data_in(i)), result)
        Next i

        Calc_crc16 = result

PROC_EXIT:
        On Error Resume Next
        Exit Function
PROC_ERR:
        gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , "modToolbox", "CalculateChecksum", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        Resume PROC_EXIT
        Resume
    End Function

    ''' <summary>
    ''' Masks bits 8 to 15 and passes them to ShiftLR with a count of 8.
    ''' </summary>
    Public Function HiByte(ByVal lNum As Integer) As Byte
        On Error GoTo PROC_ERR

        HiByte = ShiftLR(lNum And &HFF00, 8)
PROC_EXIT:
        On Error Resume Next
        Exit Function
PROC_ERR:
        gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , mcMODULE_NAME, "HiByte()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        Resume PROC_EXIT
        Resume

    End Function

    ''' <summary>
    ''' Reseeds from the timer on every call. The result runs from Low to High inclusive: with Low 1
    ''' and High 6, 6 × Rnd truncates to 0 through 5, plus 1.
    ''' </summary>
    Public Function Rand(ByVal Low As Byte, ByVal High As Byte) As Byte
        Randomize()
        Rand = CByte(Int((High - Low + 1) * Rnd()) + Low)
    End Function

    ''' <summary>
    ''' Repeats the Load initialisation for callers that set the form up without showing it. If it
    ''' runs after Load, the lists and GUIDs are replaced.
    ''' </summary>
    Public Sub Custom_Load()
        On Error GoTo PROC_ERR

        Dim Status As Integer
        Dim tmpFont As New RPSFont.clsFont

        tmpFont.SetFont(Me.Controls)

        SetBounds(VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - VB6.PixelsToTwipsX(Me.Width)) / 2), VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - VB6.PixelsToTwipsY(Me.Height)) / 2), 0, 0, System.Windows.Forms.BoundsSpecified.Location)

        m_WorkQueue = New clsMessages
        m_CurrentMsg = New clsMessages
        m_LastSentMsg = New clsMessages

        Status = GetGUID(WorkQueueGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = GetGUID(CurrentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = GetGUID(LastSentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_WorkQueue.Create(WorkQueueGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_CurrentMsg.Create(CurrentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        Status = m_LastSentMsg.Create(LastSentMsgGUID)
        If Status Then
            Err.Raise(Status)
        End If

        tmrWorker.Interval = gStandardPollRate
        tmrWorker.Enabled = True

PROC_EXIT:
        On Error Resume Next
        Exit Sub
PROC_ERR:
        gErrObj.Add(Err.Number, , , , Today, TimeOfDay, , mcMODULE_NAME, "Form_Load()", , , , , gWarningLevel)
        gErrObj.AddlText = ""
        gErrObj.LogError()
        gErrObj.Clear()
        Resume PROC_EXIT
        Resume
    End Sub

    ''' <summary>
    ''' Sequential layout of 4 + 2 + 2 + 8 bytes gives the 16-byte structure that the OLE32 calls
    ''' expect.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> Friend Structure GUID
        Dim Data1 As Integer
        Dim Data2 As Short
        Dim Data3 As Short
        <VBFixedArray(7)> Dim Data4() As Byte
        ''' <summary>
        ''' Data4 is Nothing until this runs; it allocates eight bytes (0 to 7) and must be called
        ''' before the structure is passed to OLE32.
        ''' </summary>
        Public Sub Initialize()
            ReDim Data4(7)
        End Sub
    End Structure
End Class
