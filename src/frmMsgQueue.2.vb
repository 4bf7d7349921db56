Option Explicit On 

Imports System.Runtime.InteropServices

Public Class frmMsgQueue

#Region "  Local constants and variables"

    ' Module Name
    Private Const mcMODULE_NAME = "frmMsgQueue"

    Private m_bUnload As Boolean
    Private m_lDisconnectTime As Single
    Private m_bInactivityInProgress As Boolean

    Private m_bPanelEventWarning As Boolean
    Private m_bDisconnecting As Boolean

    Private m_bUnattended As Boolean
    Private m_iInactivityTimeout As Short

    Private m_WorkQueue As clsMessages
    Private m_CurrentMsg As clsMessages
    Private m_LastSentMsg As clsMessages

    Public WorkQueueGUID As String
    Public CurrentMsgGUID As String
    Public LastSentMsgGUID As String

    Public Parent_Renamed As clsMsgQueue

    ''' <summary>
    ''' Shared, so one passcode serves every instance of the form.
    ''' </summary>
    Public Shared Passcode As String

#End Region


    <DllImport("OLE32.DLL", EntryPoint:="CoCreateGuid", ExactSpelling:=True, CharSet:=CharSet.Ansi, setlasterror:=True)> _
    Private Shared Function CoCreateGuid(ByRef pguid As GUID) As Integer
    End Function

    <DllImport("OLE32.DLL", EntryPoint:="StringFromGUID2", ExactSpelling:=True, CharSet:=CharSet.Ansi, setlasterror:=True)> _
    Private Shared Function StringFromGUID2(ByRef pguid As GUID, ByVal lpsz As Integer, ByVal cbMax As Integer) As Integer
    End Function

    <DllImport("Qpro32.dll", EntryPoint:="ShiftLR", ExactSpelling:=True, CharSet:=CharSet.Ansi, setlasterror:=True)> _
    Public Shared Function ShiftLR(ByVal Value As Integer, ByVal numbits As Integer) As Integer
    End Function

    ''' <summary>
    ''' Matches the 16-byte COM GUID layout of 4 + 2 + 2 + 8 bytes. Data4 is Nothing until
    ''' Initialize gives it eight elements, 0 to 7.
    ''' </summary>
    Friend Structure GUID
        Dim Data1 As Integer
        Dim Data2 As Short
        Dim Data3 As Short
        <VBFixedArray(7)> Dim Data4() As Byte

        Public Sub Initialize()
            ReDim Data4(7)
        End Sub
    End Structure

    Public Shared key1 As Object = New Object
    Public Shared key2 As Object = New Object
    Public Shared statKey As Object = New Object
    Public Shared bIsNetwork As Boolean = False

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Handlers are attached here; adding Handles clauses to the same methods would make each
        ' event run them twice.
        AddHandler Me.Load, AddressOf frmMsgQueue_Load
        AddHandler Me.Closed, AddressOf frmMsgQueue_Closed
        AddHandler tmrTimeOut.Tick, AddressOf tmrTimeOut_Tick
        AddHandler tmrDiagRefresh.Tick, AddressOf tmrDiagRefresh_Tick
        AddHandler tmrWorker.Tick, AddressOf tmrWorker_Tick
        AddHandler tmrHeartBeat.Tick, AddressOf tmrHeartBeat_Tick

    End Sub

    ''' <summary>
    ''' When cal = 1 the keys are added before the xor; any other value xors before adding.
    ''' </summary>
    Public Function HashAlgo(ByVal length As Object, ByVal tid As Object, ByVal cal As Short) As Byte

        Dim retVal As Object

        If cal = 1 Then
            retVal = ((key1 + length) Xor (key2 + tid)) + statKey
        Else
            retVal = (key1 Xor tid) + (key2 Xor length) + statKey
        End If

        ' Reduces the value modulo 256 for non-negative values. Example: 600 becomes 344, then 88.
        ' A negative result fails the Byte conversion.
        Do While retVal > 255
            retVal -= 256
        Loop

        HashAlgo = CType(retVal, Byte)

    End Function


    Public Function Rand(ByVal Low As Byte, ByVal High As Byte) As Byte

        Dim RN As Single

        ' Randomize reseeds from the system timer on every call.
        Randomize()
        ' Rnd lies in [0, 1), so the result covers Low to High inclusive. For 1 and 6, Int(6 *
        ' Rnd) + 1 gives 1 to 6. Expects Low <= High.
        RN = CSng(Int(((High - Low) + 1) * Rnd()) + Low)

        Rand = CByte(RN)

    End Function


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

End Class
