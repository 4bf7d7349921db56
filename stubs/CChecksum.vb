' Stand-in for the maker's CRC16 DLL: CChecksum.calc_crc16, one byte's step of CRC-16/ARC
' (polynomial &H8005 reflected as &HA001, starting from 0, no final XOR).
Namespace Global.CRC16

    Public Class CChecksum
        Private Const POLYNOMIAL As Integer = &HA001

        Public Sub calc_crc16(ByVal crcIn As Integer, ByVal byteIn As Byte, ByRef crcOut As Integer)
            Dim crc As Integer = (crcIn Xor byteIn) And &HFFFF
            Dim iBit As Integer

            For iBit = 1 To 8
                If (crc And 1) <> 0 Then
                    crc = (crc >> 1) Xor POLYNOMIAL
                Else
                    crc = crc >> 1
                End If
            Next iBit

            crcOut = crc
        End Sub
    End Class

End Namespace
