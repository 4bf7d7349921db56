Option Strict Off
Option Explicit On

Imports NET_ErrorObject
Imports System.Runtime.InteropServices

<ProgId("clsMsgQueue_NET.clsMsgQueue")> Partial Public Class clsMsgQueue

    ''' <summary>
    ''' These are Friend, so only code in this assembly can raise the events; outside callers can
    ''' only handle them.
    ''' </summary>
    Friend Sub RaiseSendData()
        RaiseEvent SendData()
    End Sub

    Friend Sub RaiseTimeout()
        RaiseEvent Timeout()
    End Sub

    Friend Sub RaiseInactiveSession()
        RaiseEvent InactiveSession()
    End Sub

    Friend Sub RaiseHeartbeat()
        RaiseEvent Heartbeat()
    End Sub

    Friend Sub RaiseDiagRefresh()
        RaiseEvent DiagRefresh()
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
