Option Strict Off
Option Explicit On

Imports System
Imports System.Text
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Module of shared settings and the shared error object. InitApplicationVariables must run before
''' gErrObj, gStandardPollRate or gWarningLevel are used, since they hold no values until then.
''' </summary>
Module modGlobals
	
	'**********************************************************************************
	'   Module:  modGlobals (modGlobals.bas)
	'
	'   Descrip: Contains core shared global variables
	'
	'Parameters: <none>
	'
	' Returns:  <none>
	'**********************************************************************************	
	Private Const mcMODULE_NAME As String = "modGlobals"

    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef dest As Object, ByRef Source As Object, ByVal NumBytes As Integer)

    'UPGRADE_TODO: "Early Binding" no ha sido actualizado. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="1EA3FC9A-7597-476F-A8C7-632AF50BB08B"'
    Public gErrObj As Object        'Class clsErrorObject stored in ProjectRef DLL

    '*************************************
    'global Variables
    '*************************************

    Public gStandardPollRate As Short

    '*************************************
    'Windows constants
    '*************************************

    Public Const ERROR_ALREADY_EXISTS As Short = 183

    Public Const ERROR_BAD_ARGUMENTS As Short = 160

    Public Const ERROR_INVALID_DATA As Short = 13


    Public Const FILE_MAP_WRITE As Short = 2
    Public gWarningLevel As Short   'Used by clsErrorObject to set WarningLevel
    Public Const PAGE_READWRITE As Short = 4


    Public Const SUCCESS As Short = 0

    Public Const VIPER_EXE As String = "RPS"

	Public Sub InitApplicationVariables()
		'**********************************************************************************
		'   Descrip: Initializes Application settings to global Variables
		'
		'Parameters: <none>
		'
		'Side Effects: gStandardPollRate, gWarningLevel, etc. are updated
		'
		' Returns:  <none>
		'**********************************************************************************
		On Error GoTo ErrHandler
		
		'initialize gStandardPollRate from registry
		gStandardPollRate = CShort(ReadFromRegistry(VIPER_EXE, "Communications", "StandardPollRate", "-1"))
		' The "-1" default passed to ReadFromRegistry means no stored value. The 500 default is
		' written back, so later reads find it. A stored value that is not a valid Short makes
		' CShort raise an error, and every later step, including creating gErrObj, is skipped.
		If gStandardPollRate = -1 Then
			WriteToRegistry(VIPER_EXE, "Communications", "StandardPollRate", "500")
			gStandardPollRate = 500
		End If
		
        ' Same pattern as the poll rate. -1 means no stored value, and 5 is written back as the
        ' default.
        gWarningLevel = CShort(ReadFromRegistry(VIPER_EXE, "Setup", "WarningLevel", "-1"))
        If gWarningLevel = -1 Then
            WriteToRegistry(VIPER_EXE, "Setup", "WarningLevel", "5")
            gWarningLevel = 5
        End If

        'Use a basic error object for error handling if user has not created an instance
        gErrObj = New ErrorObject.clsErrorObject()

        If Not gErrObj Is Nothing Then
            gErrObj.AppName = VB6.GetEXEName()
            gErrObj.AppVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
            gErrObj.WarningLevel = gWarningLevel
            gErrObj.AppErrorFile = "Comm.err"
            gErrObj.FileSection = "COMM"
        End If


		
		Exit Sub
		
ErrHandler: 
		' If the error happened before gErrObj was created, nothing is logged. This handler logs
		' at a fixed level of 10, not at gWarningLevel.
		If Not gErrObj Is Nothing Then
			gErrObj.Add(Err.Number,  ,  ,  , Today, TimeOfDay, , mcMODULE_NAME, "InitApplicationVariables()",  ,  ,  ,  , 10)
			gErrObj.AddlText = ""
			gErrObj.LogError()
		End If
	End Sub
	
	
	''' <summary>
	''' The string is encoded as UTF-16, two bytes per character, so NumBytes counts bytes, not
	''' characters. For example, "AB" gives 4 bytes. No null terminator is added unless strval
	''' already ends with one. If NumBytes is larger than the encoded length, Marshal.Copy throws.
	''' lMemPtr must point to at least NumBytes writable bytes.
	''' </summary>
	Public Sub CopyMemoryStr(ByVal lMemPtr As Long, ByVal strval As String, ByVal NumBytes As Integer)
		'**********************************************************************************
		'   Descrip: Copies a string to memory pointed to by lMemPtr
		'
		'Parameters: lMemPtr - pointer to a specific memory block
		'            strval  - ANSI string to be copied
		'            NumBytes - Number of bytes to copy
		'
		' Returns:  <none>
		'**********************************************************************************
		Dim lptr As IntPtr = New IntPtr(lMemPtr)
		' for some reason seems to work with unicode 
        Dim bval() As Byte = System.Text.Encoding.Unicode.GetBytes(strval)

        'Copy the ANSI-byte(s) to the GlobalMsgMemLock Buffer
        Marshal.Copy(bval, 0, lptr, NumBytes) 'Value type is byte array

        Erase bval

    End Sub

	
	''' <summary>
	''' Reads NumBytes bytes and decodes them as UTF-16. Any null characters inside that range stay
	''' in strval and are not trimmed. A NumBytes of zero gives an empty string.
	''' </summary>
	Public Sub CopyMemoryToStr(ByRef strval As String, ByVal lMemPtr As Long, ByVal NumBytes As Integer)
		
		'**********************************************************************************
		'   Descrip: Copies a string to memory pointed to by lMemPtr
		'
		'Parameters: lMemPtr - pointer to a specific memory block
		'            strval  - ANSI string to be copied
		'            NumBytes - Number of bytes to copy (Must include null-terminator)
		'
		' Returns:  <none>
		'**********************************************************************************
		Dim lptr As IntPtr = New IntPtr(lMemPtr)
		Dim bval() As Byte
		

		'UPGRADE_WARNING: El límite de matriz inferior es ahora cero de forma predeterminada. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AD56-475D-AA3A-B5AF7D954EE9"'
        ReDim bval(NumBytes - 1)

        Marshal.Copy(lptr, bval, 0, NumBytes)

        strval = System.Text.Encoding.Unicode.GetString(bval)

        Erase bval

    End Sub
End Module
