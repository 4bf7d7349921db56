Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Wraps one queue entry in a mapped view at fixed byte offsets: 0 GUID, 76 name length, 78 name,
''' 178 Priority, 180 Auto, 182 data length, 184 data, 440 owner name length, 442 owner name, 542
''' OwnerGUID, 618 ClientGUID, 694 NextMsgGUID, 770 HeadGUID, ending at 846. Moving one field shifts
''' every later offset.
''' </summary>
Friend Class clsMessage

    ' Module Name
    Private Const mcMODULE_NAME = "clsMessage"

    Private m_lMapViewPtr As IntPtr
    Private m_lFileHandle As IntPtr

    Public Shared ReadOnly InvalidHandleValue As IntPtr

    ''' <summary>
    ''' With no CharSet given, names are marshaled as ANSI and the A entry points of the name-taking
    ''' functions are used.
    ''' </summary>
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

        m_lFileHandle = IntPtr.Zero

    End Sub

    '-------------------------------------------------------------------------------------
    Public Sub CallFinalizeMethod()
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Allows properly to call the protected Finalize method
        '---------------------------------------------------------------------------------

        Me.Finalize()
        ' SuppressFinalize after the explicit call keeps the garbage collector from running
        ' Finalize a second time.
        GC.SuppressFinalize(Me)

    End Sub

    '------------------------------------------------------------------------------------
    Public ReadOnly Property szGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Return the szGUID property from the queue entry
        '---------------------------------------------------------------------------------

        Get

            ' Every accessor raises error 13 (Type mismatch) while the mapping handle or the view
            ' pointer is zero, so the entry must be bound to a mapped view before any field is
            ' used.
            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' GUID fields are 76 bytes, that is 38 UTF-16 characters, the length of a braced GUID
            ' string.
            Call modGlobals.CopyMemoryToStr(szGUID, m_lMapViewPtr.ToInt32, 76)

        End Get

    End Property

    '-------------------------------------------------------------------------------------

    Public Property Name() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the name in the queue entry.
        '---------------------------------------------------------------------------------
        Get

            Dim iALength(0) As Int16    ' length data prefix for Name$

            Dim pName As IntPtr             ' Pointer to start of Name data area

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' The prefix counts bytes, not characters; the text at 78 may run up to Priority at
            ' 178, which is 100 bytes or 50 characters.
            pName = New IntPtr(m_lMapViewPtr.ToInt32 + 76)
            Marshal.Copy(pName, iALength, 0, 1)         ' get the length of the name
            ' A zero or negative length leaves the result Nothing rather than an empty string.
            If iALength(0) > 0 Then _
                Call modGlobals.CopyMemoryToStr(Name, m_lMapViewPtr.ToInt32 + 78, iALength(0))

        End Get

        Set(ByVal NewValue As String)

            Dim iLength(0) As Int16     ' length data prefix for Name$
            Dim baA() As Byte           ' array for Unicode bytes of Name$
            Dim pName As IntPtr             ' Pointer to start of Name data area

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' convert to Unicode bytes
            baA = Encoding.Unicode.GetBytes(NewValue)
            ' set the length into the length data area
            iLength(0) = CShort(baA.Length)
            ' A Nothing value has already failed in GetBytes, and one over 32767 bytes in CShort,
            ' so nothing was written. Example: "AB" stores a length of 4.
            pName = New IntPtr(m_lMapViewPtr.ToInt32 + 76)
            Marshal.Copy(iLength, 0, pName, 1)              ' put the length of the name
            ' An empty name writes only the zero length; the old text bytes stay but are never
            ' read.
            If iLength(0) > 0 Then
                ' Copy chars to queue msg as char array : It does not appear to be possible
                ' using CopyMemoryToStr since it is a pascal string and it takes length out
                ' through a byRef argument
                Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 78, NewValue, iLength(0))

            End If

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property Priority() As Short
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the Priority member of the queue entry.
        '---------------------------------------------------------------------------------

        Get

            Dim iAL(0) As Int16     ' temp integer for the return value
            Dim pPriority As IntPtr     ' pointer to Priority member

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' Raw Int16 at 178; no range is enforced.
            pPriority = New IntPtr(m_lMapViewPtr.ToInt32 + 178)
            Marshal.Copy(pPriority, iAL, 0, 1)              ' get the Priority member
            Priority = iAL(0)

        End Get

        Set(ByVal NewValue As Short)

            Dim iAL(0) As Int16     ' temp int array for the value to copy
            Dim pPriority As IntPtr     ' pointer to priority member

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            pPriority = New IntPtr(m_lMapViewPtr.ToInt32 + 178)
            iAL(0) = NewValue
            Marshal.Copy(iAL, 0, pPriority, 1)

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property Auto_Renamed() As Boolean
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the auto-rename flag.
        '---------------------------------------------------------------------------------

        Get

            Dim iAL(0) As Int16

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Dim pAuto As New IntPtr(m_lMapViewPtr.ToInt32 + 180)

            Marshal.Copy(pAuto, iAL, 0, 1)     ' get the Auto member
            ' Stored as Int16 0 or 1; any other stored value leaves the result at its default,
            ' False.
            If iAL(0) = 0 Then
                Auto_Renamed = False
            ElseIf iAL(0) = 1 Then
                Auto_Renamed = True
            End If

        End Get

        Set(ByVal NewValue As Boolean)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Dim pAuto As New IntPtr(m_lMapViewPtr.ToInt32 + 180)
            Dim iAL(0) As Int16

            If NewValue = False Then
                iAL(0) = 0
            Else
                iAL(0) = 1
            End If
            Marshal.Copy(iAL, 0, pAuto, 1)

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property Data() As Object
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the Data member of the queue entry.
        '---------------------------------------------------------------------------------

        Get

            Dim baA() As Byte   ' used to collect the data
            Dim baL(0) As Int16     ' used to collect the length of the data
            Dim pL As IntPtr        ' pointer to the data length element
            Dim pData As IntPtr     ' pointer to the start of the data array element

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' The length is read as a 2-byte Int16; the bytes at 184 may run up to OwnerName at
            ' 440, which is 256 bytes.
            pL = New IntPtr(m_lMapViewPtr.ToInt32 + 182)
            Marshal.Copy(pL, baL, 0, 1)     ' get the length of the data
            ' A zero or negative length returns Nothing instead of an empty array.
            If baL(0) > 0 Then
                ReDim baA(baL(0) - 1)
                pData = New IntPtr(m_lMapViewPtr.ToInt32 + 184)
                Marshal.Copy(pData, baA, 0, baL(0))
                Data = baA
                ' Erase drops only the local reference; the array already assigned to Data stays
                ' intact.
                Erase baA

            Else
                Data = Nothing  ' no data present

            End If

        End Get

        Set(ByVal NewValue As Object)

            Dim baA() As Byte
            Dim lUp As Integer
            Dim pData As IntPtr, pL As IntPtr
            Dim lLoop As Integer
            Dim iaL() As Int32

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' Nothing stores a zero length; otherwise NewValue must be a zero-based array. For
            ' example, 3 elements give UBound 2 and a length of 3.
            If (IsNothing(NewValue)) Then
                lUp = 0
            Else
                lUp = UBound(NewValue) + 1
            End If

            ReDim iaL(0)
            iaL(0) = lUp
            pL = New IntPtr(m_lMapViewPtr.ToInt32 + 182)
            Marshal.Copy(iaL, 0, pL, 1)     ' put the length of the data
            If iaL(0) > 0 Then
                ReDim baA(iaL(0) - 1)
                For lLoop = 0 To iaL(0) - 1
                    ' Each element is converted to Byte as it is copied, so a value outside 0 to
                    ' 255 fails here, after the length at 182 has already been written.
                    baA(lLoop) = NewValue(lLoop)
                Next
                pData = New IntPtr(m_lMapViewPtr.ToInt32 + 184)
                Marshal.Copy(baA, 0, pData, iaL(0))
            End If

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property OwnerName() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the ownername property
        '---------------------------------------------------------------------------------

        Get

            Dim pOwnerName As IntPtr         ' Points to the start of the OwnerName data
            Dim iALength(0) As Int16    ' OwnerName string length

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' get the Owner name

            pOwnerName = New IntPtr(m_lMapViewPtr.ToInt32 + 440)
            ' Same scheme as Name: a byte-count prefix at 440 and UTF-16 text at 442 up to
            ' OwnerGUID at 542. A zero length returns Nothing.
            Marshal.Copy(pOwnerName, iALength, 0, 1)
            If iALength(0) > 0 Then
                Call modGlobals.CopyMemoryToStr(OwnerName, m_lMapViewPtr.ToInt32 + 442, iALength(0))

            End If

        End Get

        Set(ByVal NewValue As String)

            Dim pOwnerName As IntPtr     ' pointer to the Owner$ data area
            Dim iALength(0) As Int16    ' Owner$ length as a short int
            Dim baOwnerName() As Byte   ' Owner$ as Unicode bytes

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' GetBytes throws on Nothing, and CShort overflows past 32767 bytes, both before the
            ' length is written.
            baOwnerName = Encoding.Unicode.GetBytes(NewValue)
            iALength(0) = CShort(baOwnerName.Length)
            ' copy the length to the queue msg
            pOwnerName = New IntPtr(m_lMapViewPtr.ToInt32 + 440)
            Marshal.Copy(iALength, 0, pOwnerName, 1)
            ' copy the data to the queue msg
            If iALength(0) > 0 Then
                Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 442, NewValue, iALength(0))

            End If

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property OwnerGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the OwnerGUID property in the queue entry.
        '---------------------------------------------------------------------------------

        Get

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryToStr(OwnerGUID, m_lMapViewPtr.ToInt32 + 542, 76)

        End Get

        Set(ByVal NewValue As String)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' Always writes 76 bytes. Unlike clsMessages.FirstMsgGUID, no length check is made on
            ' the value.
            Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 542, NewValue, 76)

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property ClientGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the ClientGUID property in the queue entry
        '---------------------------------------------------------------------------------

        Get

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryToStr(ClientGUID, m_lMapViewPtr.ToInt32 + 618, 76)

        End Get

        Set(ByVal NewValue As String)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 618, NewValue, 76)

        End Set

    End Property

    '-------------------------------------------------------------------------------------
    Public Property NextMsgGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the NextMsgGUID property in the queue header
        '---------------------------------------------------------------------------------

        Get

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            ' The link is GUID text rather than an address, so it reads the same from any process
            ' that maps the view.
            Call modGlobals.CopyMemoryToStr(NextMsgGUID, m_lMapViewPtr.ToInt32 + 694, 76)

        End Get

        Set(ByVal NewValue As String)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 694, NewValue, 76)

        End Set

    End Property

    '-------------------------------------------------------------------------------------

    Public Property HeadGUID() As String
        '---------------------------------------------------------------------------------
        ' PURPOSE
        '
        ' Get/set the HeadGUID property in the queue header
        '---------------------------------------------------------------------------------
        Get

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryToStr(HeadGUID, m_lMapViewPtr.ToInt32 + 770, 76)

        End Get

        Set(ByVal NewValue As String)

            If m_lFileHandle.Equals(IntPtr.Zero) Or m_lMapViewPtr.Equals(IntPtr.Zero) Then _
                Err.Raise(13)

            Call modGlobals.CopyMemoryStr(m_lMapViewPtr.ToInt32 + 770, NewValue, 76)

        End Set

    End Property

End Class
