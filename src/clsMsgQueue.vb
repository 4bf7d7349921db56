Option Strict Off
Option Explicit On
''' <summary>
''' Wrapper that owns a hidden frmMsgQueue. The form holds the queue's timers, GUIDs and state. The
''' constructor creates the form, and this class only forwards to it.
''' </summary>
<System.Runtime.InteropServices.ProgId("clsMsgQueue_NET.clsMsgQueue")> Public Class clsMsgQueue
	'**************************************************************************************************
	' Class:        clsMSQueue.cls
	'
	' Dependencies: modMsgQueue.bas
	'               frmMsgQueue.frm
	'
	'
	'
	' NOTE: This class is not truly independent (as it depends on modMsgQueue.bas, frmMsgQueue.frm,
	'       and temporarily on clsProcess)
	'**************************************************************************************************
	Private FQueue As frmMsgQueue

	Public Event SendData()
	Public Event Timeout()
	Public Event InactiveSession()
	Public Event Heartbeat()
	Public Event DiagRefresh()
	
	''' <summary>
	''' These are Friend, so only code in this assembly can raise the events. Outside callers can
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
	
	Public WriteOnly Property Disconnecting() As Boolean
		'**********************************************************************************
		'   Descrip: Sets the boolean value indicating that the system is disconnecting,
		'            so that message queue will respect higher priority syncronous calls.
		'
		'Parameters: value - Boolean value determining state (true means we are disconnecting)
		'
		'   Returns:
		'**********************************************************************************
		Set(ByVal Value As Boolean)
			' Every member here uses On Error Resume Next. If FQueue is Nothing because
			' initialization failed, a set value is silently dropped, and a getter returns
			' Nothing.
			On Error Resume Next
			FQueue.Disconnecting = Value
		End Set
	End Property
	
	
	''' <summary>
	''' The value is a Short, so the longest timeout is 32767 ms, about 32.7 seconds.
	''' </summary>
	Public WriteOnly Property InactivityTimeout() As Short
		'**********************************************************************************
		'   Descrip: Sets the amount of time without any communication after which the
		'            Heartbeat function will return FALSE indicating an inactive session
		'
		'Parameters: value - Timeout period (in milliseconds)
		'
		'   Returns:
		'**********************************************************************************
		Set(ByVal Value As Short)
			On Error Resume Next
			FQueue.InactivityTimeout = Value
		End Set
	End Property
	
	''' <summary>
	''' The form is expected to reset this to False after warning. Set it again before each wait
	''' loop that should warn.
	''' </summary>
	Public WriteOnly Property PanelEventWarning() As Boolean
		'**********************************************************************************
		'   Descrip: Setting this value to true will display a warning if the class is
		'            waiting in a loop for a response for over 4 seconds.
		'
		'Parameters: value - Pass in true initially before entering a loop. This value
		'            automatically updates to false once the warning is given.
		'
		'   Returns:
		'**********************************************************************************
		Set(ByVal Value As Boolean)
			On Error Resume Next
			FQueue.PanelEventWarning = Value
		End Set
	End Property
	
	
	Public WriteOnly Property Unattended() As Boolean
		'**********************************************************************************
		'   Descrip: Setting this value to true will suppress message box display and
		'            error-logging.
		'
		'Parameters: value - Determines if we are unattended.
		'
		'   Returns:
		'**********************************************************************************
		Set(ByVal Value As Boolean)
			On Error Resume Next
			FQueue.Unattended = Value
		End Set
	End Property
	
	
	''' <summary>
	''' There is no As clause, so these timer getters return Object. Callers get late-bound access
	''' to the form's timer itself.
	''' </summary>
	Public ReadOnly Property DiagRefreshTimer()
		'**********************************************************************************
		'   Descrip: This property provides a reference to the timer on frmMsgQueue that
		'            raises the DiagRefresh method.
		'
		'   Returns: A reference to the timer
		'**********************************************************************************
		Get
			On Error Resume Next
			' The timer returned is the form's own. Changing its Interval or Enabled changes the
			' queue's timing directly.
			DiagRefreshTimer = FQueue.tmrDiagRefresh
		End Get
	End Property
	
	
	Public ReadOnly Property HeartbeatTimer()
		'**********************************************************************************
		'   Descrip: This property provides a reference to the timer on frmMsgQueue that
		'            raises the Heartbeat method.
		'
		'   Returns: A reference to the timer
		'**********************************************************************************
		Get
			On Error Resume Next
			HeartbeatTimer = FQueue.tmrHeartBeat
		End Get
	End Property
	
	
	Public ReadOnly Property TimeoutTimer()
		'**********************************************************************************
		'   Descrip: This property provides a reference to the timeout timer on frmMsgQueue
		'            that raises the Timeout method.
		'
		'   Returns: A reference to the timeout timer
		'**********************************************************************************
		Get
			On Error Resume Next
			TimeoutTimer = FQueue.tmrTimeOut
		End Get
	End Property
	
	
	Public ReadOnly Property WorkerTimer()
		'**********************************************************************************
		'   Descrip: This property provides a reference to the timer on frmMsgQueue that
		'            checks for available work.
		'
		'   Returns: A reference to the timer
		'**********************************************************************************
		Get
			On Error Resume Next
			WorkerTimer = FQueue.tmrWorker
		End Get
	End Property
	
	''' <summary>
	''' Like the other GUID getters, this returns Nothing rather than raising an error when the form
	''' cannot be reached.
	''' </summary>
	Public ReadOnly Property WorkQueueGUID() As String
        '**********************************************************************************
        '   Descrip: Getter for the WorkQueueGUID variable in queue
        '  Returns: GUID for the main work queue
        '**********************************************************************************
        Get
            On Error Resume Next
            WorkQueueGUID = FQueue.WorkQueueGUID
        End Get
    End Property
	
	Public ReadOnly Property CurrentMsgGUID() As String
        '**********************************************************************************
        '   Descrip: Getter for the MessageGUID variable in queue that holds the GUID
        '            for the message currently being processed.
        '
        '  Returns: GUID of the workitem currently running (if any)
        '**********************************************************************************
        Get
            On Error Resume Next
            CurrentMsgGUID = FQueue.CurrentMsgGUID
        End Get
    End Property
	
	Public ReadOnly Property LastSentMsgGUID() As String
        '**********************************************************************************
        '   Descrip: Getter for the LastGUIDSent variable in queue
        '
        '  Returns: GUID of the last worktime that was sent to Viper
        '**********************************************************************************
        Get
            On Error Resume Next
            LastSentMsgGUID = FQueue.LastSentMsgGUID
        End Get
    End Property
	
	Public Sub InactivityComplete()
        '**********************************************************************************
        '   Descrip: Resets the inactivity timeout
        '**********************************************************************************
        On Error Resume Next
        FQueue.InactivityComplete()
    End Sub
	
	
	Public Sub UnloadQueue()
        '**********************************************************************************
        '   Descrip: Unloads the queue form so that layers in front of here can use QA_Unload
        '            event to clean up.
        '
        'Parameters: <none>
        '
        '   Returns: <none>
        '**********************************************************************************
        On Error Resume Next
        ' FQueue is not cleared here. The finalizer later calls Close again, and its own On Error
        ' Resume Next absorbs any error. Only this call closes the form at a time the caller
        ' controls.
        FQueue.Close()
    End Sub
	
	''' <summary>
	''' Order matters here. Settings and gErrObj are set up first because the error routine below
	''' uses both. Parent_Renamed is assigned before Custom_Load, so it is already set during that
	''' call.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		
		'**********************************************************************************
		'   Descrip: Initializes the variables
		'
		'Parameters: <none>
		'
		'   Returns: <none>
		'**********************************************************************************
		On Error GoTo ErrorRoutine
		
		'Setup initial application variables
		InitApplicationVariables()
		
		'load the projects's main form
		FQueue = New frmMsgQueue()
        FQueue.Parent_Renamed = Me
		FQueue.ShowInTaskbar = False

        FQueue.Custom_Load()


        Exit Sub
		
ErrorRoutine: 
		
		' An error is logged at gWarningLevel and then cleared. Construction still returns
		' normally, so FQueue may be Nothing or not fully loaded. The Resume Next members tolerate
		' that.
		gErrObj.Add(Err.Number,  ,  ,  , Today, TimeOfDay, , "clsMsgQueue", "Class_Initialize()",  ,  ,  ,  , gWarningLevel)
		gErrObj.AddlText = ""
		gErrObj.LogError()
		gErrObj.Clear()
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		
		'**********************************************************************************
		'   Descrip: Terminates the class
		'
		'Parameters: <none>
		'
		'   Returns: <none>
		'**********************************************************************************

        On Error Resume Next
        FQueue.Close()
        FQueue = Nothing

    End Sub
	
	''' <summary>
	''' The finalizer runs at a time chosen by the garbage collector, so the form may stay open long
	''' after the caller drops this object. Call UnloadQueue to close it at a known point.
	''' </summary>
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
End Class
