''' <summary>Pressure card failed related flag, not managed by the operator. In the digital inputs table there is a flag “digital input / output shortage”. If this flag read “Shortage” it means that there was a communication problem with the pressure card between the module and the LCD. When the pressure card failed flag is “Failed”, it means that there is a shortage in the pressure card channel. The shortage can be caused by one of the following reasons:<br/>
'''     · The pressure card passed more than 15 minutes from initiation and the supersaturation card sent an anomalous value.<br/>
'''     · The copper indication sent by the pressure card went outside its allowed valid range.<br/>
'''     · If the pressure card passed more than 15 minutes from initiation and is still sending the alarm card an anomalous value, or the copper indication is still outside its allowed valid range, even though the shortage flag was reset by the operator. Alarms concerning the cooling water are disabled, and the pressure card “cooling water pressure high / low” flag reads 0 and is not managed by the operator. When only one channel is shorted, only this channel’s alarms are sensed by the system. When both channels are shorted or one channel is shorted, one card is installed and a shortage exists in the second channel, the flag “Pressure card failed” reads “Failed”. The system does not sense the cooling water alarms.</summary>
Public Class PressureCardFailedFlag
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' The base constructor is called explicitly; the command ID 73 set next identifies this table
    ''' among the others in the library.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 73
    End Sub

    ''' <summary>
    ''' Only table version 1 has a layout here; for any other Table_Version the call does nothing
    ''' and the flag keeps its previous value.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The flag is element 1 of conv_buf; data_direction is passed straight through, so the
        ' same call serves both directions.
        DalnoMex.Utilities.ElementConverter(conv_buf, m_enumPressureCardFailed, data_direction, 1)
    End Sub

End Class
