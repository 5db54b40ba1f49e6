''' <summary>
''' 16 bit CRC of the controller protocol frames (polynomial &HA001 reflected, start value &HFFFF).
''' Sent low byte first after the frame bytes it covers.
''' </summary>
Public Class CRC16

    Private Const CRC_POLYNOMIAL As UInt16 = &HA001US
    Private Const CRC_START_VALUE As UInt16 = &HFFFFUS

    Public Shared Function CalculateCRC16(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As UInt16
        Dim intCRC As Integer = CRC_START_VALUE
        For intIndex As Integer = Offset To Offset + Count - 1
            intCRC = intCRC Xor Data(intIndex)
            For intBit As Integer = 0 To 7
                If (intCRC And 1) <> 0 Then
                    intCRC = (intCRC >> 1) Xor CRC_POLYNOMIAL
                Else
                    intCRC = intCRC >> 1
                End If
            Next
        Next
        Return CUShort(intCRC)
    End Function

    ''' <summary>
    ''' True when the two bytes after Count bytes from Offset hold the CRC of those bytes.
    ''' </summary>
    Public Shared Function CheckCRC16(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
        Dim intCRC As UInt16 = CalculateCRC16(Data, Offset, Count)
        Return Data(Offset + Count) = (intCRC And &HFF) AndAlso Data(Offset + Count + 1) = (intCRC >> 8)
    End Function

End Class
