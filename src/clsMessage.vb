' Wraps a 1024-byte named shared-memory section, backed by the paging file, that holds one message
' record which any process knowing the section's 38-character identifier can read and write. One
' caller uses Create to make the section and another uses Load to open it. Either call sets the
' section handle and view pointer that every property reads and writes through, and each property
' raises ERROR_INVALID_DATA until one of the two calls has succeeded. The record sits at fixed
' byte offsets: the identifier at 0, the name count and text at 76 and 78, priority at 178, the
' flag at 180, the data count and bytes at 182 and 184, the owner name count and text at 440 and
' 442, then four 76-byte identifiers at 542, 618, 694 and 770. Records are chained through
' NextMsgGUID and HeadGUID, which NextMessage follows by loading the next section, and Finalize or
' CallFinalizeMethod unmaps the view and closes the handle.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text
Friend Class clsMessage
    Private Const mcMODULE_NAME As String = "clsMessage"
    ''' <summary>
    ''' Size of the section and of the mapped view. The getters clamp stored counts against it so a
    ''' read stays inside the 1024 bytes; for example, a name count read at 76 is limited to 1024 -
    ''' 78 = 946.
    ''' </summary>
    Private Const mcMAP_SIZE As Integer = &H400

    ''' <summary>
    ''' Create uses CreateFileMapping and Load uses OpenFileMapping. Both map the view with
    ''' MapViewOfFile, and termination releases it with UnmapViewOfFile and CloseHandle.
    ''' </summary>
    Declare Function OpenFileMapping Lib "Kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal name As String) As IntPtr
    Declare Function MapViewOfFile Lib "Kernel32" (ByVal hFileMappingObject As IntPtr, ByVal dwDesiredAccess As Integer, ByVal dwFileOffsetHigh As Integer, ByVal dwFileOffsetLow As Integer, ByVal dwNumberOfBytesToMap As IntPtr) As IntPtr
    Declare Function CloseHandle Lib "Kernel32" (ByVal handle As IntPtr) As Boolean
    Declare Function UnmapViewOfFile Lib "Kernel32" (ByVal address As IntPtr) As Boolean
    Declare Function CreateFileMapping Lib "Kernel32" (ByVal hFile As IntPtr, ByVal pAttributes As IntPtr, ByVal flProtect As Integer, ByVal dwMaximumSizeHigh As Integer, ByVal dwMaximumSizeLow As Integer, ByVal pName As String) As IntPtr

    ''' <summary>
    ''' Passed as the file handle to CreateFileMapping, which places the section in the paging file
    ''' instead of a disk file.
    ''' </summary>
    Public Shared ReadOnly InvalidHandleValue As IntPtr = New IntPtr(-1)

    ''' <summary>
    ''' Base address of the mapped view, to which every property adds a fixed offset; it stays zero
    ''' until Create or Load maps the view.
    ''' </summary>
    Private m_lMapViewPtr As IntPtr
    ''' <summary>
    ''' Section handle; zero means no section is open, and every accessor tests it together with the
    ''' view pointer.
    ''' </summary>
    Private m_lFileHandle As IntPtr = IntPtr.Zero


    ''' <summary>
    ''' Creates the section named by sGUID, or opens it if that name already exists, maps it and
    ''' writes the identifier into its first 76 bytes. On failure it returns the raised error number
    ''' after logging it through gErrObj.
    ''' </summary>
    Public Function Create(ByVal sGUID As String) As Integer
        On Error GoTo Err_Renamed

        ' 38 characters is the length of a GUID written with braces; any other length is rejected
        ' before any Win32 call is made.
        If Len(sGUID) <> 38 Then
            Err.Raise(ERROR_BAD_ARGUMENTS)
        End If

        ' The section is named by the identifier so other processes can open it with Load.
        m_lFileHandle = CreateFileMapping(InvalidHandleValue, IntPtr.Zero, PAGE_READWRITE, 0, mcMAP_SIZE, sGUID)


        Dim lLastError As Integer
        If m_lFileHandle.Equals(IntPtr.Zero) Then
            ' Read straight after CreateFileMapping, because the later MapViewOfFile call would
            ' replace the last DLL error.
            lLastError = Err.LastDllError
        Else
            lLastError = SUCCESS
        End If

        If m_lFileHandle.Equals(IntPtr.Zero) Then
            Err.Raise(lLastError)
        End If

        ' A size of zero maps the whole section. FILE_MAP_WRITE also allows reads.
        m_lMapViewPtr = MapViewOfFile(m_lFileHandle, FILE_MAP_WRITE, 0, 0, IntPtr.Zero)

        ' If mapping fails, the handle is closed and zeroed so the accessors keep reporting that
        ' no section is open, and the raised error carries the Win32 code from MapViewOfFile.
        If m_lMapViewPtr.Equals(IntPtr.Zero) Then
            CloseHandle(m_lFileHandle)
            m_lFileHandle = IntPtr.Zero
            Err.Raise(Err.LastDllError)
        End If

        ' increment usage only if this isnt the first instance of the shared memory

        If lLastError <> ERROR_ALREADY_EXISTS Then
            ' Writes the identifier at offset 0 as 76 bytes, two per character of the 38-character
            ' name; szGUID reads it back from there.
            CopyMemoryStr(m_lMapViewPtr.ToInt64, sGUID, 76)
        Else

        End If

        Create = lLastError
Exit_Renamed:
        On Error Resume Next
        Exit Function
' Logs the error with this module and method name, clears gErrObj and returns the error number, so
' callers can treat any nonzero result as failure.
Err_Renamed:
        Create = Err.Number
        With gErrObj
            .Add(Err.Number.ToString, , , , Today, TimeOfDay, , mcMODULE_NAME, _
                 "Create()", , , , , gWarningLevel)
            .AddlText = ""
            .LogError()
            .Clear()
        End With
        Resume Exit_Renamed
        Resume
    End Function


    ''' <summary>
    ''' Opens an existing section by name and maps it, so this instance reads and writes the same
    ''' record another instance created. It never creates the section: if no section has that name,
    ''' OpenFileMapping returns zero and the Win32 error is logged and returned.
    ''' </summary>
    Public Function Load(ByVal sGUID As String) As Integer

        On Error GoTo Err_Renamed

        Dim lLastError As Integer

        If Len(sGUID) <> 38 Then
            Err.Raise(ERROR_BAD_ARGUMENTS)
        End If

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
            CloseHandle(m_lFileHandle)
            m_lFileHandle = IntPtr.Zero
            Err.Raise(Err.LastDllError)
        End If

        ' Callers such as NextMessage treat any nonzero return from Load as failure.
        Load = lLastError
Exit_Renamed:
        On Error Resume Next
        Exit Function
Err_Renamed:
        Load = Err.Number
        ' Logging happens only for a nonzero error number, while the return value is set either
        ' way.
        If Err.Number Then
            With gErrObj
                .Add(Err.Number.ToString, , , , Today, TimeOfDay, , mcMODULE_NAME, _
                     "Load()", , , , , gWarningLevel)
                .AddlText = ""
                .LogError()
                .Clear()
            End With
        End If
        Resume Exit_Renamed
        Resume
    End Function

    ''' <summary>
    ''' On Error Resume Next keeps a failure in either release call from stopping the other or
    ''' escaping from finalization.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        ' decrement usage

        On Error Resume Next

        UnmapViewOfFile(m_lMapViewPtr)
        CloseHandle(m_lFileHandle)

    End Sub
    ''' <summary>
    ''' Releases the section on demand instead of waiting for garbage collection, then suppresses
    ''' the finalizer so the release does not run a second time.
    ''' </summary>
    Public Sub CallFinalizeMethod()
        Finalize()
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
    End Sub

    ''' <summary>
    ''' Reads back the 76-byte identifier at offset 0 that Create wrote.
    ''' </summary>
    Public ReadOnly Property szGUID() As String
        Get

            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)

            End If

            CopyMemoryToStr(szGUID, m_lMapViewPtr.ToInt64, 76)

        End Get
    End Property
    Public Property Name() As String
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            '      source data offset = m_lMapViewPtr + 76 ( bytes
            '           data size bytes = 2
            '             name is int16 ByteCount followed by UNICODE chars
            Dim sDestStr As String
            Dim iDestBin(0) As Short
            '      source data offset = m_lMapViewPtr + 78 ( bytes
            '           data size bytes = bytes name from int16 ByteCount
            System.Runtime.InteropServices.Marshal.Copy(New IntPtr(m_lMapViewPtr.ToInt64 + 76), iDestBin, 0, 1)
            ' The getter clamps the stored count only to the end of the view (946 bytes), which is
            ' wider than the setter's 100-byte cap; this keeps a corrupt count from reading past
            ' the mapping.
            If iDestBin(0) > mcMAP_SIZE - 78 Then
                iDestBin(0) = mcMAP_SIZE - 78
            End If
            ' A zero or negative count skips the copy, so the property returns Nothing because
            ' sDestStr is never assigned.
            If iDestBin(0) > 0 Then

                CopyMemoryToStr(sDestStr, m_lMapViewPtr.ToInt64 + 78, iDestBin(0))

            End If

            Name = sDestStr

        End Get
        Set(ByVal Value As String)
            Dim iByteLen(0) As Short
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If
            Dim pByteArray() As Byte
            pByteArray = System.Text.Encoding.Unicode.GetBytes(Value)
            ' The length is checked in UTF-16 bytes, not characters. For example, "AB" is 4 bytes:
            ' count 4 goes at offset 76 and four bytes at 78. The name ends where priority begins,
            ' so the cap is 178 - 78 = 100 bytes.
            If pByteArray.Length > 178 - 78 Then
                Err.Raise(5)
            End If
            ' The check above limits the length to 100, so it fits in a Short.
            iByteLen(0) = pByteArray.Length
            Dim lTargetPnt As IntPtr
            '        target pointer = m_lMapViewPtr + 76 ( bytes
            '           data size bytes = 2
            lTargetPnt = New IntPtr(m_lMapViewPtr.ToInt64 + 76)
            System.Runtime.InteropServices.Marshal.Copy(iByteLen, 0, lTargetPnt, 1)

            '        target string = m_lMapViewPtr + 78 ( bytes
            '        source str=Value str
            '           data size bytes = length
            If iByteLen(0) > 0 Then
                ' An empty string writes a count of 0 and no text; the old bytes stay in place,
                ' but the getter ignores them.
                CopyMemoryStr(m_lMapViewPtr.ToInt64 + 78, Value, iByteLen(0))
            End If

        End Set
    End Property
    ''' <summary>
    ''' Priority is a raw Int16 at offset 178, moved through a one-element array because
    ''' Marshal.Copy works on arrays.
    ''' </summary>
    Public Property Priority() As Short
        Get

            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim lSourcePnt As IntPtr
            Dim iSourcePriority(0) As Short
            ' m_lMapViewPtr + 178  ( bytes
            lSourcePnt = New IntPtr(m_lMapViewPtr.ToInt64 + 178)
            System.Runtime.InteropServices.Marshal.Copy(lSourcePnt, iSourcePriority, 0, 1)
            Priority = iSourcePriority(0)

        End Get
        Set(ByVal Value As Short)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim lTargetPnt As IntPtr
            Dim iTargetPriority(0) As Short
            ' m_lMapViewPtr + 178  ( bytes
            lTargetPnt = New IntPtr(m_lMapViewPtr.ToInt64 + 178)
            iTargetPriority(0) = Value
            System.Runtime.InteropServices.Marshal.Copy(iTargetPriority, 0, lTargetPnt, 1)

        End Set
    End Property
    ''' <summary>
    ''' The flag is an Int16 at offset 180 that holds 0 or 1.
    ''' </summary>
    Public Property Auto_Renamed() As Boolean
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim lSourcePnt As IntPtr
            Dim iSourceBFlag(0) As Short
            ' m_lMapViewPtr + 180  ( bytes
            lSourcePnt = New IntPtr(m_lMapViewPtr.ToInt64 + 180)
            System.Runtime.InteropServices.Marshal.Copy(lSourcePnt, iSourceBFlag, 0, 1)
            ' Any stored value other than 0 or 1 falls through both branches and returns False,
            ' the Boolean default.
            If iSourceBFlag(0) = 0 Then
                Auto_Renamed = False
            ElseIf iSourceBFlag(0) = 1 Then
                Auto_Renamed = True
            End If

        End Get
        Set(ByVal Value As Boolean)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim lTargetPnt As IntPtr
            Dim iBFlagVal(0) As Short
            lTargetPnt = New IntPtr(m_lMapViewPtr.ToInt64 + 180)
            If Value = False Then
                iBFlagVal(0) = 0
            Else
                iBFlagVal(0) = 1
            End If
            System.Runtime.InteropServices.Marshal.Copy(iBFlagVal, 0, lTargetPnt, 1)

        End Set
    End Property
    ''' <summary>
    ''' Data is an Int16 count at 182 followed by raw bytes at 184; the getter returns a Byte array,
    ''' or Nothing when the count is zero or negative.
    ''' </summary>
    Public Property Data() As Object
        Get
            '        source pointer = m_lMapViewPtr + 182 ( bytes
            '                 source = source int16
            '           data size bytes = 2[Int16]
            '        source bytes=m_lMapViewPtr + 184 ( bytes
            '           data size bytes = (src int16)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If
            Dim lSourcePnt As IntPtr
            Dim iCountArray(0) As Short

            lSourcePnt = New IntPtr(m_lMapViewPtr.ToInt64 + 182)
            System.Runtime.InteropServices.Marshal.Copy(lSourcePnt, iCountArray, 0, 1)
            ' Clamps the count to 1024 - 184 = 840 bytes, the rest of the view, so a corrupt count
            ' cannot read past the mapping.
            If iCountArray(0) > mcMAP_SIZE - 184 Then
                iCountArray(0) = mcMAP_SIZE - 184
            End If
            If iCountArray(0) > 0 Then
                Dim iDstBin() As Byte
                ReDim iDstBin(iCountArray(0) - 1)
                Dim lSrcPnt2 As IntPtr
                lSrcPnt2 = New IntPtr(m_lMapViewPtr.ToInt64 + 184)
                System.Runtime.InteropServices.Marshal.Copy(lSrcPnt2, iDstBin, 0, iCountArray(0))
                Data = iDstBin

            Else
                Data = Nothing

            End If

        End Get
        Set(ByVal Value As Object)

            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim lSourceSize As Integer

            If IsNothing(Value) Then
                lSourceSize = 0
            Else
                ' Value must be an array here; one with n elements gives a size of n through
                ' UBound + 1.
                lSourceSize = UBound(Value) + 1
            End If

            ' The data ends where the owner name count begins, so the cap is 440 - 184 = 256 bytes.
            If lSourceSize > 440 - 184 Then
                Err.Raise(5)
            End If


            ' The count is written as a 4-byte Integer at 182, while the getter reads only the low
            ' Int16 there. The upper two bytes land at 184 and 185, and the data copy below writes
            ' over them whenever the size is nonzero.
            Dim iCountArray(0) As Integer
            iCountArray(0) = lSourceSize
            Dim lTargetPnt As IntPtr

            lTargetPnt = New IntPtr(m_lMapViewPtr.ToInt64 + 182)
            System.Runtime.InteropServices.Marshal.Copy(iCountArray, 0, lTargetPnt, 1)
            ' now write Data

            If iCountArray(0) > 0 Then
                Dim iDstBin() As Byte
                ReDim iDstBin(iCountArray(0) - 1)
                Dim lCnt As Integer
                Dim lTargetPnt2 As IntPtr
                For lCnt = 0 To iCountArray(0) - 1
                    ' Each element is converted with CByte, so {65, 66} stores the bytes 65 and 66
                    ' with a count of 2, and an element outside 0 to 255 raises an overflow error.
                    iDstBin(lCnt) = CByte(Value(lCnt))

                Next lCnt

                lTargetPnt2 = New IntPtr(m_lMapViewPtr.ToInt64 + 184)
                System.Runtime.InteropServices.Marshal.Copy(iDstBin, 0, lTargetPnt2, iCountArray(0))


            End If

        End Set
    End Property
    ''' <summary>
    ''' Owner name uses the same count-and-text layout as Name, with the count at 440 and the UTF-16
    ''' text at 442.
    ''' </summary>
    Public Property OwnerName() As String
        Get

            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            '      source data offset = m_lMapViewPtr + 440 ( bytes
            '           data size bytes = 2
            Dim lSourcePnt As IntPtr
            Dim iCountArray(0) As Short
            lSourcePnt = New IntPtr(m_lMapViewPtr.ToInt64 + 440)
            System.Runtime.InteropServices.Marshal.Copy(lSourcePnt, iCountArray, 0, 1)
            ' Clamps the count to 1024 - 442 = 582 bytes, the rest of the view; a count of zero or
            ' less leaves the result as Nothing.
            If iCountArray(0) > mcMAP_SIZE - 442 Then
                iCountArray(0) = mcMAP_SIZE - 442
            End If
            If iCountArray(0) > 0 Then
                Dim sOwnerUserName As String
                CopyMemoryToStr(sOwnerUserName, m_lMapViewPtr.ToInt64 + 442, iCountArray(0))
                OwnerName = sOwnerUserName

            End If

        End Get
        Set(ByVal Value As String)

            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            Dim iByteLen(0) As Short
            Dim pByteArray() As Byte
            pByteArray = System.Text.Encoding.Unicode.GetBytes(Value)
            ' The owner name ends where the owner identifier begins, so the cap is 542 - 442 = 100
            ' UTF-16 bytes.
            If pByteArray.Length > 542 - 442 Then
                Err.Raise(5)
            End If
            iByteLen(0) = pByteArray.Length
            Dim lTargetPnt As IntPtr
            '        target pointer = m_lMapViewPtr + 440 ( bytes
            '           data size bytes = 2
            lTargetPnt = New IntPtr(m_lMapViewPtr.ToInt64 + 440)
            System.Runtime.InteropServices.Marshal.Copy(iByteLen, 0, lTargetPnt, 1)
            '        target str=m_lMapViewPtr + 442 ( bytes
            '           data size bytes = length
            If iByteLen(0) > 0 Then
                CopyMemoryStr(m_lMapViewPtr.ToInt64 + 442, Value, iByteLen(0))
            End If

        End Set
    End Property
    ''' <summary>
    ''' Fixed 76-byte identifier slot at offset 542. The setter copies exactly 76 bytes and checks
    ''' no length, matching the 38-character identifiers that Create and Load take.
    ''' </summary>
    Public Property OwnerGUID() As String
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            '     by datatype dest
            CopyMemoryToStr(OwnerGUID, m_lMapViewPtr.ToInt64 + 542, 76)

        End Get
        Set(ByVal Value As String)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            '     by fixedlen length
            CopyMemoryStr(m_lMapViewPtr.ToInt64 + 542, Value, 76)

        End Set
    End Property
    ''' <summary>
    ''' The same fixed 76-byte identifier slot, at offset 618.
    ''' </summary>
    Public Property ClientGUID() As String
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryToStr(ClientGUID, m_lMapViewPtr.ToInt64 + 618, 76)

        End Get
        Set(ByVal Value As String)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryStr(m_lMapViewPtr.ToInt64 + 618, Value, 76)

        End Set
    End Property
    ''' <summary>
    ''' Identifier of the next record in the chain, at offset 694; NextMessage opens the section it
    ''' names.
    ''' </summary>
    Public Property NextMsgGUID() As String
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryToStr(NextMsgGUID, m_lMapViewPtr.ToInt64 + 694, 76)

        End Get
        Set(ByVal Value As String)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryStr(m_lMapViewPtr.ToInt64 + 694, Value, 76)

        End Set
    End Property
    ''' <summary>
    ''' Identifier at offset 770 that marks the start of the chain. NextMessage stops when the next
    ''' identifier equals it, so the chain is walked as a ring.
    ''' </summary>
    Public Property HeadGUID() As String
        Get
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryToStr(HeadGUID, m_lMapViewPtr.ToInt64 + 770, 76)

        End Get
        Set(ByVal Value As String)
            If (m_lFileHandle.Equals(IntPtr.Zero)) Or (m_lMapViewPtr.Equals(IntPtr.Zero)) Then
                Err.Raise(ERROR_INVALID_DATA)
            End If

            CopyMemoryStr(m_lMapViewPtr.ToInt64 + 770, Value, 76)

        End Set
    End Property
    ''' <summary>
    ''' Returns a new clsMessage loaded on the section named by NextMsgGUID, or Nothing when that
    ''' identifier equals HeadGUID. For example, in the ring A to B to A with head A, calling this
    ''' on A yields B, and calling it on B yields Nothing.
    ''' </summary>
    Public ReadOnly Property NextMessage() As clsMessage
        Get

            On Error GoTo Err_Renamed

            Dim oMessage As clsMessage
            Dim lLastError As Integer

            If NextMsgGUID <> HeadGUID Then
                oMessage = New clsMessage()
                ' Load logs its own failure and returns the error number. A nonzero result is
                ' raised again, so the handler below logs it under this property as well and
                ' returns Nothing.
                lLastError = oMessage.Load(NextMsgGUID)

                If lLastError Then
                    Err.Raise(lLastError)
                End If

                NextMessage = oMessage
            End If

Exit_Renamed:
            On Error Resume Next
            ' Only the local reference is cleared; the object already assigned to NextMessage
            ' stays alive for the caller.
            oMessage = Nothing
            Exit Property
Err_Renamed:
            NextMessage = Nothing
            With gErrObj
                .Add(Err.Number.ToString, , , , Today, TimeOfDay, , mcMODULE_NAME, _
                     "NextMessage[Get]", , , , , gWarningLevel)
                .AddlText = ""
                .LogError()
                .Clear()
            End With
            Resume Exit_Renamed
            Resume
        End Get

    End Property

End Class
