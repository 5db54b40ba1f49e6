Partial Public Class MainScreen
    ''' <summary>
    ''' Unpacks the alarm block at index: Alarm_Info, then five alarm entries (the layout of the
    ''' other controllers' main screens), and moves index past it.
    ''' </summary>
    Private Sub GetAlarmsPart(ByRef index As Integer, ByVal net_alarm As SolnoLio.cNetAlarm)
        Dim alarm As Short
        DalnoMex.Utilities.ElementConverter(conv_buf, net_alarm.Alarm_Info, DalnoMex.DataDirection.DATA_TO_PC, index, IsBigEndian)
        net_alarm.Alarm.Clear()
        For i As Integer = 0 To 4
            DalnoMex.Utilities.ElementConverter(conv_buf, alarm, DalnoMex.DataDirection.DATA_TO_PC, index, IsBigEndian)
            net_alarm.Alarm.Add(alarm)
        Next
        net_alarm.SetAlarmID()
    End Sub
End Class
