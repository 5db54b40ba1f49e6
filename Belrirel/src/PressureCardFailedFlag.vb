''' <summary>
''' Moves the single value m_enumPressureCardFailed to or from byte 1 of conv_buf for table command
''' 74, only when Table_Version is 1.
''' </summary>
Public Class PressureCardFailedFlag
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' 74
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 74
    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_enumPressureCardFailed, data_direction, 1)

    End Sub
End Class
