Option Strict Off
Option Explicit On


''' <summary>
''' Holds one mapping handle and one view of the shared queue block. Create or Load must succeed
''' before FirstMsgGUID or FirstMsg is used.
''' </summary>
Friend Class clsMessages
	
	' kernel32 calls to share a set of messages through a memory mapped file
	Public Declare Function OpenFileMapping Lib "Kernel32" Alias "OpenFileMapping" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal name As String) As IntPtr
	Public Declare Function MapViewOfFile Lib "Kernel32" Alias "MapViewOfFile" (ByVal hFileMappingObject As IntPtr, ByVal dwDesiredAccess As Integer, ByVal dwFileOffsetHigh As Integer, ByVal dwFileOffsetLow As Integer, ByVal dwNumberOfBytesToMap As IntPtr) As IntPtr
	Public Declare Function CloseHandle Lib "Kernel32" Alias "CloseHandle" (ByVal handle As IntPtr) As Boolean
	Public Declare Function UnmapViewOfFile Lib "Kernel32" Alias "UnmapViewOfFile" (ByVal address As IntPtr) As Boolean
	Public Declare Function CreateFileMapping Lib "Kernel32" Alias "CreateFileMapping" (ByVal hFile As IntPtr, ByVal pAttributes As IntPtr, ByVal flProtect As Integer, ByVal dwMaximumSizeHigh As Integer, ByVal dwMaximumSizeLow As Integer, ByVal pName As String) As IntPtr
	
	Private Const mcMODULE_NAME As String = "clsMessages"
	
	Public Shared ReadOnly InvalidHandleValue As IntPtr = New IntPtr(-1)
	
	' "global" variables used in the messages functions
	Private m_lMapViewPtr As IntPtr
	Private m_szGUID As New VB6.FixedLengthString(38)
	Private m_lFileHandle As IntPtr = IntPtr.Zero
	
	' create a new msgq
	' msgqs use the "globals" defined in modGlobals to communicate with related processes
	' sGUID: the name of the memory mapped file described by sGUID must be of the same
	' 		size as the mem map file created to hold the messages.  This makes it a lot easier
	' 		for all the processes to attach to the right mem block holding the msgs
	'
	' nb: big hack: added a return value of int: 0=msgq was created, 183="file already existed,
	'                 client joined," this is a really stinky way of doing this.
	'                 this can be the api that causes a process to be designated the master.
	'                 the master must be the source of NEXT_PRC_ID
	Public Function Create(ByVal sGUID As String) As Integer
		Dim lLastError As Integer
		On Error GoTo Create_Error
		' The name must be exactly 38 characters, matching the fixed string and the slot.
		If Len(sGUID) <> 38 Then Err.Raise(ERROR_BAD_ARGUMENTS)
		
		m_szGUID.Value = sGUID
		' the INVALID_HANDLE_VALUE = -1, it tells the api we want to use the paging file
		m_lFileHandle = CreateFileMapping(InvalidHandleValue, IntPtr.Zero, PAGE_READWRITE, 0, 1024, sGUID)
		If m_lFileHandle.Equals(IntPtr.Zero) Then
			lLastError = Err.LastDllError
		ElseIf Err.LastDllError = ERROR_ALREADY_EXISTS Then
			lLastError = ERROR_ALREADY_EXISTS
		Else
			lLastError = SUCCESS
		End If
		
		If m_lFileHandle.Equals(IntPtr.Zero) Then
			Err.Raise(lLastError)
		End If
		
		' A byte count of zero maps the whole 1024-byte block.
		m_lMapViewPtr = MapViewOfFile(m_lFileHandle, FILE_MAP_WRITE, 0, 0, IntPtr.Zero)
		If m_lMapViewPtr.Equals(IntPtr.Zero) Then
			
			CloseHandle(m_lFileHandle) 'ignore errors but use then to return most sig error to caller
			m_lFileHandle = IntPtr.Zero
			Err.Raise(Err.LastDllError)
		End If
		
		' Only the creator seeds the slot. Storing the queue's own name there marks the queue as
		' empty, which FirstMsg tests.
		If lLastError <> ERROR_ALREADY_EXISTS Then
			' it was just created
			' doesn't matter what the message stuff is, as the first thing to
			' do will to be to change it anyway
			FirstMsgGUID = sGUID
		Else
			' it was already created
		End If
		' Returns 0 when created and 183 when joined. Any other value is an error number from the
		' handler.
		Create = lLastError
		
Create_Exit: 
		On Error Resume Next
		Exit Function
Create_Error: 
		' Failures return the error number instead of raising it, so callers must check the
		' result.
		Create = Err.Number
		
		gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , mcMODULE_NAME, "Create()", , , , , gWarningLevel)
		gErrObj.AddlText = ""
		gErrObj.LogError()
		gErrObj.Clear()
		
		Resume Create_Exit
		Resume
	End Function
	
	' Purpose: attempt to connect to an msg q
	Public Function Load(ByVal sGUID As String) As Integer
		Dim lLastError As Integer
		On Error GoTo Load_Error
		If Len(sGUID) <> 38 Then Err.Raise(ERROR_BAD_ARGUMENTS)
		
		m_szGUID.Value = sGUID
		' Only opens an existing mapping, so this fails if no process has created the queue yet.
		' It never seeds the slot.
		m_lFileHandle = OpenFileMapping(FILE_MAP_WRITE, False, sGUID)
		If m_lFileHandle.Equals(IntPtr.Zero) Then
			lLastError = Err.LastDllError
		Else
			lLastError = SUCCESS
		End If
		
		If m_lFileHandle.Equals(IntPtr.Zero) Then
			Err.Raise(lLastError)
		End If
		
		m_lMapViewPtr = MapViewOfFile(m_lFileHandle, FILE_MAP_WRITE, 0, 0, IntPtr.Zero)
		If m_lMapViewPtr.Equals(IntPtr.Zero) Then
			
			CloseHandle(m_lFileHandle) 'ignore errors but use then to return most sig error to caller
			m_lFileHandle = IntPtr.Zero
			Err.Raise(Err.LastDllError)
		End If
		
		Load = lLastError
Load_Exit: 
		On Error Resume Next
		Exit Function
Load_Error: 
		Load = Err.Number
		
		If Err.Number Then
			gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , mcMODULE_NAME, "Load()", , , , , gWarningLevel)
			gErrObj.AddlText = ""
			gErrObj.LogError()
			gErrObj.Clear()
		End If
		
		Resume Load_Exit
		Resume
	End Function
	
	Private Sub Class_Terminate_Renamed()
		On Error Resume Next
		UnmapViewOfFile(m_lMapViewPtr)
		CloseHandle(m_lFileHandle)
	End Sub
	Public Sub CallFinalizeMethod()
		Class_Terminate_Renamed()
		' After explicit cleanup the finalizer is suppressed, so the handles are released once.
		System.GC.SuppressFinalize(Me)
	End Sub
	Protected Overrides Sub Finalize()
		CallFinalizeMethod()
	End Sub
	
	Public Property FirstMsgGUID() As String
		Get
			
			Dim sGUID As String
			If (m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero)) Then Err.Raise(ERROR_INVALID_DATA)
			' 76 bytes is twice the 38-character name length.
			CopyMemoryToStr(sGUID, m_lMapViewPtr.ToInt64(), 76)
			FirstMsgGUID = sGUID
		End Get
		Set(ByVal Value As String)
			
			If (m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero)) Then Err.Raise(ERROR_INVALID_DATA)
			If Len(Value) <> 38 Then Err.Raise(ERROR_BAD_ARGUMENTS)
			CopyMemoryStr(m_lMapViewPtr.ToInt64(), Value, 76)
		End Set
	End Property
	
	Public ReadOnly Property FirstMsg() As clsMessage
		Get
			On Error GoTo FirstMsg_Error
			Dim oMsg As clsMessage
			Dim sNextGUID As String
			Dim lLastError As Integer
			
			sNextGUID = FirstMsgGUID
			' A first-message slot equal to the queue's own name means nothing is queued, so
			' FirstMsg returns Nothing.
			If sNextGUID <> m_szGUID.Value Then
				oMsg = New clsMessage
				lLastError = oMsg.Load(sNextGUID)
				If lLastError Then
					Err.Raise(lLastError)
				Else
					FirstMsg = oMsg
				End If
			End If
FirstMsg_Exit: 
			On Error Resume Next
			oMsg = Nothing
			Exit Property
FirstMsg_Error: 
			' Errors are logged, not rethrown, so the caller just sees Nothing.
			FirstMsg = Nothing
			
			gErrObj.Add(CStr(Err.Number), , , , Today, TimeOfDay, , mcMODULE_NAME, "FirstMsg[Get]", , , , , gWarningLevel)
			gErrObj.AddlText = ""
			gErrObj.LogError()
			gErrObj.Clear()
			
			Resume FirstMsg_Exit
			Resume
		End Get
	End Property
End Class
