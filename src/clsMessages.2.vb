Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Wraps the work-list header in a mapped view. Its only field, FirstMsgGUID, occupies the first 76
''' bytes.
''' </summary>
Friend Class clsMessages

    ' Module Name
    Private Const mcMODULE_NAME = "clsMessages"

    Private m_lMapViewPtr As IntPtr
    ''' <summary>
    ''' 38 characters is the length of a braced GUID string.
    ''' </summary>
    Private m_szGUID As New FixedLengthString(38)
    Private m_lFileHandle As IntPtr

    Public Shared ReadOnly InvalidHandleValue As IntPtr

    <DllImport("Kernel32")> _
        Public Shared Function OpenFileMapping(ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal name As String) As IntPtr
    End Function

    <DllImport("Kernel32")> _
        Public Shared Function MapViewOfFile(ByVal hFileMappingObject As IntPtr, ByVal dwDesiredAccess As Integer, ByVal dwFileOffsetHigh As Integer, ByVal dwFileOffsetLow As Integer, ByVal dwNumberOfBytesToMap As IntPtr) As IntPtr
    End Function

    <DllImport("Kernel32")> _
        Public Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

    <DllImport("Kernel32")> _
        Public Shared Function UnmapViewOfFile(ByVal address As IntPtr) As Boolean
    End Function

    <DllImport("Kernel32")> _
        Public Shared Function CreateFileMapping(ByVal hFile As IntPtr, ByVal pAttributes As IntPtr, ByVal flProtect As Integer, ByVal dwMaximumSizeHigh As Integer, ByVal dwMaximumSizeLow As Integer, ByVal pName As String) As IntPtr
    End Function

    Public Sub New()

        m_lFileHandle = System.IntPtr.Zero

    End Sub

    '-------------------------------------------------------------------------------------
    Public Sub CallFinalizeMethod()
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Allows properly to call the protected Finalize method
        '---------------------------------------------------------------------------------

        Me.Finalize()
        GC.SuppressFinalize(Me)

    End Sub

    '-------------------------------------------------------------------------------------
    Public Property FirstMsgGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the FirstMsg property in the Worklist header
        '---------------------------------------------------------------------------------

        Get

            ' Raises error 13 while the mapping handle or the view pointer is zero, as clsMessage
            ' does.
            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            modGlobals.CopyMemoryToStr(FirstMsgGUID, m_lMapViewPtr.ToInt32, 76)

        End Get

        Set(ByVal NewValue As String)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)
            ' Only the setter checks the length. Anything other than exactly 38 characters,
            ' Nothing included, raises error 160 before memory is touched.
            If Len(NewValue) <> 38 Then _
                Err.Raise(160)

            ' 38 UTF-16 characters fill exactly the 76 bytes copied.
            modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32, NewValue, 76)

        End Set

    End Property

End Class
