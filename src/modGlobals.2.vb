Option Strict Off
Option Explicit On

Module modGlobals

	Private Const mcMODULE_NAME As String = "modGlobals"
    ' Global Constants
    Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef dest As Object, ByRef Source As Object, ByVal NumBytes As Integer)

    Public Const VIPER_EXE As String = "RPS"

    '---[ system information constants ]-----------------------
    Public Const SUCCESS As Short = 0
    Public Const ERROR_BAD_ARGUMENTS As Short = 160
    Public Const ERROR_INVALID_DATA As Short = 13
    Public Const ERROR_ALREADY_EXISTS As Short = 183
    Public Const PAGE_READWRITE As Short = 4
    Public Const FILE_MAP_WRITE As Short = 2

    ''' <summary>
    ''' Writes strval as UTF-16 with no terminator: two bytes per character, so "AB" gives 4 bytes.
    ''' NumBytes must not exceed 2 × Len(strval), or Marshal.Copy throws.
    ''' </summary>
    Sub CopyMemoryStr(ByVal lMemPtr As Integer, ByVal strval As String, ByVal NumBytes As Integer)

        Dim [cstr] As System.IntPtr
        Dim arry() As Byte
        [cstr] = New System.IntPtr(lMemPtr)
        arry = System.Text.Encoding.Unicode.GetBytes(strval)
        Runtime.InteropServices.Marshal.Copy(arry, 0, [cstr], NumBytes)
        arry = Nothing

    End Sub

    ''' <summary>
    ''' Reads NumBytes bytes as UTF-16. Zero gives an empty string. NUL characters in the block stay
    ''' in the result and are not trimmed.
    ''' </summary>
    Sub CopyMemoryToStr(ByRef strval As String, ByVal lMemPtr As Integer, ByVal NumBytes As Integer)

        Dim [cstr] As System.IntPtr
        Dim arry(NumBytes - 1) As Byte
        [cstr] = New System.IntPtr(lMemPtr)
        Runtime.InteropServices.Marshal.Copy([cstr], arry, 0, NumBytes)
        strval = System.Text.Encoding.Unicode.GetString(arry)
        strval = strval.ToString()
        arry = Nothing

    End Sub

    Public gStandardPollRate As Short
    Public gWarningLevel As Short
    Public gErrObj As Object
End Module
