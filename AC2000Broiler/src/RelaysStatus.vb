' Holds the controller's 32-bit relay status word under command ID 56. CopyData converts it
' between conv_buf and Relays_Status only for table version 1, and RelaysTest reads its bits to
' pick on or off icons.
Imports DalnoMex
Imports RotemDate
Imports SolnoLio
Public Class RelaysStatus
    Inherits SolnoLio.cAC2000Table
    'i need one single var
    Public Relays_Status As UInt32
    'relay names are programed in language file

    Public Sub New()
        m_intTableCommandID = 56
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim byte_count As Integer = 1
        Try
            ElementConverter(conv_buf, Relays_Status, data_direction, byte_count, IsBigEndian)
        Catch ex As Exception

        End Try

    End Sub
End Class
