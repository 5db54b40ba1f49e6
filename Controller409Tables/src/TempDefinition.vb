' Labels each row of the inherited temperature-definition table with the group and number of the
' device it serves, and fills the remaining columns from that device's sensors value.
' ConvertDataFromStructureToDataTable walks temp_definition_ver7 from element 1 and calls
' GetSensorGroup. GetSensorGroup returns a group name for the label key and, by reference, the
' number taken from the Relays member name. Codes outside the Relays ranges fall back to
' Temp_Sensors_Groups names.
Imports DalnoMex
Imports SolnoLio

Public Class TempDefinition
    Inherits Controller_408_Tables.TempDefinition

    ''' <summary>
    ''' Generate the actual display of the temp definitions table
    ''' </summary>
    ''' <param name="dg_table">The datatable when the tabas data is stored</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        Dim sensor_count As Integer = 1
        Dim sensor_line As Short
        Dim sensor_num As String = ""
        For y As Integer = 0 To m_intTableTotalRows - 1
            ' Rows stop at the first entry whose device is zero or negative, and later grid rows
            ' are left as they were.
            If temp_definition_ver7(y + 1).device <= 0 Then Exit For
            sensor_count = 1
            ' Reset for each row, so a device whose name yields no number does not show the
            ' previous row's number.
            sensor_num = ""
            For x As Integer = 1 To m_intTableTotalColumns
                sensor_line = temp_definition_ver7(y + 1).sensors And sensor_count
                sensor_line = sensor_line / mul2(sensor_count)
                dg_table.AddData(sensor_line, y, x)
            Next x
            ' The two growth sensors are labelled by group only, with no number suffix.
            If (temp_definition_ver7(y + 1).device = Relays.GROWTH_SENS_59) Or (temp_definition_ver7(y + 1).device = Relays.GROWTH_SENS_60) Then
                dg_table(y, 0) = Language("Temp_Def_" & GetSensorGroup(temp_definition_ver7(y + 1).device, sensor_num))
            Else
                dg_table(y, 0) = Language("Temp_Def_" & GetSensorGroup(temp_definition_ver7(y + 1).device, sensor_num)) & " " & sensor_num
            End If

        Next y

    End Sub


    Protected Overrides Function GetSensorGroup(ByVal sensor As Short, Optional ByRef sensor_num As String = "") As String

        Dim sensor_numbers() As Char = {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0"}
        Dim sensor_group As String = ""
        Dim sensor_ID As Int16 = -1

        Dim relay_sensor As Relays = sensor
        ' Only codes 1 to 174 get a number suffix, which starts at the first digit of the Relays
        ' name; a name EXHAUST_10 gives 10, while HEATER_1_PHASE_1 gives 1_PHASE_1 before
        ' lowercasing.
        If (sensor > 0) And (sensor <= 174) Then
            sensor_ID = relay_sensor.ToString.IndexOfAny(sensor_numbers)
            If sensor_ID > -1 Then
                sensor_num = relay_sensor.ToString.Substring(sensor_ID)
            End If

        End If
        ' The suffix is always lowercased, and the fragments low and _op are removed from it.
        sensor_num = sensor_num.ToLower.Replace("low", "")
        sensor_num = sensor_num.ToLower.Replace("_op", "")


        ' Ranges compare the numeric Relays values, so each group covers every code between its
        ' first and last member.
        Select Case relay_sensor
            Case Relays.HEATER_1_PHASE_1 To Relays.HEATER_16_PHASE_1 : sensor_group = Temp_Sensors_Groups.Heaters.ToString()
            Case Relays.H_RAD_1_PHASE_1 To Relays.H_RAD_48_PHASE_1 : sensor_group = Temp_Sensors_Groups.Rad_Heaters.ToString()
            Case Relays.TUNNEL_1 To Relays.TUNNEL_20_PHASE_1 : sensor_group = Temp_Sensors_Groups.Tunnels.ToString()
            Case Relays.EXHAUST_1 To Relays.EXHAUST_10 : sensor_group = Temp_Sensors_Groups.Exh_Fan.ToString()
            Case Relays.STIR_1 To Relays.STIR_15_PHASE_1 : sensor_group = Temp_Sensors_Groups.Stir_Fan.ToString()
            Case Relays.COOL_1 To Relays.COOL_4_Phase_1 : sensor_group = Temp_Sensors_Groups.Cool.ToString()
            Case Relays.PAD_1 To Relays.PAD_4 : sensor_group = Temp_Sensors_Groups.Cool_Pad.ToString()
            Case Relays.FOGGER_1 To Relays.FOGGER_4_PHASE_1 : sensor_group = Temp_Sensors_Groups.Foggers.ToString()
            Case Relays.CURTAIN_1 To Relays.CURTAIN_8 : sensor_group = Temp_Sensors_Groups.Curtains.ToString()
            Case Relays.ETH_RELAY_1 To Relays.ETH_RELAY_4 : sensor_group = Temp_Sensors_Groups.Ext_Sys.ToString()
            Case Relays.TUNNEL_OP, Relays.TUNNEL_CL : sensor_group = Temp_Sensors_Groups.Tunnel_Curtain.ToString()
            Case Relays.EGG_ROOM : sensor_group = Temp_Sensors_Groups.EGG_ROOM.ToString()
            Case Else
                ' Codes outside every range take the Temp_Sensors_Groups name of the raw number,
                ' so 270 gives ATTIC; a number with no member gives its digits as text.
                sensor_group = CType(sensor, Temp_Sensors_Groups).ToString
        End Select

        Return sensor_group
    End Function


    Protected Enum Temp_Sensors_Groups
        'SerlinkCommand Served Temp groups
        None
        Heaters
        Rad_Heaters
        Tunnels
        Exh_Fan
        Stir_Fan
        Cool
        Cool_Pad
        Foggers
        Curtains
        Ext_Sys
        Tunnel_Curtain

        'CntCommand Served Temp groups
        EGG_ROOM = 269
        ATTIC
        OUTSIDE
        Third_BROOD
        Second_BROOD
        First_BROOD
        FULL_HOUSE
        NATURAL
        TUNNEL_SETTING
    End Enum

End Class
