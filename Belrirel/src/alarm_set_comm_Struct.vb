' Alarm settings laid out as a fixed sequence of fields for controller communication. VBFixedArray
' gives Dry_Alarm_Relay upper bound 3, so four bytes, and Scales_Fault upper bound 1, so two
' values. The trailing Single fields follow the comm V2.0 marker.
#Region "Alarms Communication structures"
Friend Structure alarm_set_comm_Struct ' from page 0 sector A and B to page 4
    Dim Alarm_Delay As Short
    Dim Alarm_Test_Begin As Short ' sched1
    Dim Alarm_Test_Sec As Short  ' sched2 'after_pwr
    Public Alarm_Snooze As Byte
    Dim Alarm_test_day As Byte ' sched2   'after_pwr
    Dim Dry_Alarm_Delay As Short
    <VBFixedArray(3)> Dim Dry_Alarm_Relay() As Byte '4 digs
    Dim Low_Feed_Begin As Short
    Dim Low_Feed_End As Short
    Dim Low_Feed_1 As UInt16
    Dim Low_Feed_2 As UInt16
    Dim Dummy As Byte
    Dim Feed_OverFlow_Delay_min As Byte
    Dim Feed_OverFlow_Relay As Byte
    Dim OverFlow_At1 As UInt16
    Dim OverFlow_At2 As UInt16
    Dim OverFlow_At_Night As UInt16
    Dim Day1_Curve As Short
    Dim Day2_Curve As Short
    Dim OverFlow_Light As Byte
    Dim OverFlow_Delay As Byte
    Dim OverFlow_ExDelay As Byte
    Dim Shortage As UInt16
    Dim Shortage_Begin As Short
    Dim Shortage_End As Short
    Dim Shortage_Light As Byte
    Dim Shortage_Delay As Byte
    <VBFixedArray(1)> Public Scales_Fault() As Int16 '2 digs
    ' comm version V2.0
    Dim Circuit_Temp As Single
    Dim Sens_Low_Alarm_Diff As Single
    Dim Sens_High_Alarm_Diff As Single
    Dim Sens_Low_Temp_Limit As Single
    Dim Sens_high_Temp_Limit As Single

    ''' <summary>
    ''' Must be called before use: array fields in a structure start as Nothing, and ReDim allocates
    ''' them with the same bounds as their VBFixedArray attributes.
    ''' </summary>
    Public Sub Initialize()
        ReDim Dry_Alarm_Relay(3)
        ReDim Scales_Fault(1)
    End Sub
End Structure
#End Region
